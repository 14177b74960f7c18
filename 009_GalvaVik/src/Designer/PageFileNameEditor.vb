Namespace Designer

	Public Class PageFileNameEditor
		Inherits System.Drawing.Design.UITypeEditor

		''' <summary>
		''' Label|pattern pairs give three filters; FileDialog.FilterIndex counts them from 1 to 3.
		''' </summary>
		Friend Const FileFilter As String = "ASPX Files (*.aspx)|*.aspx|HTML Files (*.html)|*.html|All Files (*.*)|*.*"
	End Class

End Namespace
