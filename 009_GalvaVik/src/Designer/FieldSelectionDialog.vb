' Runs a modal dialog where the user picks a server, database, table and field from the supplied
' connections, driving a shared DBFTGroup control that is filled from the schema manager. The
' constructor stores the connections and an optional table unique name and field name.
' SetUpServerDabaseGroup then fills the combos and preselects server, database, table and field,
' in that order. OK validates that each combo holds a real choice and then needs a table
' definition, taken from the schema manager or from ApplicationFunctions; without one the dialog
' stays open. Load and FormClosed set and clear the main form's DialogIsOpen flag and restore and
' save the window size and location.
#Region "Imports statements"
Option Strict On
Option Explicit On


Imports GalvaVik.Designer.Logging
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer.SchemaManagement
#End Region

Namespace Designer
Friend Class FieldSelectionDialog

    ''' <summary>
    ''' Location tag passed to Tracking.SaveTrack for every error this dialog logs.
    ''' </summary>
    Private Shared myLocation As String = "FieldDlg"
    ''' <summary>
    ''' Shared by every instance of the dialog: Load calls InitializeForm and FormClosed calls
    ''' SetValues on this same object.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils
    
    ''' <summary>
    ''' tablename is a table unique name, from which the connection name and display text are
    ''' derived; fieldname is matched against the field combo's text. When either is Nothing, that
    ''' part is not preselected.
    ''' </summary>
    Friend Sub New(ByRef dbconns As BaseClasses.Configuration.DatabaseConnection(), Optional ByVal tablename As String = Nothing, Optional ByVal fieldname As String = Nothing)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' We need the add query feature here
        DBFTGroup.NeedToAddQuery = True
        ' These must be assigned before SetUpServerDabaseGroup runs, because it reads
        ' PreselectedTableName and PreselectedFieldName.
        DBConnections = dbconns
        PreselectedTableName = tablename
        PreselectedFieldName = fieldname

        ' Add any initialization after the InitializeComponent() call.
        SetUpServerDabaseGroup(dbconns)
    End Sub

    Private DBConnections As BaseClasses.Configuration.DatabaseConnection()
    Private PreselectedTableName As String = Nothing
    Private PreselectedFieldName As String = Nothing

    Friend Sub SetUpServerDabaseGroup(ByRef dbconns As BaseClasses.Configuration.DatabaseConnection())
        Me.DBFTGroup.tblDBGroup.btnMore.Enabled = False
        Me.DBFTGroup.tblDBGroup.btnMore.Visible = False
        ' Filling must come before any FindStringExact below, or the searches would find nothing
        ' to select.
        Me.DBFTGroup.StartPopulatingDBTblFldGrp(SchemaManagement.Common.SchemaMgr, dbconns, Nothing)
        ' Attached before the table is preselected, so setting cmbTable.SelectedIndex further down
        ' raises this handler.
        AddHandler Me.DBFTGroup.tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf Me.CmbTableSelectedIndexChangedHandler
        Dim i As Integer

        Dim selectedConnectionName As String
        ' The connection name embedded in the table unique name is what the loop compares against
        ' each connection's ConnectionName.
        selectedConnectionName = TableNamingManager.GetConnectionNameFromTableUniqueName(Me.PreselectedTableName)
        ' Preselect the server and database if we have the information.
        For Each dbcon As BaseClasses.Configuration.DatabaseConnection In dbconns
            ' If several connections carry this name, each match reselects server and database,
            ' and the last match wins.
            If dbcon.ConnectionName = selectedConnectionName Then
                ' Select Database server
                i = Me.DBFTGroup.tblDBGroup.cmbServers.FindStringExact(dbcon.DatabaseServerDisplayName)
                ' FindStringExact returns -1 when no item matches (the match ignores case), so a
                ' missing server leaves the current selection unchanged.
                If i >= 0 Then
                    Me.DBFTGroup.tblDBGroup.cmbServers.SelectedIndex = i
                    Me.DBFTGroup.tblDBGroup.cmbServers.Focus()
                End If
                ' Select Database
                i = Me.DBFTGroup.tblDBGroup.cmbDatabase.FindStringExact(dbcon.DatabaseName)
                If i >= 0 Then
                    Me.DBFTGroup.tblDBGroup.cmbDatabase.SelectedIndex = i
                    Me.DBFTGroup.tblDBGroup.cmbDatabase.Focus()
                End If
            End If
        Next


        ' Tip Text for server and database already set in DatabaseTableFieldGroup Class
        Me.DBFTGroup.tblDBGroup.InfoTipTable.InfoText = "Select a table"
        Me.DBFTGroup.InfoTipField.InfoText = "Select a field"
        If Not IsNothing(Me.PreselectedTableName) Then
            ' The table combo lists schema-and-table display text, not unique names, so the name
            ' is converted before searching.
            Dim tableDisplayText As String = TableNamingManager.GetSchemaAndTableDisplayText(Me.PreselectedTableName, True)
            ' Preselect the table and field if we have the information.
            ' Select Table
            i = Me.DBFTGroup.tblDBGroup.cmbTable.FindStringExact(tableDisplayText)
            If i >= 0 Then
                Me.DBFTGroup.tblDBGroup.cmbTable.SelectedIndex = i
                Me.DBFTGroup.cmbField.Focus()
            End If
        End If

        ' Select Field
        If Not IsNothing(Me.PreselectedFieldName) Then
            ' This search runs even when no table was found, and then looks through whatever
            ' cmbField already holds.
            i = Me.DBFTGroup.cmbField.FindStringExact(Me.PreselectedFieldName)
            If i >= 0 Then
                Me.DBFTGroup.cmbField.SelectedIndex = i
                Me.DBFTGroup.cmbField.Focus()
            End If
        End If
        ' Makes Enter act as a click on OK, which runs validation.
        Me.AcceptButton = Me.BtnOK
    End Sub


    Friend ReadOnly Property ServerName() As RichListItem
        Get
            Return DirectCast(Me.DBFTGroup.tblDBGroup.cmbServers.SelectedItem, RichListItem)
        End Get
    End Property

    Friend ReadOnly Property DatabaseName() As RichListItem
        Get
            Return DirectCast(Me.DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
        End Get
    End Property

    ''' <summary>
    ''' Returns the selected item's Value rather than its displayed Text. BtnOK_Click uses the same
    ''' Value for the table lookup.
    ''' </summary>
    Friend ReadOnly Property TableName() As String
        Get
            Return (DirectCast(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem)).Value
        End Get
    End Property

    Friend ReadOnly Property FieldName1() As RichListItem
        Get
            Return DirectCast(Me.DBFTGroup.cmbField.SelectedItem, RichListItem)
        End Get
    End Property
    ''' <summary>
    ''' Loads the definition of the newly chosen table. It first tries the schema manager's
    ''' currently linked definition and then ApplicationFunctions, both keyed by the item's display
    ''' Text.
    ''' </summary>
    Private Sub CmbTableSelectedIndexChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        Dim dbcon As BaseClasses.Configuration.DatabaseConnection
        Dim ri As RichListItem = DirectCast(cmb.SelectedItem, RichListItem)
        dbcon = DirectCast(ri.Info, BaseClasses.Configuration.DatabaseConnection)


        ' Index 0 and no selection (-1) both skip the lookup. Index 0 is not treated as a table
        ' here.
        If (cmb.SelectedIndex > 0) Then
            Dim tableDefinition As XmlTableDefinition = Nothing
            Try

                ' Cannot load field names with the latest schema manager.
                ' The "GetTableDefinition" from ApplicationFunctions does not work with the
                ' latest SchemaManager.  
                tableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(DirectCast(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text)
                ' A Nothing result from the linked lookup falls back to reading the definition
                ' through the connection.
                If tableDefinition Is Nothing Then
                    tableDefinition = ApplicationFunctions.GetTableDefinition(DirectCast(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text, dbcon, False)
                End If

            Catch ex As Exception
                ' If the linked lookup throws, the connection-based lookup is tried once more. A
                ' second failure is swallowed, leaving tableDefinition Nothing.
                Try
                    tableDefinition = ApplicationFunctions.GetTableDefinition(DirectCast(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem).Text, dbcon, False)
                Catch ex2 As Exception
                End Try
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Fills cmb with the other combo's items minus its selected entry, then selects the first
    ''' remaining one. For example, source A, B, C with B selected gives A, C with A selected. The
    ''' source needs a selection and at least two items, or RemoveAt or SelectedIndex = 0 throws.
    ''' </summary>
    Private Sub PopulateFieldNameCombobox(ByRef cmb As ComboBoxToolTip, ByVal fromFieldComboBox As ComboBox)
        cmb.Items.Clear()


        ' CopyTo needs a destination array already sized to the item count.
        Dim items As Object() = CType(Array.CreateInstance(GetType(Object), fromFieldComboBox.Items.Count), Object())
        fromFieldComboBox.Items.CopyTo(items, 0)
        cmb.Items.AddRange(items)
        cmb.Items.RemoveAt(fromFieldComboBox.SelectedIndex)

        cmb.SelectedIndex = 0
        cmb.Enabled = True
    End Sub

    Private Function FindConnection(ByVal dbcon As BaseClasses.Configuration.DatabaseConnection) As Boolean
        For Each connection As BaseClasses.Configuration.DatabaseConnection In Me.DBConnections
            If connection.DatabaseName <> dbcon.DatabaseName Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Checks server, database, table and field in that order and stops at the first failure,
    ''' logging it and showing one warning. Each combo's text is compared exactly against its
    ''' placeholder prompt.
    ''' </summary>
    Private Function ValidateDropdownSelections() As Boolean
        Dim message As String = ""

        ' OrElse short-circuits, so the null checks guard the property reads that follow them on
        ' the same line.
        If Me.DBFTGroup Is Nothing OrElse Me.DBFTGroup.tblDBGroup Is Nothing OrElse Me.DBFTGroup.tblDBGroup.cmbServers Is Nothing OrElse String.IsNullOrEmpty(Me.DBFTGroup.tblDBGroup.cmbServers.Text) OrElse Me.DBFTGroup.tblDBGroup.cmbServers.Text = "<Please select a server>" Then
            message = "Please specify a database server name."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
            MessageBox.Show(message, "Missing Database Server Name", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Me.DBFTGroup Is Nothing OrElse Me.DBFTGroup.tblDBGroup Is Nothing OrElse Me.DBFTGroup.tblDBGroup.cmbDatabase Is Nothing OrElse String.IsNullOrEmpty(Me.DBFTGroup.tblDBGroup.cmbDatabase.Text) OrElse Me.DBFTGroup.tblDBGroup.cmbDatabase.Text = "<Please select a database>" Then
            message = "Please specify a database name."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
            MessageBox.Show(message, "Missing Database Name", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Me.DBFTGroup Is Nothing OrElse Me.DBFTGroup.tblDBGroup Is Nothing OrElse Me.DBFTGroup.tblDBGroup.cmbTable Is Nothing OrElse String.IsNullOrEmpty(Me.DBFTGroup.tblDBGroup.cmbTable.Text) OrElse Me.DBFTGroup.tblDBGroup.cmbTable.Text = "<Please select a table>" Then
            message = "Please specify a table name."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
            MessageBox.Show(message, "Missing Table Name", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Me.DBFTGroup Is Nothing OrElse Me.DBFTGroup.cmbField Is Nothing OrElse String.IsNullOrEmpty(Me.DBFTGroup.cmbField.Text) OrElse Me.DBFTGroup.cmbField.Text = "<Please select a field>" Then
            message = "Please specify a field name."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
            MessageBox.Show(message, "Missing Field Name", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Validation failure and a missing table definition both set DialogResult to None and so keep
    ''' the dialog open. Otherwise the click proceeds without further change.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        If Not Me.ValidateDropdownSelections() Then
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If
        ' Both selections are read only after validation has passed. Info on the database item
        ' holds the DatabaseConnection used for the lookups below.
        Dim dbName As RichListItem = DirectCast(Me.DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
        Dim selectedTableName As String = (DirectCast(Me.DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem)).Value
        Dim dbcon As BaseClasses.Configuration.DatabaseConnection = DirectCast(dbName.Info, BaseClasses.Configuration.DatabaseConnection)

        Dim tableDefinition As XmlTableDefinition = Nothing
        ' An empty application directory skips the schema manager entirely, and the definition
        ' then comes only from the fallback.
        If SharedUtils.GetApplicationDirectory() <> "" Then
            Dim newSchemaManager As SchemaManagement.SchemaManager = Common.SchemaMgr
            Dim newTableSchemaManager As SchemaManagement.TableSchemaManager = Common.SchemaMgr.GetTableSchemaManager(dbcon.DatabaseServer, dbcon.DatabaseName, selectedTableName, dbcon)
            tableDefinition = newTableSchemaManager.CurrentlyLinkedTableDefintion
        End If
        ' Also reached when the schema manager has no linked definition for this server, database
        ' and table.
        If tableDefinition Is Nothing Then  ' No application
            tableDefinition = ApplicationFunctions.GetTableDefinition(selectedTableName, dbcon, False)
        End If

        ' The message is shown and DialogResult is reset to None, so the dialog stays open.
        If Not tableDefinition Is Nothing Then
        Else
            Dim message As String = "Unable to retrieve database table information."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
            MessageBox.Show(message, "Field Selection", MessageBoxButtons.OK)
            Me.DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub BtnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "IndexField")
    End Sub

    ''' <summary>
    ''' Clears the flag set in Dlg_Load and stores the current size and location for the next
    ''' instance.
    ''' </summary>
    Private Sub Dlg_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Main.MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub Dlg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only F1 with no Shift, Ctrl or Alt is marked handled and clicks
        ' Help.
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            ' Marking the key handled stops it from being processed any further once the dialog
            ' has acted on it.
            e.Handled = True
            Me.BtnHelp.PerformClick()
        End If
    End Sub

    Private Sub Dlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' KeyPreview lets the form see F1 before the focused combo or button does.
        Me.KeyPreview = True
        Main.MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub

    Private _multipleDatabase As Boolean = False

End Class
End Namespace
