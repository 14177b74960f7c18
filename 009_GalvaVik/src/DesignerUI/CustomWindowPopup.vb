' Defines a fixed-size, non-activating, topmost tool window with no control box that shows an
' image as its background and lets mouse input pass through it. Its window styles are set in
' CreateParams, which reads a double-buffering flag that both ShowFloating and the Shown handler
' clear. Once that flag is off, the extended style falls back to the one first captured from the
' base form. ShowFloating makes sure the handle exists, shows the window through the Win32
' ShowWindow call, and then sets the image.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace DesignerUI
Class CustomWindowPopup
    Inherits System.Windows.Forms.Form

    <DllImport("user32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Integer
    End Function

    <DllImport("user32", SetLastError:=True, ExactSpelling:=True, CharSet:=CharSet.Ansi)> _
    Private Shared Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    End Function

    Private Const WS_EX_TOOLWINDOW As Integer = &H80
    Private Const WS_EX_NOACTIVATE As Integer = &H8000000
    Private Const WS_EX_TOPMOST As Integer = &H8

    Private Const CS_DROPSHADOW As Integer = &H20000

    Private Const SW_SHOWNOACTIVATE As Integer = &H56000000

    Public Sub New()

        ControlBox = False
        FormBorderStyle = FormBorderStyle.FixedDialog
        Size = New Size(420, 306)
        BackColor = Color.White
    End Sub

    Private enableFormLevelDoubleBuffering As Boolean = True
    ''' <summary>
    ''' -1 means the base extended style has not been captured yet; the first CreateParams read
    ''' stores it, and later reads keep that first value.
    ''' </summary>
    Private originalExStyle As Integer = -1

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            If originalExStyle = -1 Then
                originalExStyle = MyBase.CreateParams.ExStyle
            End If

            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            cp.ExStyle = cp.ExStyle Or (WS_EX_NOACTIVATE Or WS_EX_TOPMOST Or WS_EX_TOOLWINDOW)
            cp.Style = cp.Style Or SW_SHOWNOACTIVATE
            cp.Style = cp.Style And Not &H2000000

            If enableFormLevelDoubleBuffering Then
                cp.ExStyle = cp.ExStyle Or &H2000000 ' WS_EX_COMPOSITED
            Else
                ' With double buffering off, the extended style is replaced entirely by the
                ' captured original, which also drops the no-activate, topmost and tool window
                ' bits set above.
                cp.ExStyle = originalExStyle
            End If
            cp.Parent = IntPtr.Zero
            Return cp
        End Get
    End Property

    Public Sub ShowFloating(ByVal img As Image)

        If Handle = IntPtr.Zero Then
            CreateControl()
        End If

        enableFormLevelDoubleBuffering = False
        SuspendLayout()
        ' Command 4 is SW_SHOWNOACTIVATE, so the popup appears without taking focus from the
        ' active window.
        ShowWindow(Handle, 4)

        BackgroundImage = img

        ResumeLayout()
    End Sub

    Private Const WM_NCHITTEST As Integer = &H84
    Private Const HTTRANSPARENT As Integer = -1

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_NCHITTEST Then
            ' Answering HTTRANSPARENT to the hit test sends clicks to the window beneath within
            ' the same thread, so the popup does not take mouse input itself.
            m.Result = New IntPtr(HTTRANSPARENT)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub CustomWindowPopup_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        enableFormLevelDoubleBuffering = False
    End Sub
End Class
End Namespace
