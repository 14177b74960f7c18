' Property-grid editor for a page URL. It opens a file dialog in the folder of the current value
' and lets the user pick an existing file. The choice is returned as a "~/" path relative to the
' application path, rewritten under "~/_layouts/<application name>/" for SharePoint projects.
' Cancelling returns the value that was passed in.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms

Namespace Designer
	Public Class URLPropertyUITypeEditor
		Inherits UITypeEditor
        Private Const ASPX_FILTER As String = "ASPX Files (*.aspx)|*.aspx|HTML Files (*.html)|*.html|All Files (*.*)|*.*"

		''' <summary>
		''' Modal makes the property grid show an ellipsis button, which calls EditValue.
		''' </summary>
		Public Overloads Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
			Return UITypeEditorEditStyle.Modal
		End Function

		Public Overloads Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object

            Dim errorMsg As String = ""
			Dim openDialog As OpenFileDialog = New OpenFileDialog
			Dim result As DialogResult
			Dim directory() As String = New String() {"\"}

			' Forward slashes are converted so that the folder names appended below join onto a
			' backslash path.
			openDialog.InitialDirectory = SharedUtils.GetApplicationPath("", "", "").Replace("/", "\")

			'the initial directory needs to be a normal path like c:\Test (i.e. Windows search path notation)
			If Not openDialog.InitialDirectory.EndsWith("\") Then openDialog.InitialDirectory &= "\"

			If value IsNot Nothing Then
				Dim currentAction() As String = value.ToString().Replace("/", "\").Split(directory, StringSplitOptions.RemoveEmptyEntries)

				' Starts the dialog in the folder of the current page below the application path. For example,
				' "~/Reports/Show.aspx" splits into "~", "Reports" and "Show.aspx", so the dialog
				' starts in the Reports folder.
				If currentAction.Length > 1 Then
					Dim firstFolder As Integer = If(currentAction(0) = "~", 1, 0)
					' The count Length - 1 - firstFolder leaves out the last segment, which is the
					' file name. A value with a single segment such as "Show.aspx" leaves the
					' dialog at the application path.
					openDialog.InitialDirectory &= String.Join("\", currentAction, firstFolder, currentAction.Length - 1 - firstFolder)
				End If

			End If
            openDialog.Filter = ASPX_FILTER

			openDialog.FilterIndex = 0
			openDialog.Title = "Select a page or file:"

			' IndexOf is called late-bound on the Object value. When the current page is a mobile
			' page, the mobile filter is prepended so it appears first in the list.
			If value IsNot Nothing AndAlso value.indexof("Mobile.aspx") >= 0 Then
				openDialog.Filter = "Mobile ASPX Files|*Mobile.aspx|" + openDialog.Filter
			End If

			Dim validFile As Boolean = False

			' The dialog repeats until the user cancels or picks a file that exists. A name that
			' does not exist shows the warning box and the dialog opens again.
			Do
				result = openDialog.ShowDialog()
				If result = DialogResult.Cancel Then Exit Do

				validFile = If(Not IsNothing(openDialog.FileName) AndAlso IO.File.Exists(openDialog.FileName), True, False)

				If validFile = True Then
					Dim pageName As String = "~/"
                    pageName += BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationPath("", "", ""), openDialog.FileName)

					pageName = pageName.Replace("\", "/")

                    If (AppInfoSettings.Current.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then
                        If pageName.StartsWith("~/") AndAlso Not pageName.StartsWith("~/_layouts/") Then
                            ' For example, "~/Reports/Show.aspx" in an application named Sales
                            ' becomes "~/_layouts/Sales/Reports/Show.aspx". Replace acts on every
                            ' "~/" in the string, not only the first.
                            pageName = pageName.Replace("~/", "~/_layouts/" + ApplicationFunctions.GetApplicationName() + "/")
                        End If
                    End If

                    'remove "../" from the relative path
                    If (pageName.Contains("../")) Then
                        ' Every "../" is removed wherever it occurs, so "~/../Shared/X.aspx"
                        ' becomes "~/Shared/X.aspx".
                        pageName = pageName.Replace("../", "")
                    End If

                    value = pageName
                Else
                    System.Windows.Forms.MessageBox.Show(errorMsg, "Invalid Redirect URL:", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)

                End If
            Loop Until result = DialogResult.Cancel OrElse validFile = True

            openDialog.Dispose()


            ' On Cancel, value still holds what was passed in, so the property keeps its old
            ' setting.
            Return value

		End Function

	End Class

End Namespace
