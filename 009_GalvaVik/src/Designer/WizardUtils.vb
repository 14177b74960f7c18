' Shared helpers for the designer's wizards covering disk checks, worker-account names, template
' lists, connection and column lookups, and message boxes. The column lookups turn a table
' definition into OptionValuePair entries of column type and name, and name virtual-table columns
' differently from ordinary ones. ShowErrors and ShowInfo pass their dialogs to the main form's
' thread through Control.Invoke with the matching delegates, while ShowError and ShowConfirm show
' their boxes on the calling thread. No state is kept between calls, and connection lists are
' built fresh each time.
Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports System.IO
Imports GalvaVik.Designer.ApplicationFunctions
Imports GalvaVik.Designer.SchemaManagement

Namespace Designer

    Friend Class WizardUtils

        Friend Const dashes As String = "--------------------------------------------------------------------"

        ''' <summary>
        ''' Accepts a drive letter and colon followed by any number of backslash-led segments that
        ''' contain none of \ / : * ? " &lt; &gt; |. For example, "C:", "C:\Temp\Out" and "C:\Temp\"
        ''' match, but "C:/Temp" and "Temp\Out" do not.
        ''' </summary>
        Friend Const DirectoryRegexpPattern As String = "^[a-zA-Z][:]([\\][^\\/\:\*\?\""\<\>\|]*){0,}$"

        Friend Const USE_WINDOWS_AUTHENTICATION As String = "WindowsAuthentication"
        Friend Const USE_SQLSERVER_AUTHENTICATION As String = "SQLServerAuthentication"

        ' Best to call Test permissions before changing anything on disk!
        Friend Shared Function TestDirectoryPermissions(ByVal dirPath As String) As Boolean
            Try
                ' Probes write access by creating and removing a fixed-name subdirectory under
                ' dirPath, so that nothing else on disk is touched.
                Dim scrDir As String = dirPath & "\_DesignerTempTestDir_"
                ' If the probe directory already exists, CreateDirectory leaves it in place
                ' without failing.
                System.IO.Directory.CreateDirectory(scrDir)
                If System.IO.Directory.Exists(scrDir) Then
                    ' Delete is not recursive, so a leftover probe directory that has contents
                    ' throws here and the method returns False through the Catch block.
                    System.IO.Directory.Delete(scrDir)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Any failure from creating or deleting the probe directory is reported as an
                ' internal error, and the caller only sees False.
                StatusMessage.Show(StatusMessage.MessageLevel.InternalError, "Failed to create temporary directoy. " & ex.Message, StatusMessage.MessagePriority.Normal, False)
                Return False
            End Try
        End Function

        Friend Shared Function IsIIS50() As Boolean
            Return False
        End Function

        Friend Shared Function IsIIS60() As Boolean
            Return False
        End Function

        Friend Shared Function IsIIS51() As Boolean
            Return False
        End Function

        Friend Shared Function GetAspnetAccount() As String
            ' IsIIS60 returns False, so this method returns "aspnet".
            If IsIIS60() Then
                Return "NETWORK SERVICE"
            Else
                Return "aspnet"
            End If
        End Function

        Friend Shared Function GetAspnetAccountFull() As String
            ' IsIIS60 returns False, so this method returns "aspnet_wp".
            If IsIIS60() Then
                Return "NETWORK SERVICE"
            Else
                Return "aspnet_wp"
            End If
        End Function

        Friend Shared Sub InitializeTemplateList(ByRef templateListCtl As System.Windows.Forms.ListBox, ByVal themeName As String, ByVal pageType As String)
            ' The list is rebuilt from scratch on each call, so earlier entries never survive a
            ' theme or page-type change.
            templateListCtl.Items.Clear()

            Dim templates() As PanelTemplate = PanelTemplateManager.GetTemplatesByTheme(themeName)
            Dim template As PanelTemplate
            For Each template In templates
                If template.PanelType = pageType Then
                    ' Each entry is a web ListItem whose text is the template file name and whose
                    ' value is its path, so callers read the path back from the selected item.
                    templateListCtl.Items.Add(New System.Web.UI.WebControls.ListItem(template.FileName, template.FilePath))
                End If
            Next

            ' A lone matching template is preselected, both on the item itself and on the ListBox,
            ' so the wizard can proceed without a click. With zero or several matches, nothing is
            ' selected.
            If templateListCtl.Items.Count = 1 Then
                templateListCtl.Items(0).Selected = True
                templateListCtl.SelectedIndex = 0
            End If

        End Sub

        Friend Shared Function GetDBConnectionObject(ByVal connectionName As String) As DatabaseConnection
            ' A new connection list is built on every lookup, so the result reflects whatever that
            ' constructor loads at call time.
            Dim applicationConnections As New DatabaseConnectionList
            Return applicationConnections.Item(connectionName)
        End Function

        Friend Shared Function GetFieldNamesAndTypes(ByVal tableDefinition As XmlTableDefinition) As ArrayList
            Dim node As System.Xml.XmlNode
            Dim field As String = ""
            Dim fieldNames As New ArrayList
            Dim col As Integer = 0
            Dim num As Integer
            Dim tableDef As Definition
            Dim isVirtualTable As Boolean = False
            Dim displayName, [alias] As String

            ' A Nothing definition yields an empty list rather than an error.
            If Not IsNothing(tableDefinition) Then

                tableDef = tableDefinition.Definition
                col = 0
                ' This comparison is exact, whereas the string overload below compares table types
                ' case-insensitively.
                If tableDef.GetTableType() = Definition.TABLETYPES.VIRTUAL.ToString() Then
                    isVirtualTable = True
                End If


                For Each node In tableDef.ColumnDefinition.ChildNodes
                    ' Columns are read by their ColumnNum attribute and not by position. A missing
                    ' or non-numeric attribute makes CInt throw.
                    num = CInt(node.Attributes("ColumnNum").Value)
                    displayName = tableDef.GetValue(num, Definition.columnTags.DISPLAY_NAME)
                    [alias] = tableDef.GetValue(num, Definition.columnTags.TABLE_ALIAS_NAME)

                    If isVirtualTable Then    ' virtual table case. Append alias name in type name
                        ' For virtual tables the name is qualified with the table alias, so column
                        ' Total under alias o becomes "o.Total". This keeps columns drawn from
                        ' different tables distinct.
                        fieldNames.Add(New OptionValuePair(tableDef.GetValue(num, Definition.columnTags.TYPE), [alias] + "." + displayName))
                    Else
                        fieldNames.Add(New OptionValuePair(tableDef.GetValue(num, Definition.columnTags.TYPE), displayName))
                    End If

                    col += 1
                Next
            End If

            Return fieldNames
        End Function

        Friend Shared Function GetFieldNamesAndTypes(ByVal tableName As String) As ArrayList
            Dim field As String = ""
            Dim fieldNames As New ArrayList
            Dim isVirtualTable As Boolean = False

            ' An empty table name returns an empty list without looking up any table data.
            If Not tableName = "" Then
                Dim tableDefinition As XmlTableDefinition = GetTableData(tableName, False)

                Dim column As ColumnDefinition
                ' Both sides are upper-cased invariantly, so "Virtual" and "VIRTUAL" both count as
                ' a virtual table.
                If BaseClasses.Utils.StringUtils.InvariantUCase(tableDefinition.GetTableType()) = BaseClasses.Utils.StringUtils.InvariantUCase(Definition.TABLETYPES.VIRTUAL.ToString()) Then
                    isVirtualTable = True
                End If
                For Each column In tableDefinition.GetColumns
                    If isVirtualTable Then    ' virtual table case. Append alias name in type name
                        ' Virtual-table columns use UniqueName and all others use DisplayName.
                        ' Each pair holds the type first and the name second, as in the overload
                        ' above.
                        fieldNames.Add(New OptionValuePair(column.Type, column.UniqueName))
                    Else
                        fieldNames.Add(New OptionValuePair(column.Type, column.DisplayName))
                    End If
                Next
            End If

            Return fieldNames
        End Function

        Friend Shared Function IsMultipleDatabaseSupported() As Boolean
            Return LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultipleDB)
        End Function

        Friend Shared Function GetAppConnectionList() As DatabaseConnectionList
            Return New DatabaseConnectionList
        End Function

        Friend Shared Function GetAppConnectionList(ByVal xmldoc As String) As DatabaseConnectionList
            Return New DatabaseConnectionList(xmldoc)
        End Function

        ''' <summary>
        ''' Signatures match ShowErrorsByMainThread and ShowInfoByMainThread so that Control.Invoke
        ''' can call them with an Object array of the same three arguments.
        ''' </summary>
        Delegate Sub ShowListOfMsgDelegate(ByVal owner As System.Windows.Forms.Control, _
                            ByVal title As String, ByVal errors As ArrayList)

        Delegate Sub ShowMsgDelegate(ByVal owner As System.Windows.Forms.Control, _
                   ByVal title As String, ByVal err As String)


        Friend Shared Sub ShowErrors(ByVal owner As System.Windows.Forms.Control, _
                    ByVal title As String, ByVal errors As ArrayList)

            Dim callback As ShowListOfMsgDelegate = New ShowListOfMsgDelegate(AddressOf ShowErrorsByMainThread)
            ' Control.Invoke runs the callback on the main form's UI thread and blocks the caller
            ' until the message box is closed. It needs MainForm.Instance to be set.
            DesignerUI.Main.MainForm.Instance.Invoke(callback, New Object() {owner, title, errors})
        End Sub

        Friend Shared Sub ShowErrorsByMainThread(ByVal owner As System.Windows.Forms.Control, _
                    ByVal title As String, ByVal errors As ArrayList)

            ' The header comes first, then each error on its own line. If errors is Nothing, only
            ' the header is shown.
            Dim errStr As String = "The following errors occurred:"
            Dim err As String
            If Not (errors Is Nothing) Then
                For Each err In errors
                    errStr += ControlChars.NewLine + err
                Next
            End If
            ' Without an owner the box is unparented, and with one it is modal to that control's
            ' window.
            If owner Is Nothing Then
                Windows.Forms.MessageBox.Show(errStr, title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Else
                Windows.Forms.MessageBox.Show(owner, errStr, title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        End Sub

        Friend Shared Sub ShowError(ByVal owner As System.Windows.Forms.Control, _
                     ByVal title As String, ByVal errorStr As String)
            ' This method does not marshal through the main form, so it shows the box on whichever
            ' thread calls it.
            If owner Is Nothing Then
                Windows.Forms.MessageBox.Show(errorStr, title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Else
                Windows.Forms.MessageBox.Show(owner, errorStr, title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        End Sub

        Friend Shared Sub ShowInfo(ByVal owner As System.Windows.Forms.Control, _
                     ByVal title As String, ByVal infoStr As String)
            Dim callback As ShowMsgDelegate = New ShowMsgDelegate(AddressOf ShowInfoByMainThread)
            DesignerUI.Main.MainForm.Instance.Invoke(callback, New Object() {owner, title, infoStr})
        End Sub

        Private Shared Sub ShowInfoByMainThread(ByVal owner As System.Windows.Forms.Control, _
                     ByVal title As String, ByVal infoStr As String)
            If owner Is Nothing Then
                Windows.Forms.MessageBox.Show(infoStr, title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Else
                Windows.Forms.MessageBox.Show(owner, infoStr, title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            End If
        End Sub

        Friend Shared Function ShowConfirm(ByVal owner As System.Windows.Forms.Control, _
                                    ByVal title As String, ByVal errStr As String) As Boolean
            Dim result As Windows.Forms.DialogResult
            If owner Is Nothing Then
                ' The default button is No (Button2), so pressing Enter declines.
                result = Windows.Forms.MessageBox.Show(errStr, title, Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button2)
            Else
                result = Windows.Forms.MessageBox.Show(owner, errStr, title, Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Warning, Windows.Forms.MessageBoxDefaultButton.Button2)
            End If
            ' The function returns True only for an explicit Yes.
            Return result = Windows.Forms.DialogResult.Yes
        End Function

    End Class

End Namespace
