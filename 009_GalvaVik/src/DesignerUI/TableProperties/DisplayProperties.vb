' Shows a property grid for the field, table or database selected in the designer tree and applies
' each edit to the rest of the designer. When focus leaves the grid, the label of the selected row
' is stored in a static slot on TablePropertiesPage, chosen by the runtime type name of the object
' being shown. A value change goes down one of three branches. Field edits are checked and saved
' through static members of FieldPropertiesDialog. Table edits are passed to the table display
' page. A connection-string edit is parsed, verified against the database and written back to
' web.config.
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.TableProperties
Public Class DisplayProperties

    ''' <summary>
    ''' Set only by the three-argument constructor, and later replaced by the grid's selected object
    ''' when a field edit is handled.
    ''' </summary>
    Dim _fieldProperties As FieldProperties
    Dim _tableProperties As TableProperties
    ''' <summary>
    ''' Read by the connection-string branch, so the form must be built with the three-argument
    ''' constructor before a database edit can be handled.
    ''' </summary>
    Dim _databaseProperties As DatabaseProperties

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' The arguments are declared ByRef, but they are only stored in the fields and never
    ''' reassigned here.
    ''' </summary>
    Public Sub New(ByRef fieldProperties As FieldProperties, ByRef tableProperties As TableProperties, ByRef databaseProperties As DatabaseProperties)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        Me._fieldProperties = fieldProperties
        Me._tableProperties = tableProperties
        Me._databaseProperties = databaseProperties
    End Sub

    Private Sub PropertyGrdiEx1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropertyGrdiEx1.Leave
        ' Branches on the exact runtime type name, so a FieldPropertiesWithMappedField object uses
        ' its own slot and never the FieldProperties slot, even though it inherits
        ' FieldProperties. A type matching none of the five names stores nothing.
        If Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("FieldProperties") Then
            TablePropertiesPage.SelectedFieldProperty = PropertyGrdiEx1.SelectedGridItem.Label
        ElseIf Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("TableProperties") Then
            TablePropertiesPage.SelectedTableProperty = PropertyGrdiEx1.SelectedGridItem.Label
        ElseIf Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("DatabaseProperties") Then
            TablePropertiesPage.SelectedDatabaseProperty = PropertyGrdiEx1.SelectedGridItem.Label
        ElseIf Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("FieldPropertiesWithMappedField") Then
            TablePropertiesPage.SelectedFieldPropertyWithMappedField = PropertyGrdiEx1.SelectedGridItem.Label
        ElseIf Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("TablePropertiesWithQueryField") Then
            TablePropertiesPage.SelectedTablePropertyWithQuery = PropertyGrdiEx1.SelectedGridItem.Label
        End If
    End Sub

    Private Sub PropertyGrdiEx1_PropertyValueChanged(ByVal s As System.Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertyGrdiEx1.PropertyValueChanged
        Dim connectionInfo, updatedConnectionInfo As BaseClasses.Configuration.DatabaseConnection
        Dim mainMainForm As MainForm
        Dim connectionInfoAsArrayList As ArrayList
        Dim originalDataSource As DesignerTreeNode
        ' The tree node selected when the edit happens decides which field path runs, and its Tag
        ' names the web.config connection entry that the database branch updates.
        mainMainForm = MainForm.Instance
        originalDataSource = CType(mainMainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)
        ' Acts only when the text form of the new value differs from the old one, so re-entering
        ' the same text changes nothing.
        If Not e.ChangedItem.Value.ToString.Equals(e.OldValue.ToString) Then
            ' Only the exact type FieldProperties takes this path, and only when the selected tree
            ' node is a database field. Table, view and query nodes fall into empty branches and
            ' do nothing.
            If Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("FieldProperties") Then
                Dim caseOfField As String
                Dim updatedFieldValue As Web.UI.WebControls.ListItem
                Dim vftype As String
                Dim allowBlanks, TrimSpaces As Boolean
                Dim selectedAppConn As Boolean = True

                'Ensures that the value of the db seq of the field is changing, called only if the change is being made in place.
                If originalDataSource IsNot Nothing Then
                    If originalDataSource.NodeType = GalvaVik.DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseField Then

                        _fieldProperties = DirectCast(Me.PropertyGrdiEx1.SelectedObject, FieldProperties)
                        caseOfField = _fieldProperties.UseDBSequence.ToString
                        ' When the DB-sequence property is editable and its text differs from the
                        ' value the dialog recorded earlier, the whole edit is handed to
                        ' DBSequenceChanged. All of the validation and save steps below are then
                        ' skipped.
                        If (Not FieldProperties.UseDBSequence_ReadOnly) And (Not DesignerUI.Dialogs.FieldPropertiesDialog._previousDBSquenece = caseOfField) Then
                            TablePropertiesPage.DBSequenceChanged(_fieldProperties)

                        Else

                            vftype = _fieldProperties.ValidationType.ToString
                            selectedAppConn = True
                            ' A changed validation type is passed to ValidationTypeChanged, which
                            ' returns whether processing goes on, and the formula tab is reset to
                            ' its "String" state.
                            If Not (DesignerUI.Dialogs.FieldPropertiesDialog._previousValidationType = vftype) Then
                                selectedAppConn = TablePropertiesPage.ValidationTypeChanged(True, _fieldProperties)
                                WorkAreaManager.FormulaTabInsideDatabasesTab.Reset("String", False)
                            End If

                            If selectedAppConn Then
                                If Not DesignerUI.Dialogs.FieldPropertiesDialog._ignoreNotifications Then
                                    Dim newCase As String = ""
                                    Dim index As Integer
                                    ' SearchForElement returns -1 when the current case-conversion
                                    ' text is not in the list. In that case the permitted values
                                    ' are left untouched.
                                    index = TablePropertiesPage.SearchForElement(FieldProperties.caseConversionArrayList, _fieldProperties.CaseConversion.ToString)
                                    If index <> -1 Then
                                        updatedFieldValue = DirectCast(FieldProperties.caseConversionArrayList(index), System.Web.UI.WebControls.ListItem)
                                        ' newCase stays "" when CaseConversion is Nothing.
                                        ' Otherwise it takes the Value of the matching list item,
                                        ' and UpdateConstraintValueByCase applies that case to the
                                        ' permitted values.
                                        If Not IsNothing(_fieldProperties.CaseConversion) Then
                                            newCase = updatedFieldValue.Value
                                        End If
                                        DesignerUI.Dialogs.FieldPropertiesDialog.UpdateConstraintValueByCase(_fieldProperties.PermittedValues, newCase)
                                    End If
                                End If

                                ' allowBlanks holds the yes/no virtual-primary-key setting
                                ' converted to Boolean. The change handler fires only when it
                                ' differs from the value the dialog recorded before.
                                allowBlanks = DesignerUI.Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(CStr(_fieldProperties.VitualPrimaryKey))

                                If DesignerUI.Dialogs.FieldPropertiesDialog._previousVPKSet <> allowBlanks Then
                                    DesignerUI.Dialogs.FieldPropertiesDialog.VirtualPrimaryKey_CheckedChanged()
                                End If

                                ' TrimSpaces is handled the same way: its yes/no text is converted
                                ' and compared with the recorded previous value before the
                                ' dialog's handler is called.
                                TrimSpaces = DesignerUI.Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(_fieldProperties.TrimSpaces)
                                If DesignerUI.Dialogs.FieldPropertiesDialog._previousTrimSpacesSet <> TrimSpaces Then
                                    DesignerUI.Dialogs.FieldPropertiesDialog.TrimSpaces_CheckedChanged()
                                End If

                                ' ValidateProperties runs, with the old value, only when
                                ' Required_Changed returns False. When Required_Changed returns
                                ' True, selectedAppConn keeps its earlier result.
                                If Not TablePropertiesPage.Required_Changed(_fieldProperties) Then
                                    selectedAppConn = TablePropertiesPage.ValidateProperties(_fieldProperties, e.OldValue.ToString)
                                End If

                                If selectedAppConn Then
                                    ' This condition is for the  VFK when selected from a different table and added to this table. In this case the value of VFK will not change. hence it will show that all the properties are same.
                                    If Not e.ChangedItem.Label.Equals("Virtual foreign keys (VFK)") Then
                                        DesignerUI.Dialogs.FieldPropertiesDialog.SaveProperties(_fieldProperties)
                                    Else
                                        ' For the VFK row, a save happens only when the old and
                                        ' new text differ ignoring case. For example, "Orders.Id"
                                        ' changed to "orders.id" is not saved.
                                        If Not BaseClasses.Utils.StringUtils.InvariantLCase(e.OldValue.ToString).Equals(BaseClasses.Utils.StringUtils.InvariantLCase(e.ChangedItem.Value.ToString)) Then
                                            DesignerUI.Dialogs.FieldPropertiesDialog.SaveProperties(_fieldProperties)
                                            Try
                                                ' Rebuilds the field nodes under the parent table
                                                ' and then reselects the child at its old index, so
                                                ' the tree shows the new VFK. Any exception falls
                                                ' back to refreshing the whole database node.
                                                If MainForm.Instance.objTreeView.SelectedNode IsNot Nothing Then
                                                    Dim index1 As Integer
                                                    Dim tableNode As DesignerTreeNode
                                                    index1 = MainForm.Instance.objTreeView.SelectedNode.Index
                                                    tableNode = CType(MainForm.Instance.objTreeView.SelectedNode.Parent, DesignerTreeNode)
                                                    MainForm.Instance.objTreeView.SelectedNode = tableNode
                                                    MainForm.Instance.objTreeView.RefreshFieldNode(tableNode)
                                                    MainForm.Instance.objTreeView.SelectedNode = MainForm.Instance.objTreeView.SelectedNode.Nodes(index1)
                                                End If
                                            Catch
                                                MainForm.Instance.objTreeView.RefreshDatabaseNode(True, True)
                                            End Try
                                        End If
                                    End If
                                End If

                                ' Redraws the grid and the database formula tab's tree so that
                                ' values changed by the save steps above appear.
                                Me.SuspendLayout()

                                PropertyGrdiEx1.Refresh()

                                Me.ResumeLayout()

                                GalvaVik.Designer.DatabaseFormulaTabMethods._databaseFormulaTab.treeView.SuspendLayout()
                                GalvaVik.Designer.DatabaseFormulaTabMethods._databaseFormulaTab.treeView.Refresh()
                                GalvaVik.Designer.DatabaseFormulaTabMethods._databaseFormulaTab.treeView.ResumeLayout(False)

                            End If
                        End If

                    ElseIf originalDataSource.NodeType = GalvaVik.DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseTable Then
                    ElseIf originalDataSource.NodeType = GalvaVik.DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseView Then
                    ElseIf originalDataSource.NodeType = GalvaVik.DesignerUI.DesignerTreeNode.TreeNodeType.DatabaseQuery Then
                    End If
                End If
            ElseIf Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("TableProperties") Or Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("TablePropertiesWithQueryField") Then
                ' Any change to table properties runs all six update calls, whichever row was
                ' edited, and then refreshes the table properties page.
                TablePropertiesPage.pnlTableDisplayPage.IncludeInApplicationChanged()
                TablePropertiesPage.pnlTableDisplayPage.UpdatableChanged()
                TablePropertiesPage.pnlTableDisplayPage.UpdatePagingMethodChanged()
                TablePropertiesPage.pnlTableDisplayPage.UpdateFolderChanged()
                TablePropertiesPage.pnlTableDisplayPage.UpdateQSPathChanged()
                TablePropertiesPage.pnlTableDisplayPage.UpdateMenuChanged()

                WorkAreaManager.TablePropPage.RefreshContents()

            ElseIf Me.PropertyGrdiEx1.SelectedObject.GetType.Name.Equals("DatabaseProperties") Then

                Dim appConnList As Designer.DatabaseConnectionList
                ' Finds the application connection whose stored connection string equals the old
                ' value. If none matches, existsAlready stays False and nothing further is done.
                appConnList = Designer.WizardUtils.GetAppConnectionList
                connectionInfoAsArrayList = appConnList.GetArrayList

                Dim enumerator1 As IEnumerator
                enumerator1 = connectionInfoAsArrayList.GetEnumerator
                Dim existsAlready As Boolean = False

                While enumerator1.MoveNext
                    connectionInfo = CType(enumerator1.Current, BaseClasses.Configuration.DatabaseConnection)
                    If connectionInfo.ConnectionString.ToString.Equals(e.OldValue.ToString) Then
                        existsAlready = True
                        ' Builds a new DatabaseConnection from the match and fills it from the
                        ' edited string. The listed connection object itself is never assigned
                        ' here.
                        updatedConnectionInfo = New BaseClasses.Configuration.DatabaseConnection(connectionInfo)
                        Exit While
                    End If
                End While
                If existsAlready Then
                    ' The new string is split on ';' and each part is read by server type, with
                    ' the value taken after the first '='. For example, "Data
                    ' Source=srv1;Database=db1;User Id=u1;Password=p1" sets the server to "srv1",
                    ' the database to "db1", the user to "u1" and the password to "p1".
                    Dim conInfoArray() As String = _databaseProperties.ConnectionString.Split(";"c)
                    Dim conInfo As String = ""
                    Dim conInfoMsg As String = ""
                    For Each conInfo In conInfoArray
                        If (updatedConnectionInfo.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_SERVER) Or (updatedConnectionInfo.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MySql) Or (updatedConnectionInfo.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE) Then
                            ' "Data Source" is tested before "Database", so a part is matched by
                            ' the first name it contains.
                            If conInfo.Contains("Data Source") Then
                                updatedConnectionInfo.DatabaseServer = conInfo.Substring(conInfo.IndexOf("=") + 1)
                            ElseIf conInfo.Contains("Database") Then
                                ' An empty database name stops the loop and sets a message, so the
                                ' edit is rejected below.
                                If conInfo.Substring(conInfo.IndexOf("=") + 1).Trim.Equals("") Then
                                    conInfoMsg = "Please provide the database name."
                                    Exit For
                                Else
                                    updatedConnectionInfo.DatabaseName = conInfo.Substring(conInfo.IndexOf("=") + 1)
                                End If
                            ElseIf conInfo.Contains("Password") Then
                                updatedConnectionInfo.Password = conInfo.Substring(conInfo.IndexOf("=") + 1)
                            ElseIf conInfo.Contains("User Id") Then
                                updatedConnectionInfo.UserName = conInfo.Substring(conInfo.IndexOf("=") + 1)
                            End If
                        ElseIf (updatedConnectionInfo.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_ACCESS) Then
                            If conInfo.Contains("Data Source") Then
                                ' For Access, the whole Data Source value becomes the server and
                                ' the text after the last '\' becomes the database name. For
                                ' example, "Data Source=C:\data\app.mdb" gives the server
                                ' "C:\data\app.mdb" and the database "app.mdb".
                                If conInfo.Substring(conInfo.LastIndexOf("=") + 1).Trim.Equals("") Then
                                    conInfoMsg = "Data Source property cannot be left blank. Please provide value for Data Source."
                                    Exit For
                                Else
                                    updatedConnectionInfo.DatabaseServer = conInfo.Substring(conInfo.IndexOf("=") + 1)
                                    updatedConnectionInfo.DatabaseName = conInfo.Substring(conInfo.LastIndexOf("\") + 1)
                                End If
                            End If
                        ElseIf updatedConnectionInfo.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle Then
                            If conInfo.Contains("Data Source") Then
                                updatedConnectionInfo.DatabaseServer = conInfo.Substring(conInfo.IndexOf("=") + 1)
                            ElseIf conInfo.Contains("Database") Then
                                If conInfo.Substring(conInfo.IndexOf("=") + 1).Trim.Equals("") Then
                                    conInfoMsg = "Please provide the database name."
                                    Exit For
                                Else
                                    updatedConnectionInfo.DatabaseName = conInfo.Substring(conInfo.IndexOf("=") + 1)
                                End If
                            ElseIf conInfo.Contains("Password") Then
                                updatedConnectionInfo.Password = conInfo.Substring(conInfo.IndexOf("=") + 1)
                            ElseIf conInfo.Contains("User Id") Then
                                updatedConnectionInfo.UserName = conInfo.Substring(conInfo.IndexOf("=") + 1)
                            ElseIf conInfo.Contains("Port") Then
                                updatedConnectionInfo.Port = conInfo.Substring(conInfo.IndexOf("=") + 1)
                            End If
                        End If
                    Next
                    ' A validation message shows an error and puts the old connection string back.
                    ' No verification or web.config write follows.
                    If Not conInfoMsg.Trim.Equals("") Then
                        MessageBox.Show(conInfoMsg, "Data source not provided", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        _databaseProperties.ConnectionString = e.OldValue.ToString
                    Else

                        updatedConnectionInfo.ConnectionString = _databaseProperties.ConnectionString
                        Dim messageToUser As String = ""

                        ' The connection is tested with the new string. On success it is saved
                        ' straight away. On failure the user chooses between saving anyway and
                        ' reverting.
                        Dim success As Boolean = Designer.SchemaLookup.VerifyConnection(updatedConnectionInfo, messageToUser, True, False)
                        Dim schemaMgr As GalvaVik.Designer.SchemaManagement.SchemaManager
                        schemaMgr = Designer.SchemaManagement.Common.SchemaMgr

                        If success Then
                            Dim webConfig As New GalvaVik.Designer.WebConfigSettings(False)
                            Dim connectionStrings As System.Configuration.ConnectionStringSettingsCollection
                            connectionStrings = GalvaVik.Designer.WebConfigSettings.ConnectionStrings.ConnectionStrings
                            Dim connObj As System.Configuration.ConnectionStringSettings

                            ' Updates only the first web.config connection entry whose trimmed
                            ' name equals the trimmed Tag of the selected tree node. Then the file
                            ' is written, table naming is restarted, the schema is marked for
                            ' refresh and the tree root is reloaded.
                            For Each connObj In connectionStrings
                                If connObj.Name.Trim.Equals(originalDataSource.Tag.ToString.Trim) Then
                                    connObj.ConnectionString = _databaseProperties.ConnectionString
                                    Exit For
                                End If
                            Next
                            Designer.WebConfigSettings.UpdateWebConfig()

                            Designer.TableNamingManager.Restart()

                            schemaMgr.IsNeedsRefresh = True
                            MainForm.Instance.objTreeView.RefreshRoot("", True)
                        Else
                            ' Answering Yes saves exactly as on success. Answering No restores the
                            ' old connection string.
                            If MessageBox.Show("Connection cannot be made to the database. Do you still want to save the changes in web.config?", "Connection cannot be made", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                                Dim webConfig As New GalvaVik.Designer.WebConfigSettings(False)
                                Dim connectionStrings As System.Configuration.ConnectionStringSettingsCollection
                                connectionStrings = GalvaVik.Designer.WebConfigSettings.ConnectionStrings.ConnectionStrings
                                Dim connObj As System.Configuration.ConnectionStringSettings

                                For Each connObj In connectionStrings
                                    If connObj.Name.Trim.Equals(originalDataSource.Tag.ToString.Trim) Then
                                        connObj.ConnectionString = _databaseProperties.ConnectionString
                                        Exit For
                                    End If
                                Next
                                Designer.WebConfigSettings.UpdateWebConfig()

                                Designer.TableNamingManager.Restart()

                                schemaMgr.IsNeedsRefresh = True
                                MainForm.Instance.objTreeView.RefreshRoot("", True)

                            Else
                                _databaseProperties.ConnectionString = e.OldValue.ToString
                            End If
                        End If
                        ' Runs after either outcome of the connection test, but not when the
                        ' string was rejected for a missing value.
                        EditMenuHandler.Refresh()
                    End If
                End If
            End If
        End If
    End Sub

End Class
End Namespace
