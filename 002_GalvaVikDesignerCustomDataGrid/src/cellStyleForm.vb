' Dialog for editing a style string: the caller passes the current style, shows the form, then
' reads Style if OK was chosen.
Imports System.Windows.Forms

Public Class CellStyleForm

    Sub New(ByVal oldStyle As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If oldStyle <> "" Then
            ' With an empty string, the designer's initial text box content is kept.
            Me.styleTb.Text = oldStyle
        End If
    End Sub

    Public ReadOnly Property Style() As String
        Get
            ' Leading and trailing spaces are dropped from the returned style.
            Return Me.styleTb.Text.Trim()
        End Get
    End Property

    Private Sub okBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okBtn.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelBtn.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
