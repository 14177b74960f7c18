' Accepts only digits, control keys such as Backspace, and a leading minus sign typed into an
' empty box.
Partial Friend Class IntegerTextBox

	Private Sub IntegerTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		' The check uses text length, not caret position, so a minus typed before existing digits
		' is rejected.
		If Me.Text.Length = 0 AndAlso e.KeyChar = "-"c Then
			e.Handled = False
		ElseIf Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) Then
			e.Handled = False
		Else
			e.Handled = True
		End If
	End Sub

End Class
