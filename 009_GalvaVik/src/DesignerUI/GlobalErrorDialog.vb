' Shows an unhandled exception's message in a label and its full ToString text in a read-only,
' scrollable box. ExceptionDialogNeeded decides beforehand whether the dialog is shown at all. The
' support button returns DialogResult.OK. Close returns Cancel and is also the button for both
' Enter and Esc.
Namespace DesignerUI
    ''' <summary>
    ''' Shows an exception the designer did not handle: its message, and its full text for a
    ''' support request. OK (Contact Technical Support) tells the caller to open the support form.
    ''' </summary>
    Friend Class GlobalErrorDialog
        Inherits System.Windows.Forms.Form

        Friend WithEvents lblMessage As System.Windows.Forms.Label
        Friend WithEvents txtDetails As System.Windows.Forms.TextBox
        Friend WithEvents btnSupport As System.Windows.Forms.Button
        Friend WithEvents btnClose As System.Windows.Forms.Button

        Friend Sub New(ByVal ex As Exception)
            MyBase.New()
            InitializeComponent()
            lblMessage.Text = ex.Message
            txtDetails.Text = ex.ToString()
        End Sub

        ''' <summary>
        ''' A thread abort is how a cancelled background job ends, not an error to report.
        ''' </summary>
        Friend Shared Function ExceptionDialogNeeded(ByVal ex As Exception) As Boolean
            ' A Nothing exception also yields False, so callers need not test for it first.
            Return ex IsNot Nothing AndAlso Not TypeOf ex Is System.Threading.ThreadAbortException
        End Function

        Private Sub InitializeComponent()
            Me.lblMessage = New System.Windows.Forms.Label
            Me.txtDetails = New System.Windows.Forms.TextBox
            Me.btnSupport = New System.Windows.Forms.Button
            Me.btnClose = New System.Windows.Forms.Button
            Me.SuspendLayout()
            Me.lblMessage.Location = New System.Drawing.Point(12, 9)
            Me.lblMessage.Size = New System.Drawing.Size(460, 40)
            Me.lblMessage.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.txtDetails.Location = New System.Drawing.Point(12, 52)
            Me.txtDetails.Size = New System.Drawing.Size(460, 200)
            Me.txtDetails.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            Me.txtDetails.Multiline = True
            Me.txtDetails.ReadOnly = True
            Me.txtDetails.ScrollBars = ScrollBars.Both
            Me.btnSupport.Location = New System.Drawing.Point(226, 262)
            Me.btnSupport.Size = New System.Drawing.Size(165, 23)
            Me.btnSupport.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btnSupport.Text = "Contact Technical Support"
            Me.btnSupport.DialogResult = DialogResult.OK
            Me.btnClose.Location = New System.Drawing.Point(397, 262)
            Me.btnClose.Size = New System.Drawing.Size(75, 23)
            Me.btnClose.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btnClose.Text = "Close"
            Me.btnClose.DialogResult = DialogResult.Cancel
            Me.AcceptButton = Me.btnClose
            Me.CancelButton = Me.btnClose
            Me.ClientSize = New System.Drawing.Size(484, 297)
            Me.Controls.Add(Me.lblMessage)
            Me.Controls.Add(Me.txtDetails)
            Me.Controls.Add(Me.btnSupport)
            Me.Controls.Add(Me.btnClose)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.Text = "Error"
            Me.ResumeLayout(False)
        End Sub
    End Class
End Namespace
