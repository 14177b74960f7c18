Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Configuration
Imports ListItem = System.Web.UI.WebControls.ListItem

Namespace DesignerUI

    ''' <summary>
    ''' Asks for a virtual foreign key (TableHandler.AddNewVirtualForeignKey): the database, table
    ''' and field that hold the key (DBFTGroup), the table and field it points to, chosen among the
    ''' tables of the same database (cmbTableName, cmbFieldName, items valued by table and field
    ''' name), and the key's name (cmbForeignKeyName, "FK_table_field_target" until typed over).
    ''' </summary>
    Friend Class MultiDatabaseDialog
        Inherits Form

        Friend WithEvents DBFTGroup As DatabaseTableFieldGroup
        Friend WithEvents cmbTableName As ComboBox
        Friend WithEvents cmbFieldName As ComboBox
        Friend WithEvents cmbForeignKeyName As ComboBox
        Private WithEvents btnOK As Button
        Private ReadOnly _schemaManager As SchemaManager

        Friend Sub New(ByVal schemaManager As SchemaManager, ByVal connections() As DatabaseConnection, ByVal serverNames As Hashtable)
            MyBase.New()
            _schemaManager = schemaManager
            Text = "Add Virtual Foreign Key"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(456, 236)

            DBFTGroup = New DatabaseTableFieldGroup()
            DBFTGroup.Location = New Point(8, 8)
            Controls.Add(DBFTGroup)
            cmbTableName = AddRow("&Foreign key table:", 112)
            cmbFieldName = AddRow("Foreign key fiel&d:", 140)
            cmbForeignKeyName = AddRow("&Name:", 168)
            cmbForeignKeyName.DropDownStyle = ComboBoxStyle.DropDown

            btnOK = New Button()
            btnOK.Text = "OK"
            btnOK.Location = New Point(288, 204)
            Dim btnCancel As New Button()
            btnCancel.Text = "Cancel"
            btnCancel.DialogResult = DialogResult.Cancel
            btnCancel.Location = New Point(372, 204)
            Controls.Add(btnOK)
            Controls.Add(btnCancel)
            AcceptButton = btnOK
            CancelButton = btnCancel

            ' A key joins tables, so no query is offered beside them.
            DBFTGroup.NeedToAddQuery = False
            DBFTGroup.StartPopulatingDBTblFldGrp(schemaManager, connections, serverNames)
            AddHandler DBFTGroup.tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf SourceTableChanged
            AddHandler DBFTGroup.cmbField.SelectedIndexChanged, AddressOf KeyChanged
            SourceTableChanged(Nothing, EventArgs.Empty)
        End Sub

        Private Function AddRow(ByVal caption As String, ByVal top As Integer) As ComboBox
            Dim lbl As New Label()
            lbl.Text = caption
            lbl.Location = New Point(8, top)
            lbl.Size = New Size(137, 23)
            lbl.TextAlign = ContentAlignment.MiddleLeft
            Dim cmb As New ComboBox()
            cmb.DropDownStyle = ComboBoxStyle.DropDownList
            cmb.Location = New Point(153, top)
            cmb.Size = New Size(190, 24)
            Controls.Add(lbl)
            Controls.Add(cmb)
            Return cmb
        End Function

        ''' <summary>The target tables are the tables of the database the key's table is in.</summary>
        Private Sub SourceTableChanged(ByVal sender As Object, ByVal e As EventArgs)
            cmbTableName.Items.Clear()
            For Each item As Object In DBFTGroup.tblDBGroup.cmbTable.Items
                Dim table As RichListItem = TryCast(item, RichListItem)
                If table IsNot Nothing AndAlso table.Text <> tableDatabaseGroup.please_select_table Then
                    cmbTableName.Items.Add(New ListItem(table.ToString(), table.Text))
                End If
            Next
            KeyChanged(sender, e)
        End Sub

        ''' <summary>Lists the target table's fields, its primary key chosen first.</summary>
        Private Sub cmbTableName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbTableName.SelectedIndexChanged
            cmbFieldName.Items.Clear()
            Dim target As XmlTableDefinition = TargetTable()
            If target IsNot Nothing Then
                For Each column As ColumnDefinition In target.GetColumns()
                    Dim index As Integer = cmbFieldName.Items.Add(New ListItem(column.DisplayName, column.DisplayName))
                    If column.PrimaryKey AndAlso cmbFieldName.SelectedIndex < 0 Then cmbFieldName.SelectedIndex = index
                Next
            End If
            KeyChanged(sender, e)
        End Sub

        Private Function TargetTable() As XmlTableDefinition
            Dim connection As DatabaseConnection = SelectedConnection()
            Dim target As ListItem = TryCast(cmbTableName.SelectedItem, ListItem)
            If connection Is Nothing OrElse target Is Nothing Then Return Nothing
            Dim manager As TableSchemaManager = _schemaManager.GetTableSchemaManager(target.Value, connection.ConnectionName)
            If manager Is Nothing Then manager = _schemaManager.GetTableSchemaManager(connection.DatabaseServer, connection.DatabaseName, target.Value, connection)
            If manager Is Nothing Then Return Nothing
            If manager.CurrentlyLinkedTableDefintion IsNot Nothing Then Return manager.CurrentlyLinkedTableDefintion
            Return manager.TableDefintionAccordingToSchema
        End Function

        Private Function SelectedConnection() As DatabaseConnection
            Dim database As RichListItem = TryCast(DBFTGroup.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
            If database Is Nothing Then Return Nothing
            Return TryCast(database.Info, DatabaseConnection)
        End Function

        Private Sub KeyChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbFieldName.SelectedIndexChanged
            Dim table As RichListItem = TryCast(DBFTGroup.tblDBGroup.cmbTable.SelectedItem, RichListItem)
            Dim field As RichListItem = TryCast(DBFTGroup.cmbField.SelectedItem, RichListItem)
            Dim target As ListItem = TryCast(cmbTableName.SelectedItem, ListItem)
            If table IsNot Nothing AndAlso field IsNot Nothing AndAlso target IsNot Nothing Then
                cmbForeignKeyName.Text = "FK_" & table.Text & "_" & field.Text & "_" & target.Value
            End If
        End Sub

        ''' <summary>Closes with OK only once the key's field, its target field and a name are given.</summary>
        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            Dim field As RichListItem = TryCast(DBFTGroup.cmbField.SelectedItem, RichListItem)
            If field Is Nothing OrElse field.Text = DatabaseTableFieldGroup.please_select_field OrElse cmbFieldName.SelectedItem Is Nothing OrElse cmbForeignKeyName.Text.Trim() = "" Then
                MessageBox.Show("Please select the field that holds the key, the table and field it points to, and a name for the key.", "Add Virtual Foreign Key", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace
