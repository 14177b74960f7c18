' Sealed ComboBox subclass holding a private PopupControl and declaring user32 calls: the outer
' class can read window bounds and scroll position, while the nested control can reparent windows,
' show them and send them messages.
Imports System.Runtime.InteropServices

Namespace Designer

    Friend NotInheritable Class PopupComboBox
        Inherits ComboBox

        Private _popup As PopupControl

        Private Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Integer

        Private Declare Function GetScrollPos Lib "user32" (ByVal hWnd As IntPtr, ByVal nBar As Integer) As Integer

        Private Class PopupControl
            Inherits Control

            Private Declare Function SetParent Lib "user32" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Integer

            Private Declare Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Integer

            Private Declare Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByRef lParam As IntPtr) As IntPtr

        End Class

        ''' <summary>
        ''' Offsets match the Win32 RECT layout of four 32-bit integers, so GetWindowRect, taking it
        ''' ByRef, fills Left, Top, Right and Bottom in that order.
        ''' </summary>
        <StructLayout(LayoutKind.Explicit)> _
        Private Structure RECT
            <FieldOffset(0)> Friend Left As Integer
            <FieldOffset(4)> Friend Top As Integer
            <FieldOffset(8)> Friend Right As Integer
            <FieldOffset(12)> Friend Bottom As Integer
        End Structure

    End Class

End Namespace
