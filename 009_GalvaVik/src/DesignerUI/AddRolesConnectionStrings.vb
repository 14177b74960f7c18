Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.DirectoryServices
Imports BaseClasses.Utils

Namespace DesignerUI
Partial Class AddRolesConnectionStrings
    ''' <summary>
    ''' Shared, so one record outlives each dialog instance: the caller fills it before New when
    ''' editing and reads it after the form closes; its name and cString are blanked on every exit
    ''' except OK.
    ''' </summary>
    Friend Shared Property connString() As RoleManagerConfigStep.RoleConnString
        Get
            Return _connString
        End Get
        Set(ByVal value As RoleManagerConfigStep.RoleConnString)
            _connString = value
        End Set
    End Property

    ''' <summary>
    ''' Read by New to choose between showing the existing record and creating a fresh default one,
    ''' and by btnOK_Click to skip the duplicate-name check when editing.
    ''' </summary>
    Friend Shared Property isEditMode() As Boolean
        Get
            Return _isEditMode
        End Get
        Set(ByVal value As Boolean)
            _isEditMode = value
        End Set
    End Property

    Private Shared _connString As RoleManagerConfigStep.RoleConnString = New RoleManagerConfigStep.RoleConnString()
    Private Shared _isEditMode As Boolean = False
    ''' <summary>
    ''' Set only by the OK path just before Close; FormClosing blanks the record's name and cString
    ''' while it is still False.
    ''' </summary>
    Private isChanged As Boolean = False
    ''' <summary>
    ''' Base for generated names; New appends 1, 2 and so on until no existing connection string has
    ''' the same name.
    ''' </summary>
    Private defaultName As String = "AzManConnectionString"
    ''' <summary>
    ''' Substrings used to tell file-store strings from directory-store strings; GetURLFromString
    ''' and InitLists test the file prefix first.
    ''' </summary>
    Private Const filePrefix As String = "msxml"
    Private Const adPrefix As String = "msldap"
    ''' <summary>
    ''' Re-entry guard: each handler sets it while it changes controls, so the TextChanged and
    ''' SelectedIndexChanged events those changes raise return at once instead of rewriting
    ''' connString again.
    ''' </summary>
    Private isLocked As Boolean = False
    ''' <summary>
    ''' Hold the items of whichever combo box the store-type radio buttons have emptied, so
    ''' switching back can restore them.
    ''' </summary>
    Private fileURLList As List(Of String)
    Private adStringList As List(Of String)

    ''' <summary>
    ''' isLocked is not set here, so the text boxes' TextChanged handlers run as each box is
    ''' emptied, and both leave OK disabled.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        Me.tbxRoleStoreStringName.Text = ""
        Me.tbxConnectionString.Text = ""
        Me.btnOK.Enabled = False
        connString.Clear()
    End Sub

    ''' <summary>
    ''' isFileStoreDefault only matters for a new record; in edit mode the store type is taken from
    ''' the existing compound string.
    ''' </summary>
    Friend Sub New(ByVal isFileStoreDefault As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        '' Add any initialization after the InitializeComponent() call.


        'fileURLList is used to preserve edits made to the file list, when it is substituted by active directory strings ('AD list')
        fileURLList = New List(Of String)
        'adStringsList is used to preserve edits made to the AD strings list, when it is substituted by filepaths ('file URL list')
        adStringList = New List(Of String)

        ' Held for the whole constructor so that filling the lists and setting Checked, Text and
        ' SelectedIndex does not fire the handlers; it is released at the end.
        isLocked = True
        'Populate lists with file store and active directory store strings already present in the config file.
        InitLists()

        ' Edit mode: the existing record is shown unchanged, and its store type is inferred from
        ' whether the compound text contains msxml.
        If isEditMode Then
            Me.tbxRoleStoreStringName.Text = connString.name
            Me.tbxConnectionString.Text = connString.GetCompoundString()

            If (Me.tbxConnectionString.Text.IndexOf(filePrefix) <> -1) Then
                Me.rbtnADStore.Checked = False
                Me.cbxADStore.Enabled = False
                Me.btnPopulateADString.Enabled = False
                Me.rbtnFileBasedStore.Checked = True
                Me.rbtnFileBasedStore.Focus()
                Me.cbxFileStore.Enabled = True
                Me.btnBrowse.Enabled = True
                'Here we want to select the file path of the current string
                Dim ind As Integer = -1
                ' Moves the record's own path to the top of the list. Any equal entry
                ' (StringUtils.ContainsInvariant gives its index, -1 when absent) is removed, then
                ' the path is inserted at index 0 and selected. An empty path leaves the list with
                ' no selection.
                Dim temp As String = GetURLFromString(connString.cString)

                'remove the record if it already exists
                ind = StringUtils.ContainsInvariant(Me.cbxFileStore.Items, temp)
                If ind >= 0 Then
                    Me.cbxFileStore.Items.RemoveAt(ind)
                End If

                'add a record even if it existed- it's on top anyway
                If Not temp = "" Then
                    Me.cbxFileStore.Items.Insert(0, temp)
                    Me.cbxFileStore.SelectedIndex = 0
                End If

            Else
                ' Any compound text without msxml is treated as a directory store; if it has no
                ' msldap either, GetURLFromString returns "" and nothing is inserted.
                Me.rbtnADStore.Checked = True
                Me.cbxADStore.Enabled = True
                Me.btnPopulateADString.Enabled = True
                Me.rbtnADStore.Focus()
                Me.rbtnFileBasedStore.Checked = False
                Me.cbxFileStore.Enabled = False
                Me.btnBrowse.Enabled = False
                'Here we want to select the directory path of the current string
                Dim ind As Integer = -1
                Dim temp As String = GetURLFromString(connString.cString)

                'remove the record if it already exists
                ind = StringUtils.ContainsInvariant(Me.cbxADStore.Items, temp)
                If ind >= 0 Then
                    Me.cbxADStore.Items.RemoveAt(ind)
                End If

                'add a record even if it existed- it's on top anyway
                If Not temp = "" Then
                    Me.cbxADStore.Items.Insert(0, temp)
                    Me.cbxADStore.SelectedIndex = 0
                End If
            End If

        Else
            'We're adding a new connection string
            Dim connCounter As Integer = 0
            Dim newName As String = defaultName

            ' Add mode: the radio buttons and enabled controls follow isFileStoreDefault.
            If isFileStoreDefault Then

                Me.rbtnADStore.Checked = False
                Me.rbtnFileBasedStore.Checked = True
                Me.rbtnFileBasedStore.Focus()

                Me.cbxADStore.Enabled = False
                Me.btnPopulateADString.Enabled = False
                ' No count check is needed because InitLists always puts the default-string entry
                ' first in the file list.
                Me.cbxFileStore.SelectedIndex = 0
            Else
                Me.rbtnADStore.Checked = True
                Me.rbtnFileBasedStore.Checked = False
                Me.rbtnADStore.Focus()

                Me.cbxADStore.Enabled = True
                Me.btnPopulateADString.Enabled = True
                Me.cbxFileStore.Enabled = False
                Me.btnBrowse.Enabled = False
                ' The directory list holds only paths from existing config entries, so it may be
                ' empty.
                If Me.cbxADStore.Items.Count > 0 Then
                    Me.cbxADStore.SelectedIndex = 0
                End If
            End If

            ' The scan restarts from the beginning after every rename, because a suffixed name can
            ' also be taken. Example: with AzManConnectionString and AzManConnectionString1
            ' present, the first pass yields AzManConnectionString1, the second
            ' AzManConnectionString2, and the third finds no match.
            If (RoleManagerConfigStep.rolesConnectionStrings.Count > 0) Then
                Dim dupNameFound As Boolean = True
                While dupNameFound
                    dupNameFound = False
                    For Each c As RoleManagerConfigStep.RoleConnString In RoleManagerConfigStep.rolesConnectionStrings
                        If (c.name = newName) Then
                            dupNameFound = True
                            connCounter = connCounter + 1
                            newName = defaultName + connCounter.ToString
                            Exit For
                        End If
                    Next
                End While
            End If
            connString.name = newName
            ' A new record starts from GetDefaultString, the same value whose path InitLists put
            ' first in the file combo.
            connString.cString = connString.GetDefaultString()

            Me.tbxConnectionString.Text = connString.GetCompoundString()
            Me.tbxRoleStoreStringName.Text = connString.name
        End If

        ' OK is enabled in both modes even when a box is empty; only the TextChanged handlers
        ' re-evaluate it, once the user edits.
        Me.btnOK.Enabled = True
        isLocked = False
    End Sub

    Private Function GetURLFromString(ByVal cString As String) As String

        Dim colonLoc As Integer = -1
        Dim temp As String = ""
        colonLoc = cString.IndexOf(filePrefix)
        If colonLoc >= 0 Then
            colonLoc = cString.IndexOf("//", colonLoc) + 2
            If colonLoc > 0 Then
                temp = cString.Substring(colonLoc)
                Return temp
            End If
        End If

        colonLoc = cString.IndexOf(adPrefix)
        If colonLoc >= 0 Then
            colonLoc = cString.IndexOf("//", colonLoc) + 2
            If colonLoc > 0 Then
                temp = cString.Substring(colonLoc)
                Return temp
            End If
        End If

        Return temp

    End Function

    ''' <summary>
    ''' Rebuilds both combo lists. The default file path goes first, then each configured string's
    ''' path goes into the file or directory list by prefix. Duplicates and strings with neither
    ''' prefix are skipped.
    ''' </summary>
    Private Sub InitLists()

        Me.cbxFileStore.Items.Clear()
        Me.cbxADStore.Items.Clear()

        'Add default strings to lists if any
        Me.cbxFileStore.Items.Add(GetURLFromString(connString.GetDefaultString()))

        'For every item in roleProvider, add foll. to corresponding lists.
        If (RoleManagerConfigStep.rolesConnectionStrings.Count > 0) Then
            Dim x As Integer

            For x = 0 To RoleManagerConfigStep.rolesConnectionStrings.Count - 1
                Dim temp As String = RoleManagerConfigStep.rolesConnectionStrings(x).cString

                If (temp.IndexOf(filePrefix) <> -1) Then
                    temp = GetURLFromString(temp)

                    If StringUtils.ContainsInvariant(Me.cbxFileStore.Items, temp) = -1 Then
                        Me.cbxFileStore.Items.Add(temp)
                    End If
                ElseIf (temp.IndexOf(adPrefix) <> -1) Then
                    temp = GetURLFromString(temp)

                    If StringUtils.ContainsInvariant(Me.cbxADStore.Items, temp) = -1 Then
                        Me.cbxADStore.Items.Add(temp)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Blanks the record so the caller sees no result; FormClosing does the same on any close
    ''' without OK.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        connString.cString = ""
        connString.name = ""
    End Sub

    ''' <summary>
    ''' Names must be unique only when adding; in edit mode the record keeps its own name.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Check for duplicate name.
        If Not isEditMode Then
            For Each c As RoleManagerConfigStep.RoleConnString In RoleManagerConfigStep.rolesConnectionStrings
                If c.name = Me.tbxRoleStoreStringName.Text Then
                    MessageBox.Show("A connection string with the same name is present already.", _
                    "Error", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Error)
                    Me.tbxRoleStoreStringName.Focus()
                    Exit Sub
                End If
            Next
        End If

        'If user has changed the string to an invalid one, re-populate the value from connString
        If Not IsConnectionStringValid(Me.tbxConnectionString.Text) Then
            ' For a malformed string the user may keep it verbatim: doNotReconstruct is set and
            ' the raw text is stored in compoundString. Declining restores the text from
            ' connString and leaves the dialog open.
            If MessageBox.Show("Your role provider’s connection string is not properly formatted.  Do you still wish to use this connection string?", _
                       "Invalid connection string format", _
                       MessageBoxButtons.YesNo, _
                       MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                connString.doNotReconstruct = True
                connString.compoundString = Me.tbxConnectionString.Text
            Else
                connString.doNotReconstruct = False
                Me.tbxConnectionString.Text = connString.GetCompoundString()
                Me.tbxConnectionString.Focus()
                Exit Sub
            End If
        Else
            'reparse the text to reconstruct the changes 
            connString.Equals(RoleManagerConfigStep.ParseConnectionString(Me.tbxConnectionString.Text))
        End If

        ' Must come before Close so that FormClosing keeps the record.
        isChanged = True
        Me.Close()
    End Sub

    Private Function IsConnectionStringValid(ByVal connString As String) As Boolean
        '' Check if the connString is a valid role provider connection string.
        '' To determine this, make sure that these conditions hold.
        ''      1. Equal number of attributes and values
        ''      2. Even number of "
        ''      3. Number of attributes is an integer 
        ''      4. Must have at least name and connection string.

        Dim num_equals As Integer = 0
        Dim num_quotes As Integer = 0
        Dim num_attributes As Integer = 0
        Dim index As Integer = connString.IndexOf("=")

        While index > 0
            num_equals = num_equals + 1

            'find if there is a " before this and after the =
            index = connString.IndexOf("""", index + 1)
            If index < 0 Then
                Exit While
            End If
            index = connString.IndexOf("""", index + 1)
            If index < 0 Then
                Exit While
            End If

            num_attributes = num_attributes + 1

            ' The next '=' is searched for after the closing quote, so '=' signs inside a quoted
            ' value are not counted.
            index = connString.IndexOf("=", index + 1)
        End While

        '' reset index to start looking for quotes.
        index = connString.IndexOf("""")
        While index > 0
            num_quotes = num_quotes + 1
            index = connString.IndexOf("""", index + 1)
        End While

        ''Check for equal number of = and "
        If (num_equals <> num_quotes \ 2) Or (num_attributes <> num_quotes \ 2) Then
            Return False
        End If

        ''Check for even number of "
        If (num_quotes Mod 2) <> 0 Then
            Return False
        End If

        ''Check for int valued number of values
        If (num_attributes <> 2) And (num_attributes <> 3) And (num_attributes <> 4) Then
            Return False
        End If

        ''Check for name and connectionString
        If connString.IndexOf("name") < 0 Or connString.IndexOf("connectionString") < 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' This and the combo handlers below share one pattern: return while isLocked, lock, write the
    ''' control's value into connString, re-render the compound text, enable OK only when both boxes
    ''' are non-empty, then unlock.
    ''' </summary>
    Private Sub tbxRoleStoreStringName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxRoleStoreStringName.TextChanged
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        connString.name = Me.tbxRoleStoreStringName.Text
        Me.tbxConnectionString.Text = connString.GetCompoundString()
        If Me.tbxRoleStoreStringName.Text = "" Or Me.tbxConnectionString.Text = "" Then
            Me.btnOK.Enabled = False
        Else
            Me.btnOK.Enabled = True
        End If
        isLocked = False
    End Sub

    Private Sub cbxFileStore_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxFileStore.TextChanged
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        connString.cString = "msxml://" + Me.cbxFileStore.Text
        Me.tbxConnectionString.Text = connString.GetCompoundString()
        If Me.tbxRoleStoreStringName.Text = "" Or Me.tbxConnectionString.Text = "" Then
            Me.btnOK.Enabled = False
        Else
            Me.btnOK.Enabled = True
        End If
        isLocked = False
    End Sub

    Private Sub cbxFileStore_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxFileStore.SelectedIndexChanged
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        ' Handles picks from the drop-down list, while the TextChanged handler above covers
        ' typing.
        connString.cString = "msxml://" + Me.cbxFileStore.SelectedItem.ToString()
        Me.tbxConnectionString.Text = connString.GetCompoundString()
        If Me.tbxRoleStoreStringName.Text = "" Or Me.tbxConnectionString.Text = "" Then
            Me.btnOK.Enabled = False
        Else
            Me.btnOK.Enabled = True
        End If
        isLocked = False
    End Sub

    Private Sub cbxADStore_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxADStore.TextChanged
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        connString.cString = "msldap://" + Me.cbxADStore.Text
        Me.tbxConnectionString.Text = connString.GetCompoundString()
        If Me.tbxRoleStoreStringName.Text = "" Or Me.tbxConnectionString.Text = "" Then
            Me.btnOK.Enabled = False
        Else
            Me.btnOK.Enabled = True
        End If
        isLocked = False
    End Sub

    Private Sub cbxADStore_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxADStore.SelectedIndexChanged
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        connString.cString = "msldap://" + Me.cbxADStore.SelectedItem.ToString()
        Me.tbxConnectionString.Text = connString.GetCompoundString()
        If Me.tbxRoleStoreStringName.Text = "" Or Me.tbxConnectionString.Text = "" Then
            Me.btnOK.Enabled = False
        Else
            Me.btnOK.Enabled = True
        End If
        isLocked = False
    End Sub

    ''' <summary>
    ''' Covers every way of closing the form; only an accepted OK, which sets isChanged first,
    ''' leaves the record intact.
    ''' </summary>
    Private Sub AddRolesConnectionStrings_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not isChanged Then
            connString.cString = ""
            connString.name = ""
        End If
    End Sub

    ''' <summary>
    ''' Only refreshes OK; text typed here reaches connString only through btnOK_Click.
    ''' </summary>
    Private Sub tbxConnectionString_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxConnectionString.TextChanged
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        If Me.tbxRoleStoreStringName.Text = "" Or Me.tbxConnectionString.Text = "" Then
            Me.btnOK.Enabled = False
        Else
            Me.btnOK.Enabled = True
        End If
        isLocked = False
    End Sub

    ''' <summary>
    ''' Runs on either transition of this radio button, since Checked is not tested. It saves the
    ''' directory entries into adStringList and empties that combo. It refills the file combo from
    ''' fileURLList only when the file combo is empty.
    ''' </summary>
    Private Sub rbtnFileBasedStore_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnFileBasedStore.CheckedChanged
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        Dim temp As String = ""
        Dim tempFileString As String = ""

        'Save the list of AD strings.

        Me.adStringList.Clear()
        For Each temp In Me.cbxADStore.Items
            Me.adStringList.Add(temp)
        Next

        Me.cbxADStore.Items.Clear()
        If (Me.cbxFileStore.Items.Count = 0) Then
            For Each tempFileString In Me.fileURLList
                Me.cbxFileStore.Items.Add(tempFileString)
            Next
        End If
        Me.cbxFileStore.Enabled = True
        Me.btnBrowse.Enabled = True

        Me.cbxADStore.Enabled = False
        Me.btnPopulateADString.Enabled = False
        Me.rbtnFileBasedStore.Focus()
        isLocked = False
    End Sub

    ''' <summary>
    ''' Mirror of rbtnFileBasedStore_CheckedChanged with the two lists and combo boxes swapped.
    ''' </summary>
    Private Sub rbtnADStore_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnADStore.CheckedChanged
        If isLocked Then
            Exit Sub
        End If
        isLocked = True
        Dim temp As String = ""
        Dim tempADString As String = ""

        'Save the list of filepaths.
        Me.fileURLList.Clear()
        For Each temp In Me.cbxFileStore.Items
            Me.fileURLList.Add(temp)
        Next

        Me.cbxFileStore.Items.Clear()
        If (Me.cbxADStore.Items.Count = 0) Then
            For Each tempADString In Me.adStringList
                Me.cbxADStore.Items.Add(tempADString)
            Next
        End If
        Me.cbxFileStore.Enabled = False
        Me.btnBrowse.Enabled = False
        Me.cbxADStore.Enabled = True
        Me.btnPopulateADString.Enabled = True
        Me.rbtnADStore.Focus()
        isLocked = False
    End Sub

    ''' <summary>
    ''' Locked for the whole dialog so selecting or adding the chosen file does not fire the combo
    ''' handlers; connString is then set explicitly from the chosen path.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        isLocked = True

        Dim openFilePopUp As New System.Windows.Forms.OpenFileDialog
        Dim filePath As String

        openFilePopUp.Title = "Select Authorization Manager Policy Store XML File"
        openFilePopUp.InitialDirectory = "c:\"
        openFilePopUp.Filter = "XML files (*.xml)|*.xml"
        openFilePopUp.RestoreDirectory = True

        If openFilePopUp.ShowDialog() = Windows.Forms.DialogResult.OK Then
            filePath = openFilePopUp.FileName
            If Not filePath Is Nothing Then

                ' FindStringExact gives -1 when no item matches, which decides between selecting
                ' the existing entry and adding a new one.
                Dim index As Integer = Me.cbxFileStore.FindStringExact(filePath)

                If index >= 0 Then
                    'The work being done here begs a method responsible for selecting an already existing url from the combo box.
                    Me.cbxFileStore.SelectedIndex = index
                Else
                    Me.cbxFileStore.Items.Add(filePath)
                    Me.cbxFileStore.SelectedItem = filePath
                End If
                connString.cString = "msxml://" + filePath
                Me.tbxConnectionString.Text = connString.GetCompoundString()
            End If
        End If
        isLocked = False
    End Sub

    ''' <summary>
    ''' Enter in the string box accepts the dialog as if OK were clicked, with the same duplicate
    ''' and format checks.
    ''' </summary>
    Private Sub tbxConnectionString_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxConnectionString.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Dim invArgs As New EventArgs()
            btnOK_Click(sender, invArgs)
        End If
    End Sub

    ''' <summary>
    ''' Down moves from the file option to the directory option and its combo; Escape here blanks
    ''' the record like Cancel.
    ''' </summary>
    Private Sub arrDownPressed(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rbtnFileBasedStore.KeyDown
        If e.KeyCode = Keys.Down Then
            Me.rbtnADStore.Checked = True
            Me.cbxADStore.Focus()
        End If
        If e.KeyCode = Keys.Escape Then
            connString.cString = ""
            connString.name = ""
        End If
    End Sub

    Private Sub arrUpPressedByVal(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rbtnADStore.KeyDown
        If e.KeyCode = Keys.Up Then
            Me.rbtnFileBasedStore.Checked = True
            Me.cbxFileStore.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Searches each path from ADSISetupStep.connectionStrings for msDS-AzAdminManager objects and
    ''' adds their paths to the directory combo without duplicates. It stays locked throughout so
    ''' adding items does not fire the combo handlers.
    ''' </summary>
    Private Sub btnPopulateADString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPopulateADString.Click

        isLocked = True

        Dim entry As DirectoryEntry
        Dim MyErrMesg As String = ""
        Dim tempMString As String = ""
        Dim MainWin As DesignerUI.Main.MainForm = DesignerUI.Main.MainForm.Instance()
        Dim resultSet As SearchResultCollection
        Dim Count As Integer
        Dim tempPath As String
        Dim ADFound As Boolean = False

        MainWin.objMainStatusBar.Text = "Searching for AzMan policy stores..."
        Dim oldCursor As System.Windows.Forms.Cursor = Me.Cursor
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        ' A failure on one path is recorded and the loop moves on to the next, so only the last
        ' error message is kept.
        For Each forestName As String In ADSISetupStep.connectionStrings()
            Dim Searcher As DirectorySearcher = Nothing
            resultSet = Nothing

            Try
                entry = New DirectoryEntry(forestName)
                Searcher = New DirectorySearcher(entry)

                Dim filter As String
                filter = "(&(objectClass=msDS-AzAdminManager))"
                Searcher.Filter = filter
                resultSet = Searcher.FindAll()
                If Not resultSet Is Nothing Then
                    For Count = 0 To resultSet.Count - 1
                        tempPath = resultSet.Item(Count).Path.ToString()
                        If Not tempPath Is Nothing Then
                            ADFound = True
                            If tempPath.StartsWith("LDAP://") Then
                                tempPath = tempPath.Substring(7)
                            End If

                            'foreach adpath found, add it to ad combobox
                            If StringUtils.ContainsInvariant(Me.cbxADStore.Items, tempPath) = -1 Then
                                Me.cbxADStore.Items.Add(tempPath)
                            End If

                        End If
                    Next
                End If

            Catch ex As Exception
                MyErrMesg = ex.Message
                Continue For
            Finally
                ' Disposal runs on success and failure alike, and errors from closing the entry
                ' are ignored so one bad path cannot stop the loop.
                If Not resultSet Is Nothing Then
                    resultSet.Dispose()
                    resultSet = Nothing
                End If
                If Not Searcher Is Nothing Then
                    Searcher.Dispose()
                End If
                'close the entry
                If Not entry Is Nothing Then
                    Try
                        entry.Close()
                        entry.Dispose()
                    Catch ex As Exception
                    End Try
                End If
            End Try

        Next
        MainWin.objMainStatusBar.Text = ""
        Me.Cursor = oldCursor

        ' Selects and uses the first combo item, which may be an entry that was already listed
        ' rather than one just found.
        If (Me.cbxADStore.Items.Count > 0) Then
            Me.cbxADStore.SelectedIndex = 0
            connString.cString = "msldap://" & Me.cbxADStore.Items.Item(0)
            Me.tbxConnectionString.Text = connString.GetCompoundString()
        End If
        ' The user gets a message only when nothing was found: the last error if any path failed,
        ' otherwise a plain no-results notice.
        If Not ADFound Then
            If Not MyErrMesg.Trim = "" Then
                MessageBox.Show("Active Directory search failed because" + Environment.NewLine + MyErrMesg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show("No policy stores were found in your Active Directory.", "Search results", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        isLocked = False


    End Sub
End Class
End Namespace
