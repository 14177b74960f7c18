' Gives the standard colour dialog a caption of its own by overriding its hook procedure: when the
' dialog window is initialised, the stored Title is written to the window's caption through
' user32, and the base hook then runs as usual.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Global.GalvaVik.CSharpUtilities

    ''' <summary>The colour dialog with a caption of its own (Title).</summary>
    Public Class ColorPickerDialog
        Inherits ColorDialog

        Private Const WM_INITDIALOG As Integer = &H110

        Private _title As String = ""

        <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
        Private Shared Function SetWindowText(ByVal hWnd As IntPtr, ByVal text As String) As Boolean
        End Function

        Public Property Title() As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                _title = value
            End Set
        End Property

        Protected Overrides Function HookProc(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As IntPtr
            ' An empty Title leaves the default caption alone, and the caption is only written at
            ' WM_INITDIALOG, so a Title changed while the dialog is open shows the next time it
            ' opens.
            If msg = WM_INITDIALOG AndAlso _title <> "" Then SetWindowText(hWnd, _title)
            Return MyBase.HookProc(hWnd, msg, wparam, lparam)
        End Function
    End Class

End Namespace
