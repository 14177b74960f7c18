' Shows a foreign key's target field as a bold, auto-sized link that moves the Application
' Explorer tree to the target table when clicked. The click handler checks in order: it rejects a
' link back to the current table, then rejects navigation during an unsaved database edit, and
' only then asks the main form's tree to select the target table node.
Imports GalvaVik.Designer.TableNamingManager
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.TableProperties
Friend Class ForeignKeyLink
    Inherits LinkLabel
    ''' <summary>
    ''' Points at this control itself, so the Handles clause below binds to its own LinkClicked
    ''' event.
    ''' </summary>
    Friend WithEvents theLink As LinkLabel
    ReadOnly _connectionName As String
    ReadOnly _tableName As String
    ReadOnly _targetTableName As String
    ReadOnly _targetTableOwner As String
    ReadOnly _targetFieldName As String

    Friend Sub New(ByVal connectionName As String, ByVal tableName As String, _
                   ByVal targetTableName As String, ByVal targetTableOwner As String, _
                   ByVal targetFieldName As String, ByVal suffix As String)

        theLink = Me
        _connectionName = connectionName
        _tableName = tableName
        _targetTableName = targetTableName
        _targetTableOwner = targetTableOwner
        _targetFieldName = targetFieldName
        theLink.Height = 15
        theLink.AutoSize = True
        ' The text is the display text for the target table and field, followed by the given
        ' suffix.
        theLink.Text = GetFieldDisplayText(targetTableName, targetFieldName) + suffix
        theLink.Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
    End Sub

    Private Sub theLink_LinkClicked(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
                                    Handles theLink.LinkClicked

        Dim link As LinkLabel = CType(sender, LinkLabel)
        If _tableName = _targetTableName Then
            MessageBox.Show("You are already viewing " + _targetTableName + "'s properties.", _
                            "Table Properties", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Checked after the same-table test, so an unsaved edit only blocks real navigation.
        If ContextManager.SaveContext = ContextManager.SaveState.DatabaseEditInProgress Then
            MessageBox.Show("Please save your changes before viewing other table's properties.", _
                            "Save Changes First", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim mainForm As MainForm = MainForm.Instance
        ' find the treeview node with that table name
        Dim success As Boolean = mainForm.objTreeView.SelectTableNode(_connectionName, _targetTableName)
        If success Then
            ' all good. Pass for now.
        Else
            MessageBox.Show("Unable to find the " + _targetTableName + " table in the Application Explorer tree." + _
                            "  You may wish to refresh the tree or scan and accept schema changes.", _
                            "Table Not Found", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
End Class
End Namespace
