Namespace DesignerUI
    ''' <summary>
    ''' Creates the status dialog lazily on first access and reuses it afterwards.
    ''' </summary>
    Friend Class StatusDlgHolder
        'Creating is actually a form of initialized
        Protected WithEvents _StatusDlg As StatusDialog
        Friend ReadOnly Property StatusDialog() As StatusDialog
            Get
                If _StatusDlg Is Nothing Then
                    _StatusDlg = New StatusDialog(100, 1, 1, 1, Nothing)
                    _StatusDlg.StatusMaximum = 100
                    _StatusDlg.StatusMinimum = 1
                    _StatusDlg.StatusStep = 1
                    ' This is a static setting, so it turns off the cross-thread check for every
                    ' control in the process.
                    Control.CheckForIllegalCrossThreadCalls = False
                    'Positions the dialog relative to the MainForm and makes the App Wiz its owner
                    Dim frmMain As Main.MainForm = Main.MainForm.Instance
                    Dim mainFormMiddleX As Double = frmMain.Size.Width / 2
                    Dim mainFormLoc As Point = frmMain.Location
                    ' For example, a main form at X=100 and width 800 gives a half width of 400. With
                    ' a dialog 300 wide the result is 400+100-150 = 350.
                    Dim appWizMiddleX As Integer = CInt(((mainFormMiddleX + mainFormLoc.X) - _StatusDlg.Size.Width / 2))
                    Dim appWizMiddleY As Integer = (CInt(frmMain.Size.Height / 2 + frmMain.Location.Y - _
                                                    _StatusDlg.Size.Height / 2))
                    ' Negative positions are clamped so the dialog stays on screen.
                    If appWizMiddleX < 0 Then appWizMiddleX = 2
                    If appWizMiddleY < 0 Then appWizMiddleY = 0
                    _StatusDlg.Owner = frmMain.AppWizDialog
                    _StatusDlg.Location = New Point(appWizMiddleX, appWizMiddleY)

                End If
                Return _StatusDlg
            End Get
        End Property


    End Class
End Namespace
