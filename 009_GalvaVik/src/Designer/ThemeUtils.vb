' Copies a named theme from the ApplicationThemes folder under the code path into a destination
' directory. HTML and XML templates go into a Shared subfolder, style sheets go into the
' destination itself, and GIF images go into an Images subfolder. Most files pass through
' PageUtils.CopyFileConditionallyWithCancel, and a Cancel result from it stops the whole copy. A
' group of XML files is copied only when no copy exists yet. Files copied before a cancel stay in
' place.
Option Strict On
Option Explicit On

Imports System.IO

Imports GalvaVik.DesignerUI.PageBuilder

namespace Designer
Friend Class ThemeUtils

    ''' <summary>
    ''' Both arguments are checked first. A null, empty or whitespace-only theme name or destination
    ''' throws ArgumentException. A destination that does not exist throws a plain Exception and is
    ''' not created.
    ''' </summary>
    Friend Shared Sub Copy(ByVal themeName As String, ByVal destinationDirectory As String)
        If themeName Is Nothing OrElse themeName.Trim() = "" Then
            Throw New ArgumentException("themeName")
        End If

        If destinationDirectory Is Nothing OrElse destinationDirectory.Trim() = "" Then
            Throw New ArgumentException("destinationDirectory")
        End If

        If Not Directory.Exists(destinationDirectory) Then
            Throw New Exception("The destination directory [" & destinationDirectory & "] does not exist.")
        End If

        Dim originalThemeDirectory As String

        ' The source folder is not checked here, so a missing theme folder or file first shows up
        ' as an exception when File.Copy or Directory.GetFiles runs. For example, code path
        ' "C:\App" and theme "Blue" give "C:\App\ApplicationThemes\Blue".
        originalThemeDirectory = SharedUtils.GetCodePath() & "\ApplicationThemes\" & themeName

		' Shared is created when missing, so the caller only has to supply an existing destination
		' directory.
		Dim sharedDirectory As String = destinationDirectory & "\Shared"
		If Not Directory.Exists(sharedDirectory) Then
			Directory.CreateDirectory(sharedDirectory)
		End If
		'copy these html templates to the shared folder inside the "theme" folder
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\ThemeButton.html", sharedDirectory & "\ThemeButton.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\ThemeButtonMobile.html", sharedDirectory & "\ThemeButtonMobile.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Dialog_Page.html", sharedDirectory & "\Dialog_Page.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Header_Row_Embedded.html", sharedDirectory & "\Header_Row_Embedded.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Menu.html", sharedDirectory & "\Menu.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Menu_Item.html", sharedDirectory & "\Menu_Item.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Menu_Item_Highlighted.html", sharedDirectory & "\Menu_Item_Highlighted.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Other.html", sharedDirectory & "\Other.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Page.html", sharedDirectory & "\Page.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Record.html", sharedDirectory & "\Record.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Record_Row_Embedded.html", sharedDirectory & "\Record_Row_Embedded.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Table_View.html", sharedDirectory & "\Table_View.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Table_View_Embedded.html", sharedDirectory & "\Table_View_Embedded.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If

		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Footer.html", sharedDirectory & "\Footer.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If

		' These XML files skip the conditional copy. An existing file in Shared is left untouched
		' with no prompt, and only a missing one is copied, so edits made to these files in the
		' destination survive a repeated theme copy.
		If Not File.Exists(sharedDirectory & "\Dialog_Page.xml") Then
			File.Copy(originalThemeDirectory & "\Dialog_Page.xml", sharedDirectory & "\Dialog_Page.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Menu.xml") Then
			File.Copy(originalThemeDirectory & "\Menu.xml", sharedDirectory & "\Menu.xml")
		End If
		If Not File.Exists(sharedDirectory & "\MenuMobile.xml") Then
			File.Copy(originalThemeDirectory & "\MenuMobile.xml", sharedDirectory & "\MenuMobile.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Menu_Item.xml") Then
			File.Copy(originalThemeDirectory & "\Menu_Item.xml", sharedDirectory & "\Menu_Item.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Other.xml") Then
			File.Copy(originalThemeDirectory & "\Other.xml", sharedDirectory & "\Other.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Page.xml") Then
			File.Copy(originalThemeDirectory & "\Page.xml", sharedDirectory & "\Page.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Record.xml") Then
			File.Copy(originalThemeDirectory & "\Record.xml", sharedDirectory & "\Record.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Table_View.xml") Then
			File.Copy(originalThemeDirectory & "\Table_View.xml", sharedDirectory & "\Table_View.xml")
		End If

		If Not File.Exists(sharedDirectory & "\Footer.xml") Then
			File.Copy(originalThemeDirectory & "\Footer.xml", sharedDirectory & "\Footer.xml")
		End If

		' Button.xml and Menu_Item_Highlighted.xml, unlike the XML group just above, go through
		' the conditional copy and can therefore stop the method on Cancel.
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Button.xml", sharedDirectory & "\Button.xml", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Menu_Item_Highlighted.xml", sharedDirectory & "\Menu_Item_Highlighted.xml", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		' The total-row, pagination, search, header-row, record-row and range-filter templates
		' come after the first XML group. A Cancel among them therefore leaves that group already
		' copied.
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Grand_Total_Row.html", sharedDirectory & "\Grand_Total_Row.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Grand_Total_Row_Embedded.html", sharedDirectory & "\Grand_Total_Row_Embedded.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Page_Total_Row.html", sharedDirectory & "\Page_Total_Row.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Page_Total_Row_Embedded.html", sharedDirectory & "\Page_Total_Row_Embedded.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Pagination.html", sharedDirectory & "\Pagination.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Pagination_Button.html", sharedDirectory & "\Pagination_Button.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Search.html", sharedDirectory & "\Search.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Header_Row.html", sharedDirectory & "\Header_Row.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Record_Row.html", sharedDirectory & "\Record_Row.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Range_Filter.html", sharedDirectory & "\Range_Filter.html", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If

		' These XML files follow the same keep-if-present rule as the earlier group.
		' Date_Range_Filter is copied only as XML here, with no matching HTML template.
		If Not File.Exists(sharedDirectory & "\Grand_Total_Row.xml") Then
			File.Copy(originalThemeDirectory & "\Grand_Total_Row.xml", sharedDirectory & "\Grand_Total_Row.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Page_Total_Row.xml") Then
			File.Copy(originalThemeDirectory & "\Page_Total_Row.xml", sharedDirectory & "\Page_Total_Row.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Search.xml") Then
			File.Copy(originalThemeDirectory & "\Search.xml", sharedDirectory & "\Search.xml")
		End If

		If Not File.Exists(sharedDirectory & "\Header_Row.xml") Then
			File.Copy(originalThemeDirectory & "\Header_Row.xml", sharedDirectory & "\Header_Row.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Record_Row.xml") Then
			File.Copy(originalThemeDirectory & "\Record_Row.xml", sharedDirectory & "\Record_Row.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Range_Filter.xml") Then
			File.Copy(originalThemeDirectory & "\Range_Filter.xml", sharedDirectory & "\Range_Filter.xml")
		End If
		If Not File.Exists(sharedDirectory & "\Date_Range_Filter.xml") Then
			File.Copy(originalThemeDirectory & "\Date_Range_Filter.xml", sharedDirectory & "\Date_Range_Filter.xml")
		End If

		' The two pagination XML files use the conditional copy, like their HTML counterparts
		' above, so a Cancel here also skips the CSS and images.
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Pagination.xml", sharedDirectory & "\Pagination.xml", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If
		If PageUtils.CopyFileConditionallyWithCancel(originalThemeDirectory & "\Pagination_Button.xml", sharedDirectory & "\Pagination_Button.xml", False, True) = System.Windows.Forms.DialogResult.Cancel Then
			Exit Sub
		End If


		' GIF images go into an Images subfolder, which is created here if it is missing. Style
		' sheets are written directly into the destination directory.
		Dim destinationImageDirectory As String = destinationDirectory & "\Images"

		If Not Directory.Exists(destinationImageDirectory) Then
			Directory.CreateDirectory(destinationImageDirectory)
		End If

		'Copy css

		Dim cssFiles As String() = Directory.GetFiles(originalThemeDirectory, "*.css")
		' GetFiles with a pattern and no search option lists only the top level of the theme
		' folder, so style sheets in its subfolders are not copied.
		Dim cssFile As String

			For Each cssFile In cssFiles
				' The substring from the last backslash keeps that backslash. For example,
				' "C:\App\ApplicationThemes\Blue\Style.css" yields "\Style.css", and the target
				' becomes destinationDirectory & "\Style.css".
				If PageUtils.CopyFileConditionallyWithCancel(cssFile, destinationDirectory & cssFile.Substring(cssFile.LastIndexOf("\")), False, True) = System.Windows.Forms.DialogResult.Cancel Then
					Exit Sub
				End If
			Next


			'Copy Images
			Dim imageFiles As String() = Directory.GetFiles(originalThemeDirectory, "*.gif")
			Dim imageFile As String

		' Only .gif files are copied, from the top level of the theme folder, and other image
		' types there are left behind. File names are built the same way as for the CSS files,
		' with the Images folder as the target. A Cancel leaves the earlier images copied and
		' skips the rest.
		For Each imageFile In imageFiles
            If PageUtils.CopyFileConditionallyWithCancel(imageFile, destinationImageDirectory & imageFile.Substring(imageFile.LastIndexOf("\")), False, True) = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
		Next

    End Sub

End Class

End Namespace
