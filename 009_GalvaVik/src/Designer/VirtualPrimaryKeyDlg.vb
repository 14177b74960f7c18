' Dialog that lets the user choose a server, database, table and up to four fields, then checks
' whether that table can take a virtual primary key built from those fields. The constructor
' stores the schema manager and connections, then fills the shared server/database/table/field
' picker group and hooks its table and field lists to handlers in this form. Picking a field in
' one list fills the next composite-key list with the same entries minus the picked one, so the
' lists cascade from the first field to the fourth. On OK the selections are validated and the
' table definition is loaded. DialogResult is set to None, which stops the close, when validation
' fails, when the table already has a real primary key, or when the user declines to replace a
' virtual one. The read-only properties expose the current selections.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports BaseClasses.Configuration
Imports GalvaVik.Designer.Logging
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer
Friend Class VirtualPrimaryKeyDlg

    ''' <summary>
    ''' Source name passed to Tracking.SaveTrack with each logged error and reply from this dialog.
    ''' </summary>
    Private Shared myLocation As String = "VirtualPrimaryKeyDlg"
    ''' <summary>
    ''' Shared by every instance of the dialog; Load hands it the form to initialize and FormClosed
    ''' hands it the form again to record its values.
    ''' </summary>
    Private Shared _sizeLoc As SizeLocationUtils = New SizeLocationUtils

    ''' <summary>
    ''' Connections the picker group is filled from; FindConnection compares against these.
    ''' </summary>
    Private DBConnections() As DatabaseConnection
    ''' <summary>
    ''' Table to select and lock when the dialog opens; Nothing leaves every list free.
    ''' </summary>
    Private PreselectedTableName As String = Nothing

    Private _schemaManager As SchemaManagement.SchemaManager

    Friend Sub New(ByVal schemaManager As SchemaManagement.SchemaManager, _
                   ByVal dbconns() As DatabaseConnection, _
                   Optional ByVal preselectedTable As String = Nothing)

        MyBase.New()
        Me.InitializeComponent()

        ' The three composite-key info tips get the same timing: 500 ms automatic and initial
        ' delay, shown for 5000 ms; their text is set later in SetUpServerDabaseGroup.
        Me.InfoTipField4.AutomaticDelay = 500
        Me.InfoTipField3.AutomaticDelay = 500
        Me.InfoTipField2.AutomaticDelay = 500
        Me.InfoTipField4.AutoPopDelay = 5000
        Me.InfoTipField3.AutoPopDelay = 5000
        Me.InfoTipField2.AutoPopDelay = 5000
        Me.InfoTipField4.InfoText = ""
        Me.InfoTipField3.InfoText = ""
        Me.InfoTipField2.InfoText = ""
        Me.InfoTipField4.InitialDelay = 500
        Me.InfoTipField3.InitialDelay = 500
        Me.InfoTipField2.InitialDelay = 500

        Me.DBFTGroup.NeedToAddQuery = True

        Me.DBConnections = dbconns
        ' Stored before SetUpServerDabaseGroup runs because that method reads it to preselect the
        ' table.
        Me.PreselectedTableName = preselectedTable
        Me._schemaManager = schemaManager

        Call SetUpServerDabaseGroup(dbconns)

    End Sub

    ''' <summary>
    ''' Fills the picker group and wires its table and field lists to this form. The handlers are
    ''' added before the preselection further down, so selecting the preselected table here already
    ''' runs CmbTableSelectedIndexChangedHandler.
    ''' </summary>
    Friend Sub SetUpServerDabaseGroup(ByRef dbconns() As DatabaseConnection)

        'at the deisgn time. since we know at least one connection exists
        'so there is no need to have more info button enabled

        Me.DBFTGroup.tblDBGroup.btnMore.Enabled = False
        Me.DBFTGroup.tblDBGroup.btnMore.Visible = False

        'populating the drodown list box for server DBTableFieldGroup
        Me.DBFTGroup.StartPopulatingDBTblFldGrp(Me._schemaManager, dbconns, Nothing)

        'adding the DBTableFieldGroup events for field, dbtablename
        AddHandler Me.DBFTGroup.cmbField.SelectedIndexChanged, AddressOf Me.CmbFieldSelectedIndexChangedHanlder
        AddHandler Me.DBFTGroup.tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf Me.CmbTableSelectedIndexChangedHandler

        Me.DBFTGroup.tblDBGroup.InfoTipTable.InfoText = "Select a table"
        ' The group's info tips move to the X of InfoTipField2 and keep their own Y, so all tips
        ' line up in one column; the widths below likewise match every list to the second
        ' composite-key list.
        Me.DBFTGroup.tblDBGroup.InfoTipTable.Location = New System.Drawing.Point(Me.InfoTipField2.Location.X, Me.DBFTGroup.tblDBGroup.InfoTipTable.Location.Y)
        Me.DBFTGroup.InfoTipField.InfoText = "Select a field"
        Me.DBFTGroup.InfoTipField.Location = New System.Drawing.Point(Me.InfoTipField2.Location.X, Me.DBFTGroup.InfoTipField.Location.Y)

        ' Need different text for the info tips beside the dropdown lists.
        Me.InfoTipField2.InfoText = "Select a second field to include in the composite key"
        Me.InfoTipField3.InfoText = "Select a third field to include in the composite key"
        Me.InfoTipField4.InfoText = "Select a fourth field to include in the composite key"

        Me.DBFTGroup.tblDBGroup.cmbDatabase.Width = CmbCompositeKeyField2.Size.Width
        Me.DBFTGroup.tblDBGroup.cmbServers.Width = CmbCompositeKeyField2.Size.Width
        Me.DBFTGroup.tblDBGroup.cmbTable.Width = CmbCompositeKeyField2.Size.Width
        Me.DBFTGroup.cmbField.Width = CmbCompositeKeyField2.Size.Width

        'If there was a selected table, select it.
        If (Not IsNothing(PreselectedTableName)) Then
            ' FindStringExact returns -1 when no entry matches, and then nothing is selected and
            ' all lists stay enabled. On a match the server, database and table lists are locked,
            ' so only fields can be chosen.
            Dim tblIndex As Integer = Me.DBFTGroup.tblDBGroup.cmbTable.FindStringExact(PreselectedTableName)
            If (tblIndex >= 0) Then
                Me.DBFTGroup.tblDBGroup.cmbTable.SelectedIndex = tblIndex
                Me.DBFTGroup.tblDBGroup.cmbTable.Enabled = False
                Me.DBFTGroup.tblDBGroup.cmbDatabase.Enabled = False
                Me.DBFTGroup.tblDBGroup.cmbServers.Enabled = False

                'set the focus on the field dropdown list so one less click for users
                Me.DBFTGroup.cmbField.Focus()
            End If
        End If

        'Setting accept button
        Me.AcceptButton = Me.BtnOK
    End Sub

    ''' <summary>
    ''' Each of these properties returns the selected entry as a RichListItem, or Nothing when the
    ''' list has no selection.
    ''' </summary>
    Friend Overloads ReadOnly Property ServerName() As RichListItem
        Get
            Return CType(Me.DBFTGroup.tblDBGroup.cmbServers.SelectedItem, RichListItem)
        End Get
    End Property

    Friend Overloads ReadOnly Property DatabaseName() As RichListItem
        Get
            Return CType(Me.DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
        End Get
    End Property

    Friend Overloads ReadOnly Property TableName() As String
        Get
            ' Returns the Value of the selected table entry rather than the entry itself, so a
            ' table must be selected before this is read.
            Return CType(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value
        End Get
    End Property

    Friend Overloads ReadOnly Property FieldName1() As RichListItem
        Get
            Return CType(Me.DBFTGroup.cmbField.SelectedItem, RichListItem)
        End Get
    End Property

    Friend Overloads ReadOnly Property FieldName2() As RichListItem
        Get
            Return CType(Me.CmbCompositeKeyField2.SelectedItem, RichListItem)
        End Get
    End Property

    Friend Overloads ReadOnly Property FieldName3() As RichListItem
        Get
            Return CType(Me.CmbCompositeKeyField3.SelectedItem, RichListItem)
        End Get
    End Property

    Friend Overloads ReadOnly Property FieldName4() As RichListItem
        Get
            Return CType(Me.CmbCompositeKeyField4.SelectedItem, RichListItem)
        End Get
    End Property

    Private Sub CmbFieldSelectedIndexChangedHanlder(ByVal sender As Object, ByVal e As EventArgs)
        ' Index 0 is treated as no choice here, as in every list handler in this form. A real
        ' field enables OK and refills the second list; the third and fourth are emptied because
        ' their contents came from the old choice.
        If Me.DBFTGroup.cmbField.SelectedIndex > 0 Then
            'enabling the OK button
            Me.BtnOK.Enabled = True

            'enable the secondary field selection.
            Me.PopulateFieldNameCombobox(Me.CmbCompositeKeyField2, Me.DBFTGroup.cmbField)

            ' Re-set other fields
            Me.CmbCompositeKeyField3.Items.Clear()
            Me.CmbCompositeKeyField3.Enabled = False

            Me.CmbCompositeKeyField4.Items.Clear()
            Me.CmbCompositeKeyField4.Enabled = False
        Else
            ' Without a first field OK is disabled and every composite-key list is emptied and
            ' locked.
            Me.BtnOK.Enabled = False

            ' Re-set other fields
            Me.CmbCompositeKeyField2.Items.Clear()
            Me.CmbCompositeKeyField2.Enabled = False

            Me.CmbCompositeKeyField3.Items.Clear()
            Me.CmbCompositeKeyField3.Enabled = False

            Me.CmbCompositeKeyField4.Items.Clear()
            Me.CmbCompositeKeyField4.Enabled = False
        End If
    End Sub

    Private Sub CmbTableSelectedIndexChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim cmb As ComboBox = CType(sender, ComboBox)

        Dim selservelm As RichListItem = CType(cmb.SelectedItem, RichListItem)
        ' The connection is taken from the Info of the selected table entry.
        Dim dbcon As DatabaseConnection = CType(selservelm.Info, DatabaseConnection)

        If (cmb.SelectedIndex > 0) Then

            Dim tableDef As XmlTableDefinition = Nothing
            Try
                ' Looks first for the definition currently linked in the schema manager, reading
                ' it from the database when none is linked or the lookup throws; a failure of that
                ' second read is ignored and leaves tableDef Nothing.
                tableDef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(CType(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text)
                If (tableDef Is Nothing) Then
                    tableDef = ApplicationFunctions.GetTableDefinition(CType(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text, dbcon, False)
                End If
            Catch ex As Exception
                Try
                    'Get the table definition from the database
                    tableDef = ApplicationFunctions.GetTableDefinition(CType(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text, dbcon, False)
                Catch ex3 As Exception
                End Try
            End Try
        Else
            ' No table chosen: the composite-key lists are emptied and locked.
            Me.CmbCompositeKeyField2.Items.Clear()
            Me.CmbCompositeKeyField3.Items.Clear()
            Me.CmbCompositeKeyField4.Items.Clear()
            Me.CmbCompositeKeyField2.Enabled = False
            Me.CmbCompositeKeyField3.Enabled = False
            Me.CmbCompositeKeyField4.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Copies every entry of the source list into cmb, removes the entry the source has selected,
    ''' then selects entry 0 and enables cmb. Example: source [prompt, A, B, C] with B selected at
    ''' index 2 gives [prompt, A, C] with the prompt selected. Callers only call this when the
    ''' source index is above 0, so entry 0 survives the removal. Because each list is built from
    ''' the one before, earlier picks stay excluded: picking C in that second list gives a third
    ''' list of [prompt, A].
    ''' </summary>
    Private Sub PopulateFieldNameCombobox(ByRef cmb As ComboBoxToolTip, ByVal fromFieldComboBox As ComboBox)
        cmb.Items.Clear()
        Dim items(fromFieldComboBox.Items.Count - 1) As [Object]
        fromFieldComboBox.Items.CopyTo(items, 0)
        cmb.Items.AddRange(items)
        cmb.Items.RemoveAt(fromFieldComboBox.SelectedIndex)
        ' Moving from -1 after the Clear to 0 raises cmb's SelectedIndexChanged; for the second
        ' and third lists that handler sees index 0 and empties the list after them.
        cmb.SelectedIndex = 0
        cmb.Enabled = True
    End Sub

    Private Sub CmbCompositeKeyField2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbCompositeKeyField2.SelectedIndexChanged


        Dim cmb As ComboBox = CType(sender, ComboBox)

        ' Index 0 means no second field, so the third list is emptied and locked; a real pick
        ' refills the third list without that field.
        If cmb.SelectedIndex > 0 Then
            'enable the 3rd secondary field selection.
            Me.PopulateFieldNameCombobox(Me.CmbCompositeKeyField3, Me.CmbCompositeKeyField2)
        Else
            Me.CmbCompositeKeyField3.Items.Clear()
            Me.CmbCompositeKeyField3.Enabled = False

        End If

    End Sub

    Private Sub CmbCompositeKeyField3_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbCompositeKeyField3.SelectedIndexChanged

        Dim cmb As ComboBox = CType(sender, ComboBox)

        ' Same rule one step later: a real third field fills the fourth list, index 0 empties and
        ' locks it.
        If cmb.SelectedIndex > 0 Then
            'enable the 4th secondary field selection.
            Me.PopulateFieldNameCombobox(Me.CmbCompositeKeyField4, Me.CmbCompositeKeyField3)
        Else
            Me.CmbCompositeKeyField4.Items.Clear()
            Me.CmbCompositeKeyField4.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Returns True as soon as one stored connection has a DatabaseName different from dbcon's, and
    ''' False when every stored connection matches or the array is empty.
    ''' </summary>
    Private Function FindConnection(ByVal dbcon As DatabaseConnection) As Boolean
        For Each DBConnection As DatabaseConnection In Me.DBConnections
            If DBConnection.DatabaseName <> dbcon.DatabaseName Then
                Return True
            End If
        Next
        Return False
    End Function

    Private _multipleDatabase As Boolean = False

    ''' <summary>
    ''' validate if the cmbDatabase, cmbServers, cmbTable, cmbField has valid values
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateDropdownSelections() As Boolean
        ' Checks run in the order server, database, table, field and stop at the first failure
        ' after logging it and showing a message. A list fails when it is missing, its text is
        ' empty, or its text is still the prompt entry.
        Dim strError As String = ""

        If (Me.DBFTGroup Is Nothing OrElse _
            Me.DBFTGroup.tblDBGroup Is Nothing OrElse _
            Me.DBFTGroup.tblDBGroup.cmbServers Is Nothing OrElse _
            String.IsNullOrEmpty(Me.DBFTGroup.tblDBGroup.cmbServers.Text) OrElse _
            Me.DBFTGroup.tblDBGroup.cmbServers.Text = "<Please select a server>") Then

            strError = "Please specify a database server name."
            GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.Error, strError)
            MessageBox.Show(strError, "Missing Database Server Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If (Me.DBFTGroup Is Nothing OrElse _
           Me.DBFTGroup.tblDBGroup Is Nothing OrElse _
           Me.DBFTGroup.tblDBGroup.cmbDatabase Is Nothing OrElse _
           String.IsNullOrEmpty(Me.DBFTGroup.tblDBGroup.cmbDatabase.Text) OrElse _
           Me.DBFTGroup.tblDBGroup.cmbDatabase.Text = "<Please select a database>") Then

            strError = "Please specify a database name."
            GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.Error, strError)
            MessageBox.Show(strError, "Missing Database Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If (Me.DBFTGroup Is Nothing OrElse _
           Me.DBFTGroup.tblDBGroup Is Nothing OrElse _
           Me.DBFTGroup.tblDBGroup.cmbTable Is Nothing OrElse _
           String.IsNullOrEmpty(Me.DBFTGroup.tblDBGroup.cmbTable.Text) OrElse _
           Me.DBFTGroup.tblDBGroup.cmbTable.Text = "<Please select a table>") Then

            strError = "Please specify a table name."
            GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.Error, strError)
            MessageBox.Show(strError, "Missing Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Only the first field is required; the composite-key lists are not checked.
        If (Me.DBFTGroup Is Nothing OrElse _
           Me.DBFTGroup.cmbField Is Nothing OrElse _
           String.IsNullOrEmpty(Me.DBFTGroup.cmbField.Text) OrElse _
           Me.DBFTGroup.cmbField.Text = "<Please select a field>") Then

            strError = "Please specify a foreign key field name."
            GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.Error, strError)
            MessageBox.Show(strError, "Missing Field Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True
    End Function

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Dim strError As String

        ' Perform validation on all inputs
        If Not Me.ValidateDropdownSelections() Then
            ' Keep the dialog open while inputs are invalid.
            Me.DialogResult = DialogResult.None
            Return
        End If

        ' The connection comes from the Info of the selected database entry, and the table name
        ' from the Value of the selected table entry.
        Dim selservelm As RichListItem = CType(Me.DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
        Dim selectedTableName As String = CType(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Value
        Dim dbcon As DatabaseConnection = CType(selservelm.Info, DatabaseConnection)

        Dim tableDef As XmlTableDefinition = Nothing
        Dim tblSchemaManager As TableSchemaManager = Nothing
        'Get the original table definition
        If SharedUtils.GetApplicationDirectory() <> "" Then
            ' The schema manager is consulted only when the application directory is known;
            ' otherwise, or when it holds no linked definition, the definition is read from the
            ' database.
            tblSchemaManager = SchemaManagement.Common.SchemaMgr.GetTableSchemaManager(dbcon.DatabaseServer, dbcon.DatabaseName, selectedTableName, dbcon)
            tableDef = tblSchemaManager.CurrentlyLinkedTableDefintion
        End If
        If (tableDef Is Nothing) Then
            'Get the table definition from the database
            tableDef = ApplicationFunctions.GetTableDefinition(selectedTableName, dbcon, False)
        End If

        If Not tableDef Is Nothing Then

            ' A real primary key blocks the dialog outright; a virtual one may be replaced if the
            ' user answers Yes. Tables with no primary key go straight through.
            If tableDef.HasPrimayKey() AndAlso Not tableDef.IsPrimaryKeyVirtual Then
                ' The owner part is removed from the unique table name for the message.
                Dim tableNameNoOwner As String = TableNamingManager.GetTableNameFromTableUniqueName(tableDef.TableName)
                strError = "A virtual primary key could not be created because the " + _
                            tableNameNoOwner + " table already has a primary key."
                GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.Error, strError)
                MessageBox.Show(strError, _
                                "Create Virtual Primary Key", _
                                MessageBoxButtons.OK)
                Me.DialogResult = DialogResult.None
                Return
            ElseIf tableDef.HasPrimayKey() AndAlso tableDef.IsPrimaryKeyVirtual Then
                strError = "The " + tableDef.TableName + " table already has a virtual primary key." + vbCrLf + _
                "Do you want to replace the existing virtual primary key?"
                GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.Error, strError)
                ' Yes is the default button, and either answer is logged as ErrorReply before
                ' acting on it.
                Dim reply As DialogResult = MessageBox.Show(strError, "Replace Virtual Primary Key", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If reply = DialogResult.No Then
                    GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.ErrorReply, "Reply No")
                    Me.DialogResult = DialogResult.None
                    Return
                Else
                    GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.ErrorReply, "Reply Yes")
                End If
            End If

            ' Reached only when the table had no primary key or the user agreed to replace its
            ' virtual one.
            StateManager.ChangeType = StateManager.BuildStatus.None
        Else
            ' The definition could not be loaded from either source; only a message is shown here,
            ' and DialogResult is left unchanged.
            strError = "Unable to retrieve database table information."
            GalvaVik.Designer.Logging.Tracking.SaveTrack(myLocation, GalvaVik.Designer.Logging.TrackItem.UserAction.Error, strError)
            MessageBox.Show(strError, "Virtual Primary Key", MessageBoxButtons.OK)
        End If

    End Sub

    ''' <summary>
    ''' Empties and locks every composite-key list numbered above fieldNumber. Example: 2 resets
    ''' lists 3 and 4, 1 or less resets all three, and 4 or more resets none.
    ''' </summary>
    Private Sub ResetDropDownList(ByVal fieldNumber As Integer)
        If (fieldNumber < 2) Then
            Me.CmbCompositeKeyField2.Items.Clear()
            Me.CmbCompositeKeyField2.Enabled = False
        End If
        If (fieldNumber < 3) Then
            Me.CmbCompositeKeyField3.Items.Clear()
            Me.CmbCompositeKeyField3.Enabled = False
        End If
        If (fieldNumber < 4) Then
            Me.CmbCompositeKeyField4.Items.Clear()
            Me.CmbCompositeKeyField4.Enabled = False
        End If
    End Sub

    Private Sub BtnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "VirtualPrimaryKeys")
    End Sub

    Private Sub VirtualPrimaryKeyDlg_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the flag set in Load and passes the form to the shared size and location helper.
        DesignerUI.Main.MainForm.DialogIsOpen = False

        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub VirtualPrimaryKeyDlg_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' KeyPreview, set in Load, lets the form see F1 before the focused control; marking it
        ' handled stops further processing, and clicking the help button opens the help topic.
        If e.KeyData = (Keys.F1) Then
            If e.Shift = False AndAlso _
               e.Control = False AndAlso _
               e.Alt = False Then
                e.Handled = True
                BtnHelp.PerformClick()
            End If
        End If
    End Sub

    Private Sub VirtualPrimaryKeyDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Lets VirtualPrimaryKeyDlg_KeyDown receive key presses before the focused control does.
        Me.KeyPreview = True

        DesignerUI.Main.MainForm.DialogIsOpen = True

        _sizeLoc.InitializeForm(Me)
    End Sub
End Class
End Namespace
