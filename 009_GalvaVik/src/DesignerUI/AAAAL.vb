' Imports the User32 SetActiveWindow function and holds window handles, a process with its id, and
' a list of windows.
Imports System.Runtime.InteropServices

Namespace DesignerUI
Friend Class AAAAL
    ''' <summary>
    ''' This private delegate type matches a method that takes a title string and a message string.
    ''' </summary>
    Private Delegate Sub ShowMessageDelegate(ByVal title As String, ByVal msg As String)
    ''' <summary>
    ''' SetActiveWindow activates only windows attached to the calling thread's message queue. It
    ''' returns the previously active window's handle, or IntPtr.Zero on failure.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="SetActiveWindow")> _
    Private Shared Function SetActiveWindow( _
        ByVal nHwnd As IntPtr) As IntPtr
    End Function

    Friend windowHandle As IntPtr
    Friend previousWindowHandle As IntPtr
    Friend processId As Integer
    Friend process As System.Diagnostics.Process
    Friend windowList As ArrayList
End Class

End Namespace
