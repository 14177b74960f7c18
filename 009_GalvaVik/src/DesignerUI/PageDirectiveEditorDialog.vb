' Shows the layout's Prolog text in a multiline editor and writes it back only when OK is pressed.
' The constructor builds every control in code and copies the current Prolog value into the text
' box. The OK handler then stores the edited text on the same layout object the dialog was given,
' so the caller sees the change without reading anything back from the form.
Imports GalvaVik.Designer

Namespace DesignerUI
    ''' <summary>
    ''' Edits the page directives of a layout: the text before its table (Prolog), where the
    ''' &lt;%@ Page %&gt; and &lt;%@ Register %&gt; directives stand. OK writes the text back into
    ''' the layout; Cancel leaves it as it was.
    ''' </summary>
    Friend Class PageDirectiveEditorDialog
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Layout passed in by the caller; OK edits its Prolog directly, so no copy is kept.
        ''' </summary>
        Private _layout As DataLayout
        Friend WithEvents txtDirectives As System.Windows.Forms.TextBox
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button

        Friend Sub New(ByVal layout As DataLayout)
            MyBase.New()
            _layout = layout
            Me.txtDirectives = New System.Windows.Forms.TextBox()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()

            Me.txtDirectives.Multiline = True
            Me.txtDirectives.ScrollBars = ScrollBars.Both
            Me.txtDirectives.WordWrap = False
            Me.txtDirectives.AcceptsReturn = True
            Me.txtDirectives.Location = New System.Drawing.Point(8, 8)
            Me.txtDirectives.Size = New System.Drawing.Size(576, 300)
            Me.txtDirectives.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' A layout without a Prolog opens with an empty editor instead of failing on the null
            ' reference.
            If layout.Prolog IsNot Nothing Then
                Me.txtDirectives.Text = layout.Prolog.Value
            End If

            Me.btnOK.Text = "OK"
            Me.btnOK.Location = New System.Drawing.Point(428, 316)
            Me.btnOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            Me.btnCancel.Text = "Cancel"
            Me.btnCancel.Location = New System.Drawing.Point(509, 316)
            Me.btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            ' Giving Cancel a DialogResult lets the form close on its own, with no Click handler;
            ' OK has none, because its handler must save first.
            Me.btnCancel.DialogResult = DialogResult.Cancel

            Me.Text = "Page Directives"
            Me.ClientSize = New System.Drawing.Size(592, 348)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            ' AcceptButton makes Enter press OK, but AcceptsReturn above keeps Enter inserting new
            ' lines while the text box has focus.
            Me.AcceptButton = Me.btnOK
            Me.CancelButton = Me.btnCancel
            Me.Controls.Add(Me.txtDirectives)
            Me.Controls.Add(Me.btnOK)
            Me.Controls.Add(Me.btnCancel)
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            ' A missing Prolog is created on OK, so even empty text leaves the layout with a
            ' Prolog whose value is "".
            If _layout.Prolog Is Nothing Then
                _layout.Prolog = New LayoutText()
            End If
            _layout.Prolog.Value = Me.txtDirectives.Text
            ' DialogResult is set before Close so a ShowDialog caller gets OK back.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub
    End Class
End Namespace
