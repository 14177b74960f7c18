Namespace Designer

    Partial Class BuildStatusDialog
        Inherits System.Windows.Forms.Form

        Friend components As System.ComponentModel.IContainer

        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents lblProgressMessage As System.Windows.Forms.Label
        Friend WithEvents btnTestConfiguration As System.Windows.Forms.Button
        Friend WithEvents lblErrorMessage As System.Windows.Forms.Label
        Friend WithEvents btnErrorsOrWarnings As System.Windows.Forms.Button
        Friend WithEvents btnYes As System.Windows.Forms.Button
        Friend WithEvents lblTroubleshoot As System.Windows.Forms.Label
        Friend WithEvents gbxTroubleShoot As System.Windows.Forms.GroupBox
        Friend WithEvents btnClose As System.Windows.Forms.Button
        Friend WithEvents gbxErrorsOrWarnings As System.Windows.Forms.GroupBox
        Friend WithEvents lbHTMLLayoutText As System.Windows.Forms.Label
        Friend WithEvents lbASPXText As System.Windows.Forms.Label
        Friend WithEvents lbCodeFileText As System.Windows.Forms.Label
        Friend WithEvents lbStoreProcedureText As System.Windows.Forms.Label
        Friend WithEvents lbHTMLCount As System.Windows.Forms.Label
        Friend WithEvents lbASPXCount As System.Windows.Forms.Label
        Friend WithEvents lbCodeFileCount As System.Windows.Forms.Label
        Friend WithEvents lbStoreProcedureCount As System.Windows.Forms.Label
        Friend WithEvents cbAutoClose As System.Windows.Forms.CheckBox
        Friend WithEvents pbBuildSuccess As System.Windows.Forms.PictureBox
        Friend WithEvents lbSavedText As System.Windows.Forms.Label
        Friend WithEvents lbROIamount As System.Windows.Forms.Label
        Friend WithEvents lbROIamountText As System.Windows.Forms.Label
        Friend WithEvents lbROIhours As System.Windows.Forms.Label
        Friend WithEvents lbROIhoursText As System.Windows.Forms.Label
        Friend WithEvents lblFirstTimeRun As System.Windows.Forms.Label

        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.lblProgressMessage = New System.Windows.Forms.Label()
            Me.lbHTMLLayoutText = New System.Windows.Forms.Label()
            Me.lbASPXText = New System.Windows.Forms.Label()
            Me.lbCodeFileText = New System.Windows.Forms.Label()
            Me.lbStoreProcedureText = New System.Windows.Forms.Label()
            Me.lbHTMLCount = New System.Windows.Forms.Label()
            Me.lbASPXCount = New System.Windows.Forms.Label()
            Me.lbCodeFileCount = New System.Windows.Forms.Label()
            Me.lbStoreProcedureCount = New System.Windows.Forms.Label()
            Me.lblErrorMessage = New System.Windows.Forms.Label()
            Me.gbxErrorsOrWarnings = New System.Windows.Forms.GroupBox()
            Me.btnErrorsOrWarnings = New System.Windows.Forms.Button()
            Me.cbAutoClose = New System.Windows.Forms.CheckBox()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.btnClose = New System.Windows.Forms.Button()
            Me.gbxErrorsOrWarnings.SuspendLayout()
            Me.SuspendLayout()
            Me.lblProgressMessage.AutoEllipsis = True
            Me.lblProgressMessage.Location = New System.Drawing.Point(12, 12)
            Me.lblProgressMessage.Size = New System.Drawing.Size(416, 34)
            Me.lblProgressMessage.Text = "Preparing..."
            Dim texts() As System.Windows.Forms.Label = {Me.lbHTMLLayoutText, Me.lbASPXText, Me.lbCodeFileText, Me.lbStoreProcedureText}
            Dim counts() As System.Windows.Forms.Label = {Me.lbHTMLCount, Me.lbASPXCount, Me.lbCodeFileCount, Me.lbStoreProcedureCount}
            Dim names() As String = {"HTML layouts:", "ASPX pages:", "Code files:", "Stored procedures:"}
            For i As Integer = 0 To 3
                texts(i).Location = New System.Drawing.Point(12, 54 + i * 22)
                texts(i).Size = New System.Drawing.Size(150, 20)
                texts(i).Text = names(i)
                counts(i).Location = New System.Drawing.Point(170, 54 + i * 22)
                counts(i).Size = New System.Drawing.Size(80, 20)
                counts(i).Text = "0"
                Me.Controls.Add(texts(i))
                Me.Controls.Add(counts(i))
            Next
            Me.gbxErrorsOrWarnings.Location = New System.Drawing.Point(12, 144)
            Me.gbxErrorsOrWarnings.Size = New System.Drawing.Size(416, 60)
            Me.gbxErrorsOrWarnings.Text = "Errors and warnings"
            Me.gbxErrorsOrWarnings.Visible = False
            Me.lblErrorMessage.AutoEllipsis = True
            Me.lblErrorMessage.Location = New System.Drawing.Point(8, 22)
            Me.lblErrorMessage.Size = New System.Drawing.Size(300, 30)
            Me.btnErrorsOrWarnings.Location = New System.Drawing.Point(316, 20)
            Me.btnErrorsOrWarnings.Size = New System.Drawing.Size(92, 26)
            Me.btnErrorsOrWarnings.Text = "Show..."
            Me.btnErrorsOrWarnings.Enabled = False
            Me.gbxErrorsOrWarnings.Controls.Add(Me.lblErrorMessage)
            Me.gbxErrorsOrWarnings.Controls.Add(Me.btnErrorsOrWarnings)
            Me.cbAutoClose.Location = New System.Drawing.Point(12, 216)
            Me.cbAutoClose.Size = New System.Drawing.Size(220, 24)
            Me.cbAutoClose.Text = "Close when the build succeeds"
            Me.btnCancel.Location = New System.Drawing.Point(272, 214)
            Me.btnCancel.Size = New System.Drawing.Size(75, 26)
            Me.btnCancel.Text = "Cancel"
            Me.btnClose.Location = New System.Drawing.Point(353, 214)
            Me.btnClose.Size = New System.Drawing.Size(75, 26)
            Me.btnClose.Text = "Close"
            Me.btnClose.Enabled = False
            Me.ClientSize = New System.Drawing.Size(440, 252)
            Me.Controls.Add(Me.lblProgressMessage)
            Me.Controls.Add(Me.gbxErrorsOrWarnings)
            Me.Controls.Add(Me.cbAutoClose)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.btnClose)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Build Status"
            Me.gbxErrorsOrWarnings.ResumeLayout(False)
            Me.ResumeLayout(False)
        End Sub

    End Class

End Namespace
