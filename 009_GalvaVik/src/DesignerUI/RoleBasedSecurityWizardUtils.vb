' Helpers for a role-based security wizard's Windows Forms controls and folder and file choices.
' The field-list routines fill a ComboBox with sorted column names, each held as a web ListItem
' whose text and value are both the column name. The FindLikely routines then run an ordered
' cascade of name probes over those items. Each probe normalizes case, underscores and spaces and
' selects the first item that matches. The folder routines open a browser dialog and loop through
' ValidateTargetFolder until the user picks a direct, unreserved subfolder of the application
' directory or cancels, while the remaining functions read template, menu and layout files and
' turn lookup failures into Nothing, an empty string or a wrapped exception.
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.IO
Imports System.Xml

Imports GalvaVik.Designer.ImlParser
Imports GalvaVik.Designer
Imports GalvaVik.Designer.ApplicationFunctions
Imports GalvaVik.Designer.SharedUtils
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Licensing

Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Web.UI.WebControls
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.CommonUtils


Namespace DesignerUI
    ''' <summary>
    ''' Holds only shared members and one constant, so each method works from its arguments, the
    ''' controls passed in and application settings, with no state carried between calls.
    ''' </summary>
    Friend Class RoleBasedSecurityWizardUtils

        ''' <summary>
        ''' This prefix binds only inside the XPath namespace manager. Nodes match on
        ''' LanrodexXmlSerializer.NameSpaceUri, whatever prefix the document itself uses.
        ''' </summary>
        Private Const ImlNameSpace As String = "GEN"

        ' if fieldListCtl.SelectedItem is not nothing at the time this routine is executed, we try
        ' to reselect the same item after repopulation.  otherwise, we reset it to the empty item.
        Friend Shared Sub PopulateFieldList(ByVal tableName As String, _
                ByVal fieldListCtl As System.Windows.Forms.ComboBox, _
                Optional ByVal ExcludeInvalidDataTypes As Boolean = False)

            ' Captures the current column name so it can be reselected after the list is rebuilt;
            ' the Value is the column name because both text and value are set to item.display
            ' below.
            Dim SelectedValue As String
            If Not fieldListCtl.SelectedItem Is Nothing Then
                ' The cast assumes every item in the control is a web ListItem, which is what both
                ' populators add.
                SelectedValue = CType(fieldListCtl.SelectedItem, System.Web.UI.WebControls.ListItem).Value
            Else
                SelectedValue = ""
            End If

            ' An empty table name leaves the list and its current selection untouched.
            If tableName <> "" Then
                fieldListCtl.Items.Clear()
                ' The blank first item lets the user pick no column and is the fallback selection
                ' at index 0.
                fieldListCtl.Items.Add(New System.Web.UI.WebControls.ListItem("", ""))
                ' Each pair carries the column name in display and its data type name in value,
                ' which is what the type filter below reads.
                Dim fieldNames As ArrayList = WizardUtils.GetFieldNamesAndTypes(tableName)

                ' ArrayList.Sort reorders the list in place using the pairs' own comparison, so
                ' the items appear in that order after the blank entry.
                fieldNames.Sort()
                Dim item As OptionValuePair
                For Each item In fieldNames
                    ' With the flag set, columns whose type is Binary, Image, File or Very Large
                    ' String are left out of the list.
                    If (Not ExcludeInvalidDataTypes) OrElse _
                        IsUsableForUserIDOrRoleIDColumn(item.value) Then
                        fieldListCtl.Items.Add(New System.Web.UI.WebControls.ListItem(item.display, item.display))
                    End If
                Next
                Try
                    ' FindStringExact searches item text, which equals the saved value. A miss
                    ' gives -1, which clears the selection, and any exception from the assignment
                    ' falls back to the blank item.
                    fieldListCtl.SelectedIndex = fieldListCtl.FindStringExact(SelectedValue)
                Catch
                    fieldListCtl.SelectedIndex = 0
                End Try
            End If
        End Sub

        ' if fieldListCtl.SelectedItem is not nothing at the time this routine is executed, we try
        ' to reselect the same item after repopulation.  otherwise, we reset it to the empty item.
        Friend Shared Sub PopulateFieldList(ByVal fieldNames As ArrayList, _
            ByVal fieldListCtl As System.Windows.Forms.ComboBox, _
            Optional ByVal ExcludeInvalidDataTypes As Boolean = False, _
            Optional ByVal preSelectItem As Boolean = True)

            ' Unlike the table overload, the caller supplies the pairs, and preSelectItem False
            ' skips both capturing and restoring the old selection.
            Dim SelectedValue As String = ""
            If preSelectItem Then
                If Not fieldListCtl.SelectedItem Is Nothing Then
                    SelectedValue = CType(fieldListCtl.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                Else
                    SelectedValue = ""
                End If
            End If

            ' An empty list leaves the control exactly as it was rather than resetting it to the
            ' blank item.
            If fieldNames.Count > 0 Then
                fieldListCtl.Items.Clear()
                fieldListCtl.Items.Add(New System.Web.UI.WebControls.ListItem("", ""))

                ' This sorts the caller's ArrayList in place, so the caller sees the new order as
                ' well.
                fieldNames.Sort()
                Dim item As OptionValuePair
                For Each item In fieldNames
                    If (Not ExcludeInvalidDataTypes) OrElse _
                        IsUsableForUserIDOrRoleIDColumn(item.value) Then
                        fieldListCtl.Items.Add(New System.Web.UI.WebControls.ListItem(item.display, item.display))
                    End If
                Next

                If preSelectItem Then
                    Try
                        fieldListCtl.SelectedIndex = fieldListCtl.FindStringExact(SelectedValue)
                    Catch
                        fieldListCtl.SelectedIndex = 0
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Judges a column only by its type name: the four listed names are rejected, and every
        ''' other string, including an unknown or empty one, is accepted.
        ''' </summary>
        Friend Shared Function IsUsableForUserIDOrRoleIDColumn(ByVal type As String) As Boolean
            Select Case type
                Case "Binary", "Image", "File", "Very Large String"
                    Return False
                Case Else
                    Return True
            End Select
        End Function


        ''' <summary>
        ''' For example, "User_Name", "USER NAME" and "username" all reduce to "USERNAME", but
        ''' hyphens survive, so "E-Mail" never equals "EMAIL". The first match in list order is
        ''' selected and True returned; with no match the selection stays as it was.
        ''' </summary>
        Friend Shared Function FindAndSelectFieldItemValueEquals( _
                    ByRef fieldListControl As System.Windows.Forms.ComboBox, _
                    ByVal TargetString As String) As Boolean
            Dim itemValue As String
            Dim i As Integer
            ' replace underscores with spaces, and all spaces with nothing, and then compare to targetString
            For i = 0 To fieldListControl.Items.Count - 1
                itemValue = CType(fieldListControl.Items(i), System.Web.UI.WebControls.ListItem).Value
                If (StringUtils.InvariantUCase(itemValue).Replace("_", " ").Replace(" ", "") = StringUtils.InvariantUCase(TargetString).Replace("_", " ").Replace(" ", "")) Then
                    fieldListControl.SelectedIndex = i
                    Return True
                End If
            Next
            Return False
        End Function

        ' replace underscores with spaces, and all spaces with nothing, and then see if itemValue ends with targetString
        Friend Shared Function FindAndSelectFieldItemValueEndsWith( _
                    ByRef fieldListControl As System.Windows.Forms.ComboBox, _
                    ByVal TargetString As String, _
                    ByVal excludesString As String) As Boolean
            Dim itemValue As String
            Dim i As Integer
            ' Items whose normalized value contains the normalized excludesString are skipped, and
            ' Nothing turns that test off. With target "ID" and excludes "ROLE", "User_ID" is
            ' selected while "Role_ID" is passed over.
            For i = 0 To fieldListControl.Items.Count - 1
                itemValue = CType(fieldListControl.Items(i), System.Web.UI.WebControls.ListItem).Value
                If IsNothing(excludesString) OrElse _
                    StringUtils.InvariantUCase(itemValue).Replace("_", " ").Replace(" ", "").IndexOf(StringUtils.InvariantUCase(excludesString).Replace("_", " ").Replace(" ", "")) < 0 Then

                    If StringUtils.InvariantUCase(itemValue).Replace("_", " ").Replace(" ", "").EndsWith(StringUtils.InvariantUCase(TargetString).Replace("_", " ").Replace(" ", "")) Then
                        fieldListControl.SelectedIndex = i
                        ' found match
                        Return True
                    End If
                End If
            Next
            ' did not find match
            Return False
        End Function

        ' replace underscores with spaces, and all spaces with nothing, and then see if itemValue contains targetString
        Friend Shared Function FindAndSelectFieldItemValueContains( _
                    ByRef fieldListControl As System.Windows.Forms.ComboBox, _
                    ByVal containsString As String, _
                    ByVal excludesString As String) As Boolean
            Dim itemValue As String
            Dim i As Integer
            ' The blank item reduces to an empty string, so it can never satisfy a contains test
            ' for a non-empty target.
            For i = 0 To fieldListControl.Items.Count - 1
                ' The item is normalized once per pass, while the search strings are normalized
                ' again on each comparison. With contains "ID" and excludes "USER", "Role_ID"
                ' matches and "User_ID" does not.
                itemValue = StringUtils.InvariantUCase(CType(fieldListControl.Items(i), System.Web.UI.WebControls.ListItem).Value).Replace("_", " ").Replace(" ", "")
                If IsNothing(excludesString) Then
                    If itemValue.IndexOf(StringUtils.InvariantUCase(containsString).Replace("_", " ").Replace(" ", "")) > -1 Then
                        '   found match - itemValue contains containsString
                        fieldListControl.SelectedIndex = i
                        Return True
                    End If
                Else
                    If (itemValue.IndexOf(StringUtils.InvariantUCase(containsString).Replace("_", " ").Replace(" ", "")) > -1) AndAlso _
                        itemValue.IndexOf(StringUtils.InvariantUCase(excludesString).Replace("_", " ").Replace(" ", "")) < 0 Then
                        '   found match - itemValue contains containsString but not excludesString
                        fieldListControl.SelectedIndex = i
                        Return True
                    End If
                End If
            Next
            ' did not find match
            Return False
        End Function

        ''' <summary>
        ''' Picks a likely user-name column by trying probes from most to least specific and
        ''' stopping at the first one that selects something. If none matches, the item at index 0
        ''' stays selected.
        ''' </summary>
        Friend Shared Sub FindLikelyUserNameField(ByRef fieldListCtl As System.Windows.Forms.ComboBox, _
            ByVal tablename As String)

            ' auto-set value to first item
            fieldListCtl.SelectedIndex = 0
            Dim col1 As String
            Dim col2 As String
            Dim col3 As String

            col1 = tablename & "NAME"
            col2 = tablename & "NAME"
            col3 = tablename & "NAME"
            ' For a table name longer than three characters that ends in S, col2 and col3 drop one
            ' and two trailing characters as singular guesses. "Users" gives UserNAME and UseNAME,
            ' and "Addresses" gives AddresseNAME and AddressNAME; otherwise all three are the
            ' same.
            If tablename.Length > 3 Then
                If tablename.ToUpperInvariant.EndsWith("S") Then
                    col2 = tablename.Substring(0, tablename.Length - 1) & "NAME"
                    col3 = tablename.Substring(0, tablename.Length - 2) & "NAME"
                End If
            End If

            ' Exact probes run before suffix and substring probes, so a precise column wins over
            ' one that merely contains the word.
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "USERNAME")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "USER_NAME")) Then Exit Sub
            If (FindAndSelectFieldItemValueEndsWith(fieldListCtl, "USERNAME", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueEndsWith(fieldListCtl, "USER_NAME", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "USER")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "NAME")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col1)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col2)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col3)) Then Exit Sub
            If (FindAndSelectFieldItemValueEndsWith(fieldListCtl, "USER", Nothing)) Then Exit Sub
            ' Normalization keeps hyphens, so this probe finds names spelled EMAIL and the next
            ' one finds only hyphenated spellings.
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "EMAIL", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "E-MAIL", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "USR", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "USERID")) Then Exit Sub
            If (FindAndSelectFieldItemValueEndsWith(fieldListCtl, "NAME", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "ID")) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "SIGN", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "USER", Nothing)) Then Exit Sub
            ' This last probe, a bare contains "ID", accepts almost any key column when nothing
            ' closer was found.
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "ID", Nothing)) Then Exit Sub
        End Sub

        ''' <summary>
        ''' Password probes run from exact generic names, through table-prefixed names, to ever
        ''' looser fragments, stopping at the first hit.
        ''' </summary>
        Friend Shared Sub FindLikelyPasswordField(ByRef fieldListCtl As System.Windows.Forms.ComboBox, _
            ByVal tablename As String)

            ' auto-set value to first item
            fieldListCtl.SelectedIndex = 0
            Dim col1 As String
            Dim col2 As String
            Dim col3 As String

            ' With "Users", the three guesses are UsersPASSWORD, UserPASSWORD and UsePASSWORD.
            col1 = tablename & "PASSWORD"
            col2 = tablename & "PASSWORD"
            col3 = tablename & "PASSWORD"
            If tablename.Length > 3 Then
                If tablename.ToUpperInvariant.EndsWith("S") Then
                    col2 = tablename.Substring(0, tablename.Length - 1) & "PASSWORD"
                    col3 = tablename.Substring(0, tablename.Length - 2) & "PASSWORD"
                End If
            End If

            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "PASSWORD")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "PIN")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col1)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col2)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col3)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "PASSWORD", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "PIN", Nothing)) Then Exit Sub
            ' These short fragments run last, so they only decide when no fuller password-like
            ' name matched.
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "PASS", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "WORD", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "WRD", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "PSS", Nothing)) Then Exit Sub
        End Sub

        ''' <summary>
        ''' Email probes run from exact spellings to table-prefixed names to substring matches,
        ''' stopping at the first hit.
        ''' </summary>
        Friend Shared Sub FindLikelyEmailField(ByRef fieldListCtl As System.Windows.Forms.ComboBox, _
            ByVal tablename As String)

            ' auto-set value to first item
            fieldListCtl.SelectedIndex = 0
            Dim col1 As String
            Dim col2 As String
            Dim col3 As String

            col1 = tablename & "EMAIL"
            col2 = tablename & "EMAIL"
            col3 = tablename & "EMAIL"
            If tablename.Length > 3 Then
                If tablename.ToUpperInvariant.EndsWith("S") Then
                    col2 = tablename.Substring(0, tablename.Length - 1) & "EMAIL"
                    col3 = tablename.Substring(0, tablename.Length - 2) & "EMAIL"
                End If
            End If

            ' Hyphenated spellings keep their hyphen after normalization, so each needs its own
            ' probe, while EMAIL_ADDRESS and EMAILADDRESS reduce to the same key.
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "EMAIL")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "E-MAIL")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "E-MAILADDRESS")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "EMAILADDRESS")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "EMAIL_ADDRESS")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "E-MAIL_ADDRESS")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col1)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col2)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col3)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "EMAIL", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "EMAIL_ADDRESS", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "EMAILADDRESS", Nothing)) Then Exit Sub
        End Sub

        Friend Shared Sub FindLikelyUserIDField(ByRef fieldListCtl As System.Windows.Forms.ComboBox, _
            ByVal tablename As String)

            ' auto-set value to first item
            fieldListCtl.SelectedIndex = 0
            Dim col1 As String
            Dim col2 As String
            Dim col3 As String

            ' The prefixed guesses differ only in underscores, which normalization drops; "Users"
            ' gives USERSID, USERID and USEID.
            col1 = tablename & "_ID"
            col2 = tablename & "_ID"
            col3 = tablename & "_ID"
            If tablename.Length > 3 Then
                If tablename.ToUpperInvariant.EndsWith("S") Then
                    col2 = tablename.Substring(0, tablename.Length - 1) & "ID"
                    col3 = tablename.Substring(0, tablename.Length - 2) & "ID"
                End If
            End If

            ' Exact user-key names run first, and a bare ID column is taken before any suffix or
            ' substring probe.
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "USER ID")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "USERID")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "ID")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "USER")) Then Exit Sub
            If (FindAndSelectFieldItemValueEndsWith(fieldListCtl, "USER_ID", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "USER_ID", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "USERID", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col1)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col2)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col3)) Then Exit Sub
            ' The ends-with and contains probes for ID skip names containing ROLE, so a role key
            ' is not taken as the user key.
            If (FindAndSelectFieldItemValueEndsWith(fieldListCtl, "ID", "ROLE")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "USERNAME")) Then Exit Sub
            ' When no ID-like column exists, email or user-like columns are offered as the
            ' identifier.
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "EMAIL", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "E-MAIL", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "ID", "ROLE")) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "USER", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "USR", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "SIGN", Nothing)) Then Exit Sub
        End Sub

        Friend Shared Sub FindLikelyRoleIDField(ByRef fieldListCtl As System.Windows.Forms.ComboBox, _
            ByVal tablename As String)

            ' auto-set value to first item
            If fieldListCtl.Items.Count > 0 Then
                fieldListCtl.SelectedIndex = 0
            End If
            Dim col1 As String
            Dim col2 As String
            Dim col3 As String

            col1 = tablename & "ID"
            col2 = tablename & "ID"
            col3 = tablename & "ID"
            If tablename.Length > 3 Then
                If tablename.ToUpperInvariant.EndsWith("S") Then
                    col2 = tablename.Substring(0, tablename.Length - 1) & "ID"
                    col3 = tablename.Substring(0, tablename.Length - 2) & "ID"
                End If
            End If

            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "ROLEID")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "ROLE_ID")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "ROLE")) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col1)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col2)) Then Exit Sub
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, col3)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "ROLE", Nothing)) Then Exit Sub
            ' ID columns that mention USER are skipped, so the user key is not chosen as the role
            ' key.
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "ID", "USER")) Then Exit Sub
            ' After the key probes, name, display and value columns are accepted as a role
            ' identifier.
            If (FindAndSelectFieldItemValueEquals(fieldListCtl, "NAME")) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "NAME", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "DISPLAY", Nothing)) Then Exit Sub
            If (FindAndSelectFieldItemValueContains(fieldListCtl, "VALUE", Nothing)) Then Exit Sub
        End Sub

        Friend Shared Sub InitializeTemplateList( _
            ByRef templateListCtl As System.Windows.Forms.ListBox, _
            ByVal themeName As String, _
            ByVal currentTemplate As String, _
            ByVal pageType As String)

            ' Clearing first means the list holds only the theme's templates for this page type
            ' after the call.
            templateListCtl.Items.Clear()

            Dim layout As PanelTemplate
            Dim templateFileName As String
            Dim ListItem As ListItem
            Dim CurrentTemplateName As String

            For Each layout In PanelTemplateManager.GetTemplatesByTheme(themeName)
                ' Only templates whose PanelType equals pageType are listed; each shows FileName
                ' and carries FilePath as its value.
                If layout.PanelType = pageType Then
                    ListItem = New ListItem(layout.FileName, layout.FilePath)
                    templateListCtl.Items.Add(ListItem)

                    CurrentTemplateName = _
                        StringUtils.InvariantUCase(Path.GetFileName(currentTemplate))

                    templateFileName = StringUtils.InvariantUCase(Path.GetFileName(layout.FilePath))
                    ' Matching uses the file name only, ignoring folder and case, so
                    ' "C:\Old\Grid.html" selects any listed template named grid.html. When several
                    ' match, the last one added stays selected.
                    If Not (IsNothing(currentTemplate)) AndAlso _
                            CurrentTemplateName.Equals(templateFileName) Then
                        templateListCtl.SelectedItem = ListItem
                    End If
                End If
            Next
            ' A sole template is always selected, on both the web ListItem and the ListBox, even
            ' if it did not match currentTemplate.
            If templateListCtl.Items.Count = 1 Then
                CType(templateListCtl.Items(0), System.Web.UI.WebControls.ListItem).Selected = True
                templateListCtl.SelectedIndex = 0
            End If
        End Sub


        ''' <summary>
        ''' Returns the chosen path, or Nothing when the user cancels. With validate True, the
        ''' dialog reopens after each rejected choice, and ValidateTargetFolder has already shown
        ''' the reason.
        ''' </summary>
        Friend Shared Function GetTargetFolder(ByVal instructions As String, _
                                            Optional ByVal defaultPath As String = "", _
                                            Optional ByVal validate As Boolean = True) As String
            Dim fBrowser As New FolderBrowserDialog
            fBrowser.RootFolder = Environment.SpecialFolder.MyComputer
            fBrowser.ShowNewFolderButton = True
            ' A missing or nonexistent defaultPath starts the browser at the application directory
            ' instead.
            If defaultPath <> "" Then
                If System.IO.Directory.Exists(defaultPath) Then
                    fBrowser.SelectedPath = defaultPath
                Else
                    fBrowser.SelectedPath = GetApplicationDirectory()
                End If
            Else
                fBrowser.SelectedPath = GetApplicationDirectory()
            End If

            fBrowser.Description = instructions
            Dim hasSelectedPath As Boolean = False
            ' Loops until a choice passes validation or the dialog returns anything other than OK.
            While True
                Dim diagResult As System.Windows.Forms.DialogResult = fBrowser.ShowDialog()
                If diagResult = Windows.Forms.DialogResult.OK Then
                    If validate Then
                        If ValidateTargetFolder(fBrowser.SelectedPath) Then
                            hasSelectedPath = True
                            Exit While
                        Else
                            ' try again...
                        End If
                    Else
                        hasSelectedPath = True
                        Exit While
                    End If
                Else
                    ' user clicked cancel
                    Exit While
                End If
            End While

            ' SelectedPath still holds the last choice after a cancel, so the flag, not the path,
            ' decides what is returned.
            If hasSelectedPath Then
                Return fBrowser.SelectedPath
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Accepts only an immediate, unreserved child of the application directory, comparing
        ''' uppercased paths. Each rejection shows one warning box and returns False.
        ''' </summary>
        Friend Shared Function ValidateTargetFolder(ByVal targetFolder As String) As Boolean
            Dim hasError As Boolean
            Dim bareFolder As String
            Dim appDir As String = GetApplicationDirectory()
            Dim lcAppDir As String = StringUtils.InvariantUCase(appDir)
            Dim lcTargetDir As String = StringUtils.InvariantUCase(targetFolder)

            Dim errorText As String

            Try
                ' Building a DirectoryInfo checks the path's form without requiring the folder to
                ' exist, and its exception message is shown to the user.
                Dim dirInfo As New DirectoryInfo(targetFolder)
            Catch exp As Exception
                MessageBox.Show(exp.Message & "  Please select a valid directory name.", _
                        "Invalid Folder", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
                Return False
            End Try
            ' can only create subfolders in application folder
            If lcTargetDir = lcAppDir OrElse _
                lcTargetDir.Substring(0, lcTargetDir.Length - 1) = lcAppDir OrElse _
                Not (lcTargetDir.StartsWith(lcAppDir)) Then
                ' Reached when the target is the application folder itself, with or without one
                ' extra trailing character such as a separator, or lies outside it. With app
                ' C:\App, both C:\App\ and D:\Pages are rejected here.
                MessageBox.Show("Please select a subfolder directly underneath the application folder at " & appDir & ".", _
                        "Invalid Folder", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
                Return False
            End If
            ' A separator past the first character of the relative path means more than one level.
            ' With app C:\App, target C:\App\Pages\Admin yields Pages\Admin and is rejected.
            bareFolder = FileUtils.GetRelativePathFromFullPath(appDir, targetFolder)
            If (bareFolder.IndexOf("\") > 0) OrElse (bareFolder.IndexOf("/") > 0) Then
                MessageBox.Show("Please select a subfolder directly underneath the application folder at " & appDir & ".", _
                        "Invalid Folder", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Warning)
                Return False
            End If

            ' Reserved locations are checked in order against the whole uppercased path, and only
            ' the first hit sets the message that is shown.
            hasError = False
            If lcTargetDir = StringUtils.InvariantUCase(GetApplicationPath("BaseClasses", Nothing, "")) Then
                errorText = "The BaseClasses folder is reserved for GalvaVik base class files. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(GetApplicationPath("bin", Nothing, "")) Then
                errorText = "The bin folder is reserved for binary files. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(CommonUtils.GetDataAccessPath(Nothing, Nothing)) Then
                errorText = "The DataAccess folder is reserved for data access class files. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(GetApplicationPath("doc", Nothing, "")) Then
                errorText = "The doc folder is reserved for application documentation. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(GetApplicationPath("Images", Nothing, "")) Then
                errorText = "The Images folder is reserved for image files. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(System.IO.Path.Combine(GetApplicationCurrentStyleDirectory(AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", DeviceSizeEnum.Large), False), "BaseStyles.css")) Then
                errorText = "The Styles folder is reserved for style sheet files. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(GetApplicationPath("StoredProcedures", Nothing, "")) Then
                errorText = "The StoredProcedures folder is reserved for stored procedure files. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(GetApplicationPath("Web References", Nothing, "")) Then
                errorText = "The Web References folder is reserved for Visual Studio web references. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(GetApplicationPath("TestConfiguration", Nothing, "")) Then
                errorText = "The TestConfiguration folder is reserved for a test application used to test your system configuration. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf lcTargetDir = StringUtils.InvariantUCase(GetApplicationPath("Troubleshooting", Nothing, "")) Then
                errorText = "The TroubleShootingWizard folder is reserved for a test application used to test your system configuration. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf IsReservedPageFolder(lcTargetDir, True) Then
                errorText = "The selected folder is reserved. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            ElseIf IsReservedApplicationFolder(lcTargetDir, True) Then
                errorText = "The selected folder is reserved. Please select a different folder under the application folder " & appDir & "."
                hasError = True
            End If

            If hasError Then
                MessageBox.Show(errorText, "Reserved Folder", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            Return True

        End Function

        ' infers the directory and layout name from the pageURL, which is assumed to follow
        ' the format 'folder1/folder2/pagename.aspx' where folder1, etc. are optional.
        Friend Shared Sub InferPageProperties(ByVal pageURL As String, ByRef dir As String, ByRef layout As String)
            ' For example, "Admin/Users/Edit.aspx" gives dir = application directory\Admin\Users
            ' and layout "Edit", while "Home.aspx" leaves dir at the application directory.
            dir = GetApplicationDirectory()
            Dim pageParts() As String
            pageParts = pageURL.Split(New Char() {"/"c})
            If pageParts.Length > 1 Then
                For i As Integer = 0 To pageParts.Length - 2
                    dir = Path.Combine(dir, pageParts(i))
                Next
            End If
            If pageParts.Length > 0 Then
                ' Replace is case-sensitive and removes ".aspx" wherever it appears, so
                ' "Home.ASPX" keeps its extension.
                layout = pageParts(pageParts.Length - 1).Replace(".aspx", "")
            Else
                layout = ""
            End If
        End Sub

        ''' <summary>
        ''' Parses the template file, serializes the parsed tree to XML and returns its root
        ''' TEMPLATE element, or Nothing when the root is not a TEMPLATE element in the serializer's
        ''' namespace.
        ''' </summary>
        Friend Shared Function GetTemplateCommentNode(ByVal layoutFilePath As String) As XmlNode
            Dim layoutTemplateNode As XmlNode
            Dim imlDoc As LanrodexRootElement
            Dim fastParser As New FastImlParser()
            Try
                imlDoc = fastParser.ParseFile(layoutFilePath)
            Catch ex As Exception
                ' Parse failures are rethrown with a prefix for the user; only the inner message
                ' is kept, not the original exception.
                Throw New Exception(" The template file is invalid:" & vbCrLf & ex.Message)
            End Try
            Dim serializer As New LanrodexXmlSerializer()
            layoutTemplateNode = CType(serializer.Visit(imlDoc), XmlNode)
            ' The namespace manager is built on the document's own name table so the prefixed
            ' XPath below can resolve.
            Dim templateNamespaceManager As New XmlNamespaceManager(layoutTemplateNode.OwnerDocument.NameTable)
            templateNamespaceManager.AddNamespace(ImlNameSpace, LanrodexXmlSerializer.NameSpaceUri)
            Dim templateNode As XmlNode = layoutTemplateNode.SelectSingleNode("/" & ImlNameSpace & ":TEMPLATE", templateNamespaceManager)
            Return templateNode
        End Function

        ''' <summary>
        ''' Follows a chain of definition files to a menu button label: the page's definition, its
        ''' Menu or MenuV compositor, that compositor's Layout attribute and HiliteSettings
        ''' property, the menu layout's own definition, and the Button-Text of the compositor named
        ''' by HiliteSettings. Any missing link or any exception yields Nothing.
        ''' </summary>
        Friend Shared Function GetMenuText(ByVal fileName As String) As String
            Try
                Dim layoutFilePath As String = FileManager.GetCBFFilePath(fileName, False)
                If Not IsNothing(layoutFilePath) AndAlso File.Exists(layoutFilePath) Then
                    Dim layoutComponentDefinition As New ComponentDefinition(layoutFilePath)
                    Dim menuCompositor As ComponentAttributeGroup
                    If Not IsNothing(layoutComponentDefinition) Then
                        ' Menu is used when both compositors exist.
                        If layoutComponentDefinition.IsCompositorExisting("Menu") Then
                            menuCompositor = layoutComponentDefinition.GetCompositor("Menu", False)
                        ElseIf layoutComponentDefinition.IsCompositorExisting("MenuV") Then
                            menuCompositor = layoutComponentDefinition.GetCompositor("MenuV", False)
                        End If
                        If Not IsNothing(menuCompositor) Then
                            Dim hiliteSetting As String = menuCompositor.GetPropertyString("HiliteSettings", False, Nothing)
                            Dim menuLayout As String = menuCompositor.GetAttribute("Layout", Nothing)
                            If Not IsNothing(menuLayout) AndAlso Not IsNothing(hiliteSetting) Then
                                Dim menuLayoutPath As String
                                Dim appDir As String = GetApplicationDirectory()
                                ' Everything up to and including the first backslash is dropped
                                ' before joining to the application directory, so "Menus\Top.html"
                                ' becomes appDir\Top.html. A value with no backslash is used whole
                                ' because IndexOf returns -1.
                                menuLayoutPath = Path.Combine(appDir, menuLayout.Substring(menuLayout.IndexOf("\") + 1))
                                If File.Exists(menuLayoutPath) Then
                                    Dim menuLayoutDefinitionFilePath As String = FileManager.GetCBFFilePath(menuLayoutPath, False)
                                    If File.Exists(menuLayoutDefinitionFilePath) Then
                                        Dim menuLayoutComponentDefinition As New ComponentDefinition(menuLayoutDefinitionFilePath)
                                        ' The HiliteSettings value is used as a compositor name
                                        ' inside the menu layout's definition.
                                        Dim hiliteCompositor As ComponentAttributeGroup = menuLayoutComponentDefinition.GetCompositor(hiliteSetting, False)
                                        If Not IsNothing(hiliteCompositor) Then
                                            Dim buttonText As String = hiliteCompositor.GetPropertyString("Button-Text", False, Nothing)
                                            Return buttonText
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the file's text, or an empty string when the path is Nothing, the file is
        ''' missing or reading fails, so callers cannot tell an empty file from a failure.
        ''' </summary>
        Friend Shared Function GetLayoutHTML(ByVal layoutPath As String) As String
            If Not IsNothing(layoutPath) AndAlso File.Exists(layoutPath) Then
                Dim layoutHTML As String = ""
                Try
                    layoutHTML = CommonUtils.ReadTextFile(layoutPath)
                Catch ex As Exception
                    layoutHTML = ""
                End Try
                Return layoutHTML
            End If
            Return ""
        End Function


    End Class

End Namespace
