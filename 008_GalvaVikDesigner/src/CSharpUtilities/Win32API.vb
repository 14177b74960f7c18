Imports System.Windows.Forms

Namespace Global.GalvaVik.CSharpUtilities.MenuManagers

    ''' <summary>
    ''' The focus look-ups the Edit menu uses (the handle of the focused control, the control of a
    ''' handle) and a progress bar's state. Done through Windows Forms, so they work where no user32
    ''' is to be had.
    ''' </summary>
    Public NotInheritable Class Win32API

        Private Sub New()
        End Sub

        ''' <summary>The handle of the control that has the keyboard focus, or IntPtr.Zero.</summary>
        Public Shared Function GetFocus() As IntPtr
            Dim form As Form = Form.ActiveForm
            If form Is Nothing Then Return IntPtr.Zero
            Dim ctl As Control = form
            While True
                Dim container As ContainerControl = TryCast(ctl, ContainerControl)
                If container Is Nothing OrElse container.ActiveControl Is Nothing Then Exit While
                ctl = container.ActiveControl
            End While
            Dim inner As Control = FindFocused(ctl)
            If inner Is Nothing Then Return IntPtr.Zero
            Return inner.Handle
        End Function

        Private Shared Function FindFocused(ByVal ctl As Control) As Control
            If ctl.Focused Then Return ctl
            For Each child As Control In ctl.Controls
                If child.ContainsFocus Then Return FindFocused(child)
            Next
            Return Nothing
        End Function

        Public Const PBST_NORMAL As Integer = 1
        Public Const PBST_ERROR As Integer = 2
        Public Const PBST_PAUSED As Integer = 3

        ''' <summary>Shows a progress bar's state by its colour: normal, error (red) or paused (yellow).</summary>
        Public Shared Sub SetState(ByVal handle As IntPtr, ByVal state As Integer)
            Dim bar As ProgressBar = TryCast(Control.FromHandle(handle), ProgressBar)
            If bar Is Nothing Then Return
            Select Case state
                Case PBST_ERROR
                    bar.ForeColor = System.Drawing.Color.Red
                Case PBST_PAUSED
                    bar.ForeColor = System.Drawing.Color.Goldenrod
                Case Else
                    bar.ForeColor = System.Drawing.SystemColors.Highlight
            End Select
        End Sub

        ''' <summary>The Windows Forms control of handle, or Nothing.</summary>
        Public Shared Function GetFrameworkControl(ByVal handle As IntPtr) As Control
            If handle = IntPtr.Zero Then Return Nothing
            Try
                Return Control.FromChildHandle(handle)
            Catch
                Return Nothing
            End Try
        End Function
    End Class

End Namespace
