' A Windows Forms control that shows one foreign-key mapping for a field as "table.field ->
' targetTable.targetField" and lets the user add, edit or delete virtual foreign keys. Both full
' constructors store the key, the names and the edit mode, then call ForeignKeysChanged. That
' method picks the text, buttons and tooltips from three states: no field mapping, a mapping
' flagged for deletion, or a live mapping. The button handlers open VirtualForeignKeyDialog or
' flag the mapping as deleted, then call FieldPropertiesDialog.UpdateVFKDisplay to refresh. The
' link moves the main tree to the target table.
Namespace DesignerUI.TableProperties
Friend Class TablePropertiesKeysRowForeignRow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Only the column-based constructor sets _scmgr, _schema and _column. Rows built from plain
    ''' names pass Nothing for all three to UpdateVFKDisplay.
    ''' </summary>
    Private _scmgr As Designer.SchemaManagement.SchemaManager = Nothing
    Private _keysInfo As ArrayList
    Private _fk As TabUtils.FKInfo
    ''' <summary>
    ''' When _fki is Nothing, the field has no mapping, and ForeignKeysChanged offers only the New
    ''' button.
    ''' </summary>
    Private _fki As TabUtils.FKFieldInfo
    Private _connectionName As String
    Private _tableName As String
    Private _tableOwner As String
    Private _uniqueFieldname As String
    Private _fieldname As String
    ''' <summary>
    ''' Chooses between the clickable link (read-only) and the plain label (editable), and gates
    ''' every action button's visibility.
    ''' </summary>
    Private _editable As Boolean
    Private _windowToNotify As GalvaVik.DesignerUI.Dialogs.FieldPropertiesDialog
    Private _column As Designer.SchemaManagement.ColumnDefinition
    Private _schema As Designer.SchemaManagement.XmlTableDefinition
    Private imgInsert As System.Drawing.Image = DesignerUI.Main.MainForm.LoadImageResource("Code_Insert.gif")

    Private _selectedTreeNode As DesignerTreeNode
    Friend Shared DefaultTabIndex As Integer = 0
    ''' <summary>
    ''' Owns the tooltips made by ForeignKeysChanged. It is replaced on each call and released in
    ''' the Disposed handler.
    ''' </summary>
    Private _tipComponents As System.ComponentModel.Container = Nothing

    ''' <summary>
    ''' Builds the row from names given directly, without a schema, column or schema manager.
    ''' </summary>
    Friend Sub New(ByRef keysInfo As ArrayList, ByVal displayName As String, ByRef fk As TabUtils.FKInfo, ByRef fki As TabUtils.FKFieldInfo, ByVal connectionName As String, _
        ByVal tableName As String, ByVal tableOwner As String, ByVal uniqueFieldName As String, ByVal editable As Boolean, ByRef windowToNotify As GalvaVik.DesignerUI.Dialogs.FieldPropertiesDialog)

        MyBase.New()

        _keysInfo = keysInfo
        _fk = fk
        _fki = fki
        _fieldname = displayName
        _connectionName = connectionName
        _tableName = tableName
        _tableOwner = tableOwner
        _uniqueFieldname = uniqueFieldName
        _windowToNotify = windowToNotify
        _editable = editable


        Dim main As Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        ' Captures the tree node selected when the row is created; the cast expects a
        ' DesignerTreeNode.
        _selectedTreeNode = CType(main.objTreeView.CurrentSelectedNode, DesignerTreeNode)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Dim components As New System.ComponentModel.Container

        ' This must run after InitializeComponent, because it sets properties on the child
        ' controls that InitializeComponent creates.
        ForeignKeysChanged(_fk)
        ' Both controls get the same text; edit mode only decides which one is visible.
        Me.lnkKey.Visible = Not editable
        Me.lblKey.Visible = editable
    End Sub
    ''' <summary>
    ''' Builds the row from a column and its table definition, deriving the names from them and
    ''' keeping them for later refresh calls.
    ''' </summary>
    Friend Sub New(ByRef KeysInfo As ArrayList, ByRef Column As Designer.SchemaManagement.ColumnDefinition, ByRef FK As TabUtils.FKInfo, ByRef FKi As TabUtils.FKFieldInfo, ByRef schema As GalvaVik.Designer.SchemaManagement.XmlTableDefinition, ByRef scmgr As Designer.SchemaManagement.SchemaManager, ByVal editable As Boolean, _
                ByRef windowToNotify As GalvaVik.DesignerUI.Dialogs.FieldPropertiesDialog)
        MyBase.New()

        _keysInfo = KeysInfo
        _fk = FK
        _fki = FKi
        _fieldname = Column.DisplayName
        _connectionName = schema.ConnectionName
        _tableName = schema.TableName
        _tableOwner = schema.Owner
        _uniqueFieldname = Column.UniqueName
        _windowToNotify = windowToNotify
        _editable = editable
        _schema = schema
        _scmgr = scmgr
        _column = Column

        Dim main As Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        _selectedTreeNode = CType(main.objTreeView.CurrentSelectedNode, DesignerTreeNode)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Dim components As New System.ComponentModel.Container

        ForeignKeysChanged(_fk)
        Me.lnkKey.Visible = Not editable
        Me.lblKey.Visible = editable
    End Sub

    ''' <summary>
    ''' Runs only the base constructor, so every field keeps its default value.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Rebuilds the row's text, buttons and tooltips from the current _fk and _fki.
    ''' </summary>
    Friend Sub ForeignKeysChanged(ByVal key As TabUtils.FKInfo)
        If _tipComponents IsNot Nothing Then
            _tipComponents.Dispose()
        End If
        ' Disposing the old container first releases the tooltips from earlier calls before new
        ' ones are attached.
        _tipComponents = New System.ComponentModel.Container
        Dim components As System.ComponentModel.Container = _tipComponents
        If IsNothing(_fki) Then
            Me.lnkKey.Text = ""
            Me.lblKey.Text = ""

            Me.btnDelete.Visible = False
            Me.btnEdit.Visible = False
            Me.btnNew.Visible = _editable

        ElseIf _fki.Delete Then
            Me.lnkKey.Text = ""
            Me.lblKey.Text = ""

            Me.btnDelete.Visible = False
            Me.btnEdit.Visible = False
            Me.btnNew.Visible = False
        Else
            ' The Tag holds the target table name, which lnkKey_LinkClicked reads to decide where
            ' to navigate.
            Me.lnkKey.Tag = _fk.TargetTableName
            Me.lnkKey.Text = Designer.TableNamingManager.GetSchemaAndTableDisplayText(_tableName, False) & "." & _fieldname & " -> " & Designer.TableNamingManager.GetSchemaAndTableDisplayText(_fk.TargetTableName, False) & "." & _fki.TargetUniqueFieldName
            Me.lblKey.Tag = _fk.TargetTableName
            Me.lblKey.Text = Designer.TableNamingManager.GetSchemaAndTableDisplayText(_tableName, False) & "." & _fieldname & " -> " & Designer.TableNamingManager.GetSchemaAndTableDisplayText(_fk.TargetTableName, False) & "." & _fki.TargetUniqueFieldName
            Me.btnDelete.Visible = _editable
            Me.btnEdit.Visible = _editable
            ' This later assignment is the one that takes effect: Delete appears only for virtual
            ' keys in edit mode. Edit stays visible for physical keys, where the tooltip explains
            ' why it does nothing.
            Me.btnDelete.Visible = (_editable And _fk.Virtual)
            Me.btnNew.Visible = False


            ' Creating the tooltips on the shared container lets a single Dispose call free them
            ' all.
            Dim ttAction As New ToolTip(components)
            If _fk.Virtual Then
                ttAction.SetToolTip(Me.btnEdit, "Edit this virtual foreign key")
            Else
                ttAction.SetToolTip(Me.btnEdit, "This is a physical foreign key, which can only be modified using your database administration tools.")
            End If

            ttAction = New ToolTip(components)
            If _fk.Virtual Then
                ttAction.SetToolTip(Me.btnDelete, "Delete this virtual foreign key")
            Else
                ttAction.SetToolTip(Me.btnDelete, "This is a physical foreign key, which can only be modified using your database administration tools.")
            End If
        End If

    End Sub

    Private Sub UpdateFKDisplay(ByVal key As TabUtils.FKInfo)
    End Sub

    ''' <summary>
    ''' Releases the tooltip container together with the control.
    ''' </summary>
    Private Sub TablePropertiesKeysRowForeignRow_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        If _tipComponents IsNot Nothing Then
            _tipComponents.Dispose()
            _tipComponents = Nothing
        End If
    End Sub

    Private Sub lnkKey_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkKey.LinkClicked
        If Not Me.lnkKey.Enabled Then
            Return
        End If

        Dim lnk As LinkLabel = DirectCast(sender, LinkLabel)
        ' A key pointing back to the current table gets a message instead of navigation.
        If CStr(lnk.Tag) = _tableName Then
            MessageBox.Show("You are already viewing " + Me._tableName + "'s properties.", "Table Properties", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf ContextManager.SaveContext = ContextManager.SaveState.DatabaseEditInProgress Then
            MessageBox.Show("Please save your changes before viewing other table's properties.", "Save Changes First", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Dim main As Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
            ' A False result means the target table has no node under this connection in the tree.
            Dim success As Boolean = main.objTreeView.SelectTableNode(_connectionName, CStr(lnk.Tag))

            If Not success Then
                MessageBox.Show("The " + CStr(lnk.Tag) + " table cannot be found in the tree control.  You may wish to refresh the tree or search and accept schema changes.", "Table Not Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler is Friend so other code can call it. Passing Nothing as sender deletes the key
    ''' without asking for confirmation.
    ''' </summary>
    Friend Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If Not Me.btnDelete.Enabled Then
            Return
        End If

        ' Or evaluates both sides, which works here because IsNothing is safe on either value.
        If IsNothing(_fk) Or IsNothing(_fki) Then
            Return
        End If

        Dim foreignRowDisplayText As String = Designer.TableNamingManager.GetFieldDisplayText(_fk.TargetTableName, _fki.TargetUniqueFieldName)
        If IsNothing(sender) Then
            ' The Delete flag is set on the mapping object before this row drops its own reference
            ' to it.
            _fki.Delete = True
            _fki = Nothing
            ' The refresh receives the same key, schema and keys list that this row was built
            ' with.
            Dialogs.FieldPropertiesDialog.UpdateVFKDisplay(_fk, _column, _schema, _scmgr, _keysInfo, Nothing, False)
        ElseIf MessageBox.Show("Delete virtual foreign key " + foreignRowDisplayText + "?", "Delete Virtual Foreign Key", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.OK Then
            _fki.Delete = True
            _fki = Nothing
            Dialogs.FieldPropertiesDialog.UpdateVFKDisplay(_fk, _column, _schema, _scmgr, _keysInfo, Nothing, False)
        End If
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If Not Me.btnEdit.Enabled Then
            Return
        End If

        ' Physical keys cannot be changed here, so the handler returns without any message.
        If Not _fk.Virtual Then
            Return
        End If

        Dim keyName As String = _fk.KeyName
        ' The dialog works on an info object built from this row's current key, mapping and names.
        Dim DialogResultValue As Dialogs.VFKDialogInfo = New Dialogs.VFKDialogInfo(_keysInfo, _fk, _fki, _connectionName, _tableName, _tableOwner, _uniqueFieldname, _fieldname)
        Dim vfkDialog As New Dialogs.VirtualForeignKeyDialog(DialogResultValue)
        vfkDialog.ShowDialog()

        If vfkDialog.DialogResult = Windows.Forms.DialogResult.OK Then
            Dialogs.FieldPropertiesDialog.UpdateVFKDisplay(_fk, _column, _schema, _scmgr, _keysInfo, Nothing, False)
        End If
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        If Not Me.btnNew.Enabled Then
            Return
        End If

        Dim DialogResultValue As Dialogs.VFKDialogInfo = New Dialogs.VFKDialogInfo(_keysInfo, _fk, _fki, _connectionName, _tableName, _tableOwner, _uniqueFieldname, _fieldname)
        Dim vfkDialog As New Dialogs.VirtualForeignKeyDialog(DialogResultValue)
        vfkDialog.ShowDialog()

        If vfkDialog.DialogResult = Windows.Forms.DialogResult.OK Then
            ' A new key may not have existed before the dialog opened, so the key and mapping are
            ' read back from the info object before refreshing.
            _fk = DialogResultValue.Fk
            _fki = DialogResultValue.Fki
            Dialogs.FieldPropertiesDialog.UpdateVFKDisplay(_fk, _column, _schema, _scmgr, _keysInfo, Nothing, False)
        End If
    End Sub
End Class
End Namespace
