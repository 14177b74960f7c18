' Builds this editor's lists of database tables, columns and virtual primary key columns for the
' current layout table, and handles events raised by the data grid editor.
' InitializeDBTablesAndFields clears DBTables, ColumnDefs and VPKColumns and then fills them
' through AddTableName, InsertColumnDef and AddVPKColumn. For a virtual table, every alias in its
' query is registered in DBTables first, so the later key-column and column passes can resolve
' alias names against it. The grid handlers remove tags and masterDictionary entries, add new tags
' and components, and set the undo/redo buttons from whichever control has focus.
Option Explicit On
Imports System.Collections
Imports System.Collections.Generic
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CodeManagement
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports BaseClasses.Utils
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.LayoutDefinitionTypes
Imports GalvaVik.Designer.Tbf
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Partial Class BlockEditor
    Inherits System.Windows.Forms.UserControl

#Region "Self contained helper functions"

    ''' <summary>
    ''' The three collections and the virtual flag are reset first, so any early Return leaves them
    ''' empty rather than holding a previous table's data. Nothing is filled when there is no
    ''' current connection.
    ''' </summary>
    Private Sub InitializeDBTablesAndFields()
        VPKColumns = New ArrayList()
        DBTables = New Collections.Hashtable
        ColumnDefs = New ArrayList()
        IncomingTableWasVirtual = False
        Dim dbTable As Designer.DatabaseTable
        If Not IsNothing(Me.CurrentDBConnection) Then

            'Active virtualPrimarykey
            Dim tableName As String = Me.CurLayoutTable

            ' A layout table with no linked definition on this connection ends the method here,
            ' before any table or column is recorded.
            If IsNothing(SchemaManager.GetCurrentlyLinkedTableDefinition(tableName, Me.CurrentDBConnection.ConnectionName, Nothing)) Then
                Return
            End If

            If tableName <> "" Then
                IncomingTableName = tableName
                Dim tableDef As Designer.SchemaManagement.XmlTableDefinition = SchemaManager.GetCurrentlyLinkedTableDefinition(tableName, Me.CurrentDBConnection.ConnectionName, Nothing)
                If Not tableDef Is Nothing Then
                    Me.TableDefinition = tableDef
                    If Me.TableDefinition.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                        Dim aliasQueryDef As QueryDefinition = TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(Me.TableDefinition.GetQueryDefinition())
                        ' Each query alias whose name differs case-insensitively from the virtual
                        ' table's own name is registered under the alias, with the real table name
                        ' and that table's type. For example, aliases "o" for Orders and "c" for
                        ' Customers give DBTables keys "o" and "c".
                        For Each tableAliaseName As String In aliasQueryDef.GetAllTableAliases().Keys
                            If StringUtils.InvariantLCase(tableAliaseName) <> StringUtils.InvariantLCase(tableDef.TableName) Then
                                Dim realTableName As String = aliasQueryDef.GetAllTableAliases()(tableAliaseName)
                                Dim realTableDef As XmlTableDefinition = ApplicationFunctions.GetTableDefinition(realTableName, Me.CurrentDBConnection.ConnectionName, False)
                                dbTable = New Designer.DatabaseTable(tableDef.Connection.DatabaseServer, tableDef.Connection.DatabaseServerDisplayName, tableDef.Connection.DatabaseName, tableAliaseName, realTableName, realTableDef.Type)
                                AddTableName(dbTable.TableAlias, dbTable)
                            End If
                        Next

                        'Save 
                        Me.IncomingTableWasVirtual = True
                        ' QueryName takes the virtual table's own name, while
                        ' IncomingTableWasVirtual records that the aliases above came from a
                        ' query.
                        Me.QueryName = Me.TableDefinition.TableName

                        'Get primarykey from virtual table
                        Dim colDef As Designer.SchemaManagement.ColumnDefinition
                        ' Only columns flagged as virtual primary key whose alias was registered
                        ' above are added. Columns belonging to the skipped self alias, or to an
                        ' alias missing from DBTables, are dropped.
                        For Each colDef In tableDef.GetColumns
                            If colDef.VirtualPrimayKey Then
                                Dim activeTable As Designer.DatabaseTable = DirectCast(DBTables(colDef.TableAliasName), Designer.DatabaseTable)
                                If Not activeTable Is Nothing Then
                                    AddVPKColumn(activeTable.TableName, colDef.DisplayName, colDef.TableAliasName)
                                End If
                            End If
                        Next

                    End If
                End If
            End If

            'Layout block
            If Not Me.CurLayoutTable Is Nothing AndAlso Me.CurLayoutTable.Trim <> "" Then
                ' Returning here also skips the main-table check further down, so DBTables may
                ' stay without the layout table.
                Dim layoutTableDef As XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(Me.CurLayoutTable, Me.CurrentDBConnection)
                If layoutTableDef Is Nothing Then
                    Return
                End If
                Dim key As String = layoutTableDef.Connection.DatabaseName & "." & Me.CurLayoutTable

                ' Then add the rest of the fields from the current table.
                dbTable = New Designer.DatabaseTable(layoutTableDef.Connection.DatabaseServer, layoutTableDef.Connection.DatabaseServerDisplayName, layoutTableDef.Connection.DatabaseName, Me.CurLayoutTable, Me.CurLayoutTable, layoutTableDef.Type)

                ' Don't add layout table to dictionary if current table is a Virtual table.
                ' See also piece of code above when IncomingTableWasVirtual is True
                If Not TableDefinition Is Nothing AndAlso TableDefinition.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                    'do nothing
                Else
                    ' A non-virtual layout table is stored under its own name, which is what lets
                    ' the later TableNameExists check find it.
                    AddTableName(Me.CurLayoutTable, dbTable)
                End If

                Dim colDefs As SchemaManagement.ColumnDefinition() = layoutTableDef.GetColumns
                Dim colDef As SchemaManagement.ColumnDefinition
                ' For a virtual table, each column is recorded against the real table behind its
                ' alias, and columns whose alias is unknown are skipped. Otherwise each column is
                ' appended against the layout table name with no alias.
                For Each colDef In colDefs
                    ' If the current blockeditor has a Norm query, do not display Layout tables
                    ' Only when the active table is a Virtual table as well
                    If Not TableDefinition Is Nothing AndAlso TableDefinition.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                        If colDef IsNot Nothing Then
                            If DBTables.ContainsKey(colDef.TableAliasName) Then
                                Dim refTable As Designer.DatabaseTable = DirectCast(DBTables(colDef.TableAliasName), Designer.DatabaseTable)
                                InsertColumnDef(refTable.TableName, colDef.DisplayName, colDef.TableAliasName)
                            End If
                        End If
                    Else
                        InsertColumnDef(Me.CurLayoutTable, colDef.DisplayName)
                    End If
                Next
            Else
                ' Now the rest.
                For Each colDef As SchemaManagement.ColumnDefinition In TableDefinition.GetColumns
                    ' A column is kept only when its alias is already a key in DBTables, so its
                    ' real table name can be looked up from there.
                    If DBTables.ContainsKey(colDef.TableAliasName) Then
                        Dim tableDef As Designer.DatabaseTable = DirectCast(DBTables(colDef.TableAliasName), Designer.DatabaseTable)
                        InsertColumnDef(tableDef.TableName, colDef.DisplayName, colDef.TableAliasName)
                    End If
                Next

                'Set query definition which is used during validating clone in property sheet
                Dim queryDefinition As QueryDefinition = TableDefinitionRoutines.GetQueryDefinitionFromXmlStr(Me.TableDefinition.GetQueryDefinition())
                ' QueryDef holds the parsed query so that cloning can be validated later in the
                ' property sheet.
                QueryDef = queryDefinition
            End If

            'Check main table only if not a layout block
            If Not (Me.TableNameExists(Me.CurLayoutTable)) Then
                ' This runs only when the layout table is not yet a DBTables key. A virtual layout
                ' definition is never registered here, and neither is any table while the incoming
                ' TableDefinition is virtual.
                Dim layoutTableDef As Designer.SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(Me.CurLayoutTable, Me.CurrentDBConnection)
                If Not IsNothing(layoutTableDef) AndAlso layoutTableDef.Type <> Designer.Definition.TABLETYPES.VIRTUAL Then
                    Dim key As String = layoutTableDef.Connection.DatabaseName & "." & Me.CurLayoutTable

                    ' Then add the rest of the fields from the current table.
                    dbTable = New DatabaseTable(layoutTableDef.Connection.DatabaseServer, layoutTableDef.Connection.DatabaseServerDisplayName, layoutTableDef.Connection.DatabaseName, Me.CurLayoutTable, Me.CurLayoutTable, layoutTableDef.Type)

                    ' Don't add layout table to dictionary if current table is a Virtual table.
                    ' See also piece of code above when IncomingTableWasVirtual is True
                    If Not TableDefinition Is Nothing AndAlso TableDefinition.Type = Designer.Definition.TABLETYPES.VIRTUAL Then
                        'do nothing
                    Else
                        AddTableName(Me.CurLayoutTable, dbTable)
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the first entry for a name is kept. Later calls with the same key do nothing, instead
    ''' of throwing as Hashtable.Add does for a duplicate key.
    ''' </summary>
    Private Sub AddTableName(ByVal tableName As String, ByVal dbTable As Designer.DatabaseTable)
        If DBTables.Item(tableName) Is Nothing Then
            DBTables.Add(tableName, dbTable)
        End If
    End Sub

    ''' <summary>
    ''' A non-blank alias becomes the table identity for the duplicate check, but the column
    ''' definition is still looked up by the real table name. If the table or column cannot be
    ''' resolved, nothing is added. An added column is marked both as primary key and, as user data,
    ''' as virtual primary key.
    ''' </summary>
    Private Sub AddVPKColumn(ByVal tablename As String, ByVal fieldname As String, Optional aliasName As String = "")
        Dim curTableName As String = tablename
        If Not aliasName Is Nothing AndAlso aliasName.Trim() <> "" Then
            curTableName = aliasName
        End If

        If Not VPKColumnExists(curTableName, fieldname) Then
            Dim vpkTableDef As Designer.SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tablename, Me.CurrentDBConnection)

            If Not vpkTableDef Is Nothing AndAlso Not vpkTableDef.GetColumnByAnyName(fieldname) Is Nothing Then
                Dim aliasColumnDef As AliasColumnDefinition = New AliasColumnDefinition(vpkTableDef.GetColumnByAnyName(fieldname))
                If aliasName <> "" Then
                    aliasColumnDef.AliasName = aliasName
                End If
                aliasColumnDef.PrimaryKey = True
                aliasColumnDef.VirtualPrimayKey(XmlDefinition.DataSources.User) = True
                Me.VPKColumns.Add(aliasColumnDef)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Compares case-insensitively against each entry's alias, or its real table name when the
    ''' alias is empty, together with its DisplayName. For example, an entry with alias "o" and
    ''' DisplayName "OrderID" makes ("O", "orderid") return True.
    ''' </summary>
    Private Function VPKColumnExists(ByVal tableName As String, ByVal fieldName As String) As Boolean
        Dim tempTableName As String

        If Not VPKColumns Is Nothing Then
            For Each aliascolumnDef As AliasColumnDefinition In VPKColumns
                If aliascolumnDef.AliasName <> "" Then
                    tempTableName = aliascolumnDef.AliasName
                Else
                    tempTableName = aliascolumnDef.TableDef.TableName
                End If

                If StringUtils.InvariantLCase(tempTableName) = StringUtils.InvariantLCase(tableName) AndAlso StringUtils.InvariantLCase(aliascolumnDef.DisplayName) = StringUtils.InvariantLCase(fieldName) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Hashtable.Item returns Nothing for a missing key, so this is True only when the name is
    ''' present with a non-null table.
    ''' </summary>
    Private Function TableNameExists(ByVal tableName As String) As Boolean
        If DBTables.Item(tableName) Is Nothing Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The new column goes directly after position index. A value of -1, or any index at or past
    ''' the last element, appends instead. With Count 3, index 0 inserts at position 1, while index
    ''' 2 gives 3 &gt;= 3 and appends. A null name, or a table or column that cannot be resolved,
    ''' adds nothing.
    ''' </summary>
    Private Sub InsertColumnDef(ByVal tableName As String, ByVal columnName As String, Optional aliasName As String = "", Optional ByVal index As Integer = -1)

        If IsNothing(tableName) OrElse IsNothing(columnName) Then
            Return
        End If
        Dim tableDef As Designer.SchemaManagement.XmlTableDefinition = PageBuilderBaseWizardStep.GetLinkedOrUnlinkedTableDef(tableName, Me.CurrentDBConnection)
        If Not tableDef Is Nothing Then
            Dim columnDef As Designer.SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(columnName)

            If IsNothing(columnDef) Then
                Return
            End If

            Dim aliasColDef As New AliasColumnDefinition(columnDef)

            If aliasName <> "" Then
                aliasColDef.AliasName = aliasName
            End If

            Dim newObjectIndex As Integer = index + 1
            If index = -1 OrElse newObjectIndex >= ColumnDefs.Count Then
                ColumnDefs.Add(aliasColDef)
            Else
                ColumnDefs.Insert(newObjectIndex, aliasColDef)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The removed tag is handled before the added one, so a tag that is being replaced is gone
    ''' before its successor is inserted. A new tag is inserted into the tag set before its
    ''' component is created.
    ''' </summary>
    Private Sub DataGridEditor1_TagChangingOnQuickEditor(ByVal e As ChangeOnQEEventArgs) Handles DataGridEditor1.GenTagChangingOnQuickEditor

        If (Not e.RemovededTag Is Nothing) AndAlso e.RemovededTag.Length > 0 Then
            RemoveTag(e.RemovededTag)
        End If

        If (Not e.AddedTag Is Nothing) AndAlso e.AddedTag.Length > 0 Then
            InsertAndUniquifyUnboundTag(e.AddedTag)
        End If

        If (Not e.AddedTag Is Nothing) AndAlso e.AddedTag.Length > 0 Then
            ' The inherited flag for the new component is read from the clipboard manager for the
            ' grid that is current now.
            Dim inherited As Boolean = ClipboardManager.GetInheritedInsideItemTemplate(DataGridEditor1.CurrentGrid)
            InsertComponent(e.AddedTag, inherited)
        End If

    End Sub

    ''' <summary>
    ''' The body is empty, so calling it has no effect.
    ''' </summary>
    Private Sub AddTagsToMasterDictionary(tags As Parser.Tag())
        'Using new name tags so we no longer need to add tags to the master dictionary
    End Sub

    ''' <summary>
    ''' The sources are checked in a fixed order: first the grid's focused cell editor, then a
    ''' focused syntax editor, then the design-and-preview tab when live preview is off. If none of
    ''' these applies, the buttons are left unchanged.
    ''' </summary>
    Private Sub RequireToolbarButtonChange() Handles DataGridEditor1.RequireUndoRedoButtonChange
        Dim controlInFocus As Control = Nothing
        ' The focused window handle is mapped to a control that may be Nothing, which the
        ' syntax-editor branch guards against.
        Dim focusHandle As IntPtr = CSharpUtilities.MenuManagers.Win32API.GetFocus()
        controlInFocus = CSharpUtilities.MenuManagers.Win32API.GetFrameworkControl(focusHandle)

        If Not Me.DataGridEditor1 Is Nothing AndAlso Not DataGridEditor1.CurrentCellEditor Is Nothing AndAlso DataGridEditor1.CurrentCellEditor.IsFocused Then
            MainForm.Instance.EnableOrDisableRedoButton(DataGridEditor1.CurrentCellEditor.CanRedo)
            MainForm.Instance.EnableOrDisableUndoButton(DataGridEditor1.CurrentCellEditor.CanUndo)
            ' The property sheet stays disabled while the cell editor has undoable changes, and
            ' save is enabled in both the menu and the toolbar.
            PropertySheet.Enabled = Not DataGridEditor1.CurrentCellEditor.CanUndo

            MainForm.Instance.miFile_Save.Enabled = True
            MainForm.Instance.tbbSave.Enabled = True
        ElseIf Not controlInFocus Is Nothing AndAlso controlInFocus.GetType() Is GetType(ActiproSoftware.SyntaxEditor.SyntaxEditor) Then
            Dim editor As ActiproSoftware.SyntaxEditor.SyntaxEditor = DirectCast(controlInFocus, ActiproSoftware.SyntaxEditor.SyntaxEditor)
            MainForm.Instance.EnableOrDisableRedoButton(editor.Document.UndoRedo.CanRedo)
            MainForm.Instance.EnableOrDisableUndoButton(editor.Document.UndoRedo.CanUndo)
        ElseIf TabInterface.IsDesignAndPreviewTabSelected(False) Then
            If Not MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
                MainForm.Instance.EnableOrDisableRedoButton(MainForm.Instance.CurrentStateManager.CanRedo)
                MainForm.Instance.EnableOrDisableUndoButton(MainForm.Instance.CurrentStateManager.CanUndo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Null arguments are ignored, and the tag and the IDs are handled independently of each other.
    ''' </summary>
    Private Sub DataGridEditor1_RemoveFromGrid(ByVal e As CustomDataGrid.RemoveFromGridEventArgs) Handles DataGridEditor1.RemoveFromGrid
        If e Is Nothing Then
            Return
        End If

        If Not e.Tag Is Nothing Then
            RemoveTag(e.Tag)
        End If

        ' remove all controls with IDs passed in by the datagrideditor
        If Not e.ID Is Nothing Then
            Dim sid As String
            For Each sid In e.ID
                ' Keys are compared in invariant upper case, so each ID is removed whatever its
                ' casing. IDs that are not present are skipped.
                If Me.masterDictionary.ContainsKey(StringUtils.InvariantUCase(sid)) Then
                    Me.masterDictionary.Remove(StringUtils.InvariantUCase(sid))
                End If
            Next
        End If
    End Sub


#End Region

End Class
End Namespace
