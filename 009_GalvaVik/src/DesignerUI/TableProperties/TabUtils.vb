' Helpers for the table-properties tabs of the designer. They find controls and column definitions
' by name, build one row control per column on a panel through a caller-supplied factory, mark
' rows whose database schema differs, gather foreign key details, and test or perform the linking
' of a database table into the application. The linking methods capture schema manager status
' reports in shared fields (ErrorMessages, _isLinkable, _errorMessage). They do this by setting
' ReportStatusProc before ScanTables and clearing it afterwards, so the callback must be
' installed, the scan run and the fields read in that order within one call. InitializeRows
' depends on FindColumn to pair each schema column with its database counterpart.
#Region "Imports statements"

Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports Tabl = GalvaVik.Designer.SchemaManagement

#End Region

Namespace DesignerUI.TableProperties

	Friend Class TabUtils
#Region "Entity's properties"

		''' <summary>
		''' Shared by every caller of TabUtils; the property only stores and returns it.
		''' </summary>
		Private Shared _initialLoading As Boolean

		Friend Shared Property InitialLoading() As Boolean
			Get
				Return _initialLoading
			End Get
			Set(ByVal value As Boolean)
				_initialLoading = value
			End Set
		End Property
#End Region

#Region "Resource Class"

#Region "Assembly"

		''' <summary>
		''' Walks only the direct children of the collection in order and returns the first whose
		''' Name equals name; nested controls are not searched, and Nothing comes back when nothing
		''' matches.
		''' </summary>
		Friend Shared Function FindControl(ByRef controls As Control.ControlCollection, name As String) As Control
			Dim e As IEnumerator
			Dim index As Integer = 0
			e = controls.GetEnumerator()
			While e.MoveNext
				Dim _control As Control = CType(e.Current, Control)
				If _control.Name = name Then
					Return _control
				End If
				index = index + 1
			End While
			Return Nothing

		End Function


		''' <summary>
		''' Matches on UniqueName only, unlike FindColumn, and returns an empty string when nothing
		''' matches, so a missing column looks the same as one whose display name is empty.
		''' </summary>
		Friend Shared Function DisplayNameFromUniqueName(columns As Tabl.ColumnDefinition(), columnUniqueName As String) As String

			Dim column As Tabl.ColumnDefinition
			For Each column In columns
				If column.UniqueName = columnUniqueName Then
					Return column.DisplayName
				End If
			Next

			Return ""

		End Function
		''' <summary>
		''' Two passes, so an exact UniqueName match beats any DisplayName match even when the
		''' latter comes earlier. For example, with columns A (unique "x", display "y") and B
		''' (unique "y"), the key "y" returns B. Nothing comes back when neither pass matches.
		''' </summary>
		Friend Shared Function FindColumn(columns As Tabl.ColumnDefinition(), columnUniqueName As String) As Tabl.ColumnDefinition

			Dim column As Tabl.ColumnDefinition
			For Each column In columns
				If column.UniqueName = columnUniqueName Then
					Return column
				End If
			Next

			For Each column In columns
				If column.DisplayName = columnUniqueName Then
					Return column
				End If
			Next

			Return Nothing

		End Function

		''' <summary>
		''' An empty result means nothing changes, so callers can skip it; ("Size", "10", "20")
		''' gives "Size will change from '10' to '20'".
		''' </summary>
		Friend Shared Function RelinkDescription(columnName As String, currentValue As String, newValue As String) As String

			If currentValue = newValue Then
				Return ""
			Else
				Return columnName & " will change from '" & currentValue & "' to '" & newValue & "'"
			End If
		End Function
#End Region

#Region "Panel on Page"
		''' <summary>
		''' Factory signature that InitializeRows calls once per row. keysInfo is ByRef, so a
		''' factory that replaces the list hands the replacement to later rows and back to
		''' InitializeRows' caller.
		''' </summary>
		Friend Delegate Function InitializeRowCallbackType(scmgr As Tabl.SchemaManager, tableInfo As Tabl.TableSchemaManager, column As Tabl.ColumnDefinition, columnInDatabase As Tabl.ColumnDefinition, columnAction As Tabl.ColumnSchemaChanges.MigrationAction, ByRef keysInfo As ArrayList) As UserControl

		'''''''''''''''
		' Methods for global actions on a panel of a tab
		'''''''''''''''
		' 		panel		- 	panel that to be filled with rows
		'		tableInfo	-	table to be shown
		'       rowAction - the callback function to create an instance of the row smart control
		'		keysInfo	-	?
		'
		Friend Shared Function InitializeRows(ByRef panel As Panel, scmgr As Tabl.SchemaManager, tableInfo As Tabl.TableSchemaManager, allocationCallBack As InitializeRowCallbackType, Optional ByRef keysInfo As ArrayList = Nothing) As ArrayList

			' A fixed minimum width makes the panel scroll sideways instead of squeezing rows; a
			' height of 0 sets no minimum height.
			panel.AutoScrollMinSize = New System.Drawing.Size(600, 0)

			' Loop through the columns and create front-end for each one.
			'
			Dim tabSchema As Tabl.XmlTableDefinition = tableInfo.TableDefintionAccordingToSchema
			Dim tableInDB As Tabl.XmlTableDefinition = tableInfo.TableDefinitionInDatabase
			Dim allocatedRows As New ArrayList()
			Dim columnsInSchema As Tabl.ColumnDefinition() = tabSchema.GetColumns
			Dim columnInSchema As Tabl.ColumnDefinition = Nothing
			Dim columnsInDatabase As Tabl.ColumnDefinition() = tableInDB.GetColumns
			Dim columnInDatabase As Tabl.ColumnDefinition = Nothing

			' Tab indexes count down from the sum of both column counts, one per row added. With 3
			' schema columns and 2 database columns the schema rows get 5, 4 and 3, and any
			' database-only rows continue from 2.
			Dim tabIndex As Integer = columnsInSchema.Length + columnsInDatabase.Length

			'Determine the number of columns that were deleted in the database
			Dim DeletedColumnsCount As Integer = 0
			' Counts database columns that FindColumn cannot match in the schema.
			Dim index As Integer = columnsInDatabase.Length - 1
			While index >= 0
				columnInDatabase = columnsInDatabase(index)

				columnInSchema = FindColumn(columnsInSchema, columnInDatabase.UniqueName)

				If IsNothing(columnInSchema) = True Then
					DeletedColumnsCount = DeletedColumnsCount + 1
				End If
				index -= 1
			End While

			' Arrays are walked from last to first. Under DockStyle.Top the control added most
			' recently takes the top edge, so the rows end up on screen in array order.
			index = columnsInSchema.Length - 1
			While index >= 0
				columnInSchema = columnsInSchema(index)
				' FindColumn also falls back to DisplayName, so a database column whose display
				' name equals this unique name is paired as well.
				columnInDatabase = FindColumn(columnsInDatabase, columnInSchema.UniqueName)
				If IsNothing(columnInDatabase) Then
					'Column deleted in the database
					columnInDatabase = columnInSchema 'Passing columnInSchema as a dummy.  When a column is marked as deleted, columnInDatabase is not used.
				End If

				Dim rowControl As UserControl

				' The migration action is taken from tableInfo for the schema column; scmgr and
				' keysInfo are passed through as received.
				rowControl = allocationCallBack(scmgr, tableInfo, columnInSchema, columnInDatabase, tableInfo.GetColumnAction(columnInSchema), keysInfo)

				rowControl.Dock = DockStyle.Top
				rowControl.TabIndex = tabIndex
				tabIndex -= 1
				' Naming the row after the column's UniqueName lets FindControl(panel.Controls,
				' uniqueName) retrieve it later.
				rowControl.Name = columnInSchema.UniqueName
				panel.Controls.Add(rowControl)

				allocatedRows.Add(rowControl)

				index -= 1
			End While

			' Second pass: rows only for database columns with no schema counterpart, with the
			' database column passed as both arguments. Because they are added after every schema
			' row, Top docking places them above the schema rows, and they take the lowest tab
			' indexes.
			index = columnsInDatabase.Length - 1
			While index >= 0
				columnInDatabase = columnsInDatabase(index)
				columnInSchema = FindColumn(columnsInSchema, columnInDatabase.UniqueName)
				If IsNothing(columnInSchema) Then
					columnInSchema = columnInDatabase
					Dim rowControl As UserControl
					rowControl = allocationCallBack(scmgr, tableInfo, columnInSchema, columnInDatabase, tableInfo.GetColumnAction(columnInSchema), keysInfo)

					rowControl.Dock = DockStyle.Top
					rowControl.TabIndex = tabIndex
					tabIndex -= 1
					rowControl.Name = columnInSchema.UniqueName
					panel.Controls.Add(rowControl)

					allocatedRows.Add(rowControl)
				End If

				index -= 1
			End While

			' Rows come back in the order they were added, which is the reverse of array order,
			' schema rows first; each is also in panel.Controls.
			Return allocatedRows
		End Function

#End Region

#Region "Schema Changes"

		''' <summary>
		''' Each mark creates its own Container to own the ToolTip. Disposing the picture disposes
		''' that container, which ties the tooltip's lifetime to the picture it describes.
		''' </summary>
		Private Shared Sub MarkColumnAsDeleted(ByRef picture As PictureBox)
			picture.BackgroundImage = MainForm.LoadImageResource("toolbar_relink_tables.gif")
			Dim container As System.ComponentModel.Container = New System.ComponentModel.Container
			Dim theToolTip As New ToolTip(container)
			theToolTip.SetToolTip(picture, "Field was deleted in the database.  To remove this field to your application, select Databases, Accept Changes for Selected Table")
			' The lambda captures this call's container, so each picture disposes only the
			' container made for it.
			AddHandler picture.Disposed, Sub(sender As Object, e As System.EventArgs) container.Dispose()

		End Sub

		Private Shared Sub MarkColumnAsInserted(ByRef picture As PictureBox)
			picture.BackgroundImage = MainForm.LoadImageResource("toolbar_relink_tables.gif")
			Dim container As System.ComponentModel.Container = New System.ComponentModel.Container
			Dim theToolTip As New ToolTip(container)
			theToolTip.SetToolTip(picture, "Field was inserted in the database.  To add this field to your application, select Databases, Accept Changes for Selected Table")
			AddHandler picture.Disposed, Sub(sender As Object, e As System.EventArgs) container.Dispose()

		End Sub


		Private Shared Sub MarkColumnAsChanged(ByRef picture As PictureBox)
			picture.BackgroundImage = MainForm.LoadImageResource("toolbar_relink_tables.gif")
			Dim container As System.ComponentModel.Container = New System.ComponentModel.Container
			Dim theToolTip As New ToolTip(container)
			theToolTip.SetToolTip(picture, "Field's schema was changed in the database.  To add this field to your application, select Databases, Accept Changes for Selected Table")
			AddHandler picture.Disposed, Sub(sender As Object, e As System.EventArgs) container.Dispose()

		End Sub

		''' <summary>
		''' Add and Rename share the inserted mark. Any other action leaves the picture's image and
		''' tooltips as they were.
		''' </summary>
		Friend Shared Sub MarkColumn(columnState As Tabl.ColumnSchemaChanges.MigrationAction, ByRef picture As PictureBox)

			Select Case columnState
				Case Tabl.ColumnSchemaChanges.MigrationAction.Delete
					MarkColumnAsDeleted(picture)
				Case Tabl.ColumnSchemaChanges.MigrationAction.Add, Tabl.ColumnSchemaChanges.MigrationAction.Rename
					MarkColumnAsInserted(picture)
				Case Tabl.ColumnSchemaChanges.MigrationAction.Change
					MarkColumnAsChanged(picture)

				Case Else

			End Select
		End Sub
#End Region

#Region "Help"
		''' <summary>
		''' Setting Parent places the 16x16 tip inside panel, so callers need not add it themselves.
		''' y defaults to 22, and the tab index is always 34.
		''' </summary>
		Friend Shared Function AddInfotip(ByVal infoText As String, ByRef panel As Panel, xPosition As Integer, Optional ByVal yPosition As Integer = 22) As InfoTip
			Dim infoTip As New InfoTip
			infoTip.Parent = panel
			infoTip.InfoText = infoText
			infoTip.Location = New Point(xPosition, yPosition)
			infoTip.Size = New Size(16, 16)
			infoTip.TabIndex = 34
			Return infoTip
		End Function
#End Region

#End Region

#Region "Changed Data Handler"
		Friend Shared Sub DataWasChanged()
		End Sub
#End Region

#Region "Foreign Keys Tab Misc Code"
		''' <summary>
		''' One foreign key grouped by name: its child table, parent table and owner, the connection
		''' that holds the parent, and the field pairs stored as FKFieldInfo items in
		''' TargetUniqueFieldNames.
		''' </summary>
		Friend Class FKInfo
			Friend KeyName As String = ""
			Friend TableName As String = ""
			Friend TargetTableName As String = ""
			Friend TargetTableOwner As String = ""
			Friend TargetUniqueFieldNames As ArrayList = New ArrayList
			Friend DisplayAs As String = ""
			Friend ConnectionName As String = ""
			Friend [Virtual] As Boolean = True
		End Class

		''' <summary>
		''' Pairs a child field name with its parent field name; instances sort by UniqueFieldName.
		''' </summary>
		Public Class FKFieldInfo : Implements System.IComparable
			Friend UniqueFieldName As String
			Friend TargetUniqueFieldName As String
			Friend Preexisting As Boolean
			Friend [Delete] As Boolean
			Friend Sub New(ByVal uniqueFieldName As String, ByVal targetUniqueFieldName As String, ByVal preexisting As Boolean)
				MyClass.UniqueFieldName = uniqueFieldName
				MyClass.TargetUniqueFieldName = targetUniqueFieldName
				MyClass.Preexisting = preexisting
				MyClass.Delete = False
			End Sub

			Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
				' Only an object of exactly this runtime type is compared by name, using
				' culture-sensitive String.CompareTo. Any other type gets 1, which places this
				' instance after it.
				If obj.GetType Is Me.GetType Then
					Dim fieldInfo As FKFieldInfo = CType(obj, FKFieldInfo)
					Return MyClass.UniqueFieldName.CompareTo(fieldInfo.UniqueFieldName)
				Else
					' put objects of wrong type at the end of the collection.
					'
					Return 1
				End If
			End Function

			''' <summary>
			''' Chosen when the argument is statically typed as FKFieldInfo. It gives the same name
			''' ordering without the type check.
			''' </summary>
			Public Function CompareTo(ByVal obj As FKFieldInfo) As Integer
				Return MyClass.UniqueFieldName.CompareTo(obj.UniqueFieldName)
			End Function
		End Class


		''' <summary>
		''' Linear search by KeyName. The first match wins and Nothing comes back if none matches.
		''' </summary>
		Private Shared Function FindFKInfo(ByVal FKInfoArray As ArrayList, ByVal name As String) As FKInfo
			Dim FKInfoArrayEnumerator As IEnumerator = FKInfoArray.GetEnumerator

			While FKInfoArrayEnumerator.MoveNext
				If name = CType(FKInfoArrayEnumerator.Current, FKInfo).KeyName Then
					Return CType(FKInfoArrayEnumerator.Current, FKInfo)
				End If
			End While

			Return Nothing
		End Function


		''' <summary>
		''' Produces one FKInfo per distinct key name, in the order first seen. Keys that share a
		''' name merge into one entry, with their columns appended in the order they are met.
		''' </summary>
		Friend Shared Function GetForeignKeyInfo(ByVal schema As Tabl.XmlTableDefinition) As ArrayList
			Dim FKInfoArray As ArrayList = New ArrayList

			Dim FK As Tabl.ForeignKey
			Dim FKs As Tabl.ForeignKey() = CType(schema.GetForeignKeys(False, Tabl.ForeignKey.ForeignKeyType.Explicit).ToArray(GetType(Tabl.ForeignKey)), Tabl.ForeignKey()) 'Get only explicit FKs, don't include drops.
			Dim keyInfo As FKInfo

			Dim FKCol As Tabl.ForeignKeyColumn
			Dim FKCols As Tabl.ForeignKeyColumn()
			Dim connectionName As String

			For Each FK In FKs
				keyInfo = FindFKInfo(FKInfoArray, FK.Name)
				If IsNothing(keyInfo) Then
					keyInfo = New FKInfo
					With keyInfo
						.KeyName = FK.Name
						.TableName = FK.ChildTable.TableName
						' Virtual is True only for implicit keys, which overrides the field's
						' default of True.
						.Virtual = (FK.Type = Tabl.ForeignKey.ForeignKeyType.Implicit)
						.DisplayAs = ""
						.TargetTableName = FK.ParentTable
						.TargetTableOwner = FK.ParentTableOwner

						Dim schemaManager As Tabl.SchemaManager = Tabl.Common.SchemaMgr
						' The connection defaults to the table's own and is replaced by the first
						' linked table whose name and owner both match the parent after invariant
						' upper-casing; a parent "orders" owned by "dbo" matches a linked "ORDERS"
						' owned by "DBO".
						connectionName = schema.ConnectionName
						Dim foreignTable As Tabl.XmlTableDefinition
						For Each foreignTable In schemaManager.GetCurrentlyLinkedTableDefinitions(False)
							If (StringUtils.InvariantUCase(foreignTable.TableName).Equals(StringUtils.InvariantUCase(FK.ParentTable))) And (StringUtils.InvariantUCase(foreignTable.Owner).Equals(StringUtils.InvariantUCase(FK.ParentTableOwner))) Then
								connectionName = foreignTable.ConnectionName
								Exit For
							End If
						Next

						.ConnectionName = connectionName
						' Replaces the field's initial list for new entries; the capacity of 4 is
						' only a starting size.
						.TargetUniqueFieldNames = New ArrayList(4)
					End With
					FKInfoArray.Add(keyInfo)
				End If

				FKCols = CType(FK.Columns.ToArray(GetType(Tabl.ForeignKeyColumn)), Tabl.ForeignKeyColumn())
				For Each FKCol In FKCols
					' DisplayAs is taken from the first column that has a non-empty value,
					' searched across every key merged under this name.
					If keyInfo.DisplayAs = "" Then
						keyInfo.DisplayAs = FKCol.DisplayAs
					End If
					' Each column adds a child-to-parent name pair with Preexisting set to True
					' and Delete set to False.
					keyInfo.TargetUniqueFieldNames.Add(New FKFieldInfo(FKCol.Name, FKCol.ParentName, True))
				Next
			Next

			Return FKInfoArray
		End Function
#End Region

#Region "Table and Field Actions"

		''' <summary>
		''' Any type not listed falls out of the Select, and the String function then returns
		''' Nothing.
		''' </summary>
		Friend Shared Function MapTableType(ByVal type As Definition.TABLETYPES) As String
			Select Case type
				Case Definition.TABLETYPES.GENERIC, Definition.TABLETYPES.USER
					Return "Table"
				Case Definition.TABLETYPES.VIEW, Definition.TABLETYPES.USERVIEW
					Return "View"
				Case Definition.TABLETYPES.VIRTUAL
					Return "Custom Query"
			End Select
		End Function

		''' <summary>
		''' Sets the picture's Image by table type; a type not listed leaves the picture unchanged.
		''' </summary>
		Friend Shared Function MapTypeImage(ByVal type As Definition.TABLETYPES, ByRef thePicture As PictureBox) As String
			Select Case type
				Case Definition.TABLETYPES.GENERIC, Definition.TABLETYPES.USER
					thePicture.Image = Main.MainForm.LoadImageResource("table_normal.gif")
				Case Definition.TABLETYPES.VIEW, Definition.TABLETYPES.USERVIEW
					thePicture.Image = Main.MainForm.LoadImageResource("view_normal.gif")
				Case Definition.TABLETYPES.VIRTUAL
					thePicture.Image = Main.MainForm.LoadImageResource("query.gif")
			End Select
		End Function

		Private Shared Sub DisplayMessage(ByVal Message As String, ByVal MessageType As Tabl.StatusMessage.MessageType)
			'clean up output and hide the panel
			'
			If Message.IndexOf("Created table binding file") = 0 Or Message.IndexOf("Scanned ") = 0 Or Message.IndexOf("Searched ") = 0 Or Message.IndexOf("Read ") = 0 Then
				Return
			End If

			' Clears the output area, then docks it into view and focuses it, so only the latest
			' message is visible.
			With Main.MainForm.Instance
				With .objOutputArea
					.Clear()
				End With
				.objOutputAreaDockingManager.ShowContent(.objOutputAreaContent)
				.objOutputArea.Focus()
			End With

			Dim level As StatusMessage.MessageLevel
			Dim priority As StatusMessage.MessagePriority = StatusMessage.MessagePriority.Normal
			level = StatusMessage.MessageLevel.Success
			' A MessageType not listed keeps the Success level set above; priority is always
			' Normal.
			Select Case MessageType
				Case Tabl.StatusMessage.MessageType.Information
					level = StatusMessage.MessageLevel.Success
				Case Tabl.StatusMessage.MessageType.Warning
					level = StatusMessage.MessageLevel.Warning
				Case Tabl.StatusMessage.MessageType.InternalError
					level = StatusMessage.MessageLevel.InternalError
			End Select

			StatusMessage.Show(level, Message, priority, False)
		End Sub

		''' <summary>
		''' Keeps internal errors only, dropping warnings and information. LinkTable creates
		''' ErrorMessages before installing this callback and checks its count after ScanTables.
		''' </summary>
		Private Shared Sub ReportStatus(ByVal message As Tabl.StatusMessage)
			' display errors or warnings to the user and also log errors and warnings 
			' to the event viewer.
			'
			If (message.Type = Tabl.StatusMessage.MessageType.InternalError) Then
				ErrorMessages.Add(message.Message)
			End If
		End Sub

		''' <summary>
		''' Raised with the table-properties page as sender; does nothing when there is no main form
		''' instance.
		''' </summary>
		Friend Shared Sub RaiseEntityChangeEvent(ByVal type As EntityChangeEventArgs.EntityType, ByVal action As EntityChangeEventArgs.EntityAction, ByVal name As String, Optional ByVal defer As Boolean = False)
			Dim eea As EntityChangeEventArgs = New EntityChangeEventArgs(type, action, name, defer)
			If Not Main.MainForm.Instance Is Nothing Then MainForm.Instance.MainEntityChangeHandler.RaiseEntityChangeEvent(WorkAreaManager.TablePropPage, eea)
		End Sub

		''' <summary>
		''' Same as RaiseEntityChangeEvent, except that the main form itself is the sender.
		''' </summary>
		Friend Shared Sub RaiseEntityChangeEvent2(ByVal type As EntityChangeEventArgs.EntityType, ByVal action As EntityChangeEventArgs.EntityAction, ByVal name As String, Optional ByVal defer As Boolean = False)
			Dim eea As EntityChangeEventArgs = New EntityChangeEventArgs(type, action, name, defer)
			If Not Main.MainForm.Instance Is Nothing Then MainForm.Instance.MainEntityChangeHandler.RaiseEntityChangeEvent(MainForm.Instance, eea)
		End Sub


		Friend Shared Function IsTableAlreadyLinked(tableName As String, connectionName As String) As Boolean
			Dim schemaManager As Tabl.SchemaManager
			Dim schemaInfo As Tabl.XmlTableDefinition
			Try

				' Answers False instead of failing: for an invalid table name, when
				' SharedUtils.GetApplicationPath gives back an empty string, or on any exception.
				If Tabl.TableSchemaManager.IsValidTableName(tableName) = False OrElse SharedUtils.GetApplicationPath("", "", "") = "" Then
					Return False
				End If
				schemaManager = Tabl.Common.SchemaMgr
				schemaInfo = schemaManager.GetCurrentlyLinkedTableDefinition(tableName, connectionName, Nothing)
				Return Not (IsNothing(schemaInfo))
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' Uses the same guards as IsTableAlreadyLinked, but True also requires the linked
		''' definition's InUse flag.
		''' </summary>
		Friend Shared Function IsTableAlreadyInUsed(tableName As String, connectionName As String) As Boolean
			Dim schemaManager As Tabl.SchemaManager
			Dim schemaInfo As Tabl.XmlTableDefinition
			Try

				If Tabl.TableSchemaManager.IsValidTableName(tableName) = False OrElse SharedUtils.GetApplicationPath("", "", "") = "" Then
					Return False
				End If
				schemaManager = Tabl.Common.SchemaMgr
				schemaInfo = schemaManager.GetCurrentlyLinkedTableDefinition(tableName, connectionName, Nothing)
				Return If((IsNothing(schemaInfo) OrElse schemaInfo.InUse = False), False, True)
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' Written by ReportStatus2 while IsTableLinkable scans. Both are reset at the start of
		''' each check, and Finally sets _isLinkable back to True.
		''' </summary>
		Private Shared _isLinkable As Boolean = True
		Private Shared _errorMessage As String = ""
		''' <summary>
		''' Stores only the most recent internal error; a later error in the same scan overwrites
		''' the message.
		''' </summary>
		Private Shared Sub ReportStatus2(ByVal message As Tabl.StatusMessage)
			' display errors or warnings to the user and also log errors and warnings 
			' to the event viewer.
			'
			If (message.Type = Tabl.StatusMessage.MessageType.InternalError) Then
				_errorMessage = message.Message
				_isLinkable = False
			End If
		End Sub


		''' <summary>
		''' An already-linked table counts as linkable without a scan. Otherwise the table is only
		''' scanned, not linked, and any internal error reported during the scan makes it
		''' unlinkable. A linked table's own name (as the table lists carry it) stands for its unique
		''' name; any other name that is not unique returns False and leaves errorMessage unchanged.
		''' </summary>
		Friend Shared Function IsTableLinkable(tableName As String, connection As BaseClasses.Configuration.DatabaseConnection, Optional ByRef errorMessage As String = "") As Boolean
			_isLinkable = True
			_errorMessage = ""

			tableName = GalvaVik.Designer.TableNamingManager.GetTableUniqueName(tableName)
			If GalvaVik.Designer.TableNamingManager.IsTableUniqueName(tableName) = False Then
				Return False
			End If
			Dim schemaManager As Tabl.SchemaManager = Tabl.Common.SchemaMgr
			Dim tableToManages As ArrayList
			Dim schemaInfo As Tabl.XmlTableDefinition

			Try
				' A table already linked on this connection skips the scan and returns True.
				schemaInfo = schemaManager.GetCurrentlyLinkedTableDefinition(tableName, connection.ConnectionName, Nothing)
				Dim toBeLinked As Boolean = False
				If IsNothing(schemaInfo) Then
					MainForm.Instance.objMainStatusBar.Text = Designer.TableNamingManager.GetDatabaseAndTableDisplayText(tableName) & " is being added to this application..."

					Dim tableToManage As Tabl.TableToManage

					tableToManages = New ArrayList(100)

					tableToManages = New ArrayList(100)
					tableToManage = New Tabl.TableToManage(tableName, connection, Tabl.TableSchemaManager.MigrationAction.Link, True)

					tableToManages.Add(tableToManage)

					' The callback is installed only around ScanTables, so only this scan's errors
					' set _isLinkable. errorMessage is copied out before Finally resets the state.
					schemaManager.ReportStatusProc = AddressOf ReportStatus2
					schemaManager.ScanTables(tableToManages)
					errorMessage = _errorMessage
					schemaManager.ReportStatusProc = Nothing
					If _isLinkable = False Then
						toBeLinked = False
					Else
						toBeLinked = True
					End If

					Return toBeLinked
				End If

				Return True
			Catch EX As Exception
				errorMessage = "Cannot add table " & Designer.TableNamingManager.GetDatabaseAndTableDisplayText(tableName) & " to application."
				CommonUtils.LogEvent("Cannot add table " & Designer.TableNamingManager.GetDatabaseAndTableDisplayText(tableName) & " to application.", "", "EntityChangeEventHandler.RaiseEntityChangeEvent", EX, System.Diagnostics.EventLogEntryType.Information)
				Return False
			Finally
				' Runs on every return path. It clears the callback so later scans by other code
				' cannot write into these fields, and it resets _isLinkable; _errorMessage keeps
				' the last error until the next check.
				schemaManager.ReportStatusProc = Nothing
				_isLinkable = True
			End Try

		End Function

		''' <summary>
		''' Same flow as the overload above, but it takes the connection by name and uses tableName
		''' as given, with no unique-name conversion or check.
		''' </summary>
		Friend Shared Function IsTableLinkable(tableName As String, connectionName As String, Optional ByRef errorMessage As String = "") As Boolean
			_isLinkable = True
			_errorMessage = ""
			Dim schemaManager As Tabl.SchemaManager = Tabl.Common.SchemaMgr
			Dim tableToManages As ArrayList
			Dim schemaInfo As Tabl.XmlTableDefinition

			Try
				schemaInfo = schemaManager.GetCurrentlyLinkedTableDefinition(tableName, connectionName, Nothing)
				Dim toBeLinked As Boolean = False
				If IsNothing(schemaInfo) Then
					MainForm.Instance.objMainStatusBar.Text = tableName & " is being added to this application..."

					Dim tableToManage As Tabl.TableToManage

					tableToManages = New ArrayList(100)

					tableToManages = New ArrayList(100)
					tableToManage = New Tabl.TableToManage(tableName, connectionName, Tabl.TableSchemaManager.MigrationAction.Link, True)

					tableToManages.Add(tableToManage)

					schemaManager.ReportStatusProc = AddressOf ReportStatus2
					schemaManager.ScanTables(tableToManages)
					errorMessage = _errorMessage
					schemaManager.ReportStatusProc = Nothing
					If _isLinkable = False Then
						toBeLinked = False
					Else
						toBeLinked = True
					End If

					Return toBeLinked
				End If

				Return True
			Catch EX As Exception
				errorMessage = "Cannot add table " & tableName & " to application."
				CommonUtils.LogEvent("Cannot add table " & tableName & " to application.", "", "EntityChangeEventHandler.RaiseEntityChangeEvent", EX, System.Diagnostics.EventLogEntryType.Information)
				Return False
			Finally
				schemaManager.ReportStatusProc = Nothing
				_isLinkable = True
			End Try
		End Function

		''' <summary>
		''' Shared by ReportStatus and LinkTable, and returned to LinkTable's caller. Each LinkTable
		''' call clears the previous list before replacing it, so a list returned earlier is emptied
		''' by the next call.
		''' </summary>
		Private Shared Property ErrorMessages As ArrayList

		''' <summary>
		''' An unlinked table is scanned; if no internal error was reported, the changes are
		''' performed and the entry's resulting action decides success. A linked table that is not
		''' in use is marked in use and saved. A table already in use is left alone. The returned
		''' list is empty on success and when nothing was done.
		''' </summary>
		Friend Shared Function LinkTable(tableName As String, connectionName As String, Optional ByVal setInUsed As Boolean = False) As ArrayList
			Dim continueAdd As Boolean = True
			Dim schemaManager As Tabl.SchemaManager = Tabl.Common.SchemaMgr
			Dim tableToManages As ArrayList
			Dim schemaInfo As Tabl.XmlTableDefinition
			Dim errorMsg As String
			Try
				Dim theMainForm As MainForm
				If Not IsNothing(ErrorMessages) Then
					ErrorMessages.Clear()
					ErrorMessages = Nothing
				End If
				ErrorMessages = New ArrayList()

				schemaInfo = schemaManager.GetCurrentlyLinkedTableDefinition(tableName, connectionName, Nothing)
				Dim toBeLinked As Boolean = False
				theMainForm = MainForm.Instance
				If IsNothing(schemaInfo) Then
					theMainForm.objMainStatusBar.Text = tableName & " is being added to this application..."

					Dim tableToManage As Tabl.TableToManage


					tableToManages = New ArrayList(100)

					tableToManages = New ArrayList(100)
					tableToManage = New Tabl.TableToManage(tableName, connectionName, Tabl.TableSchemaManager.MigrationAction.Link, True)

					tableToManages.Add(tableToManage)
					schemaManager.ReportStatusProc = AddressOf ReportStatus


					schemaManager.ScanTables(tableToManages)
					' PerformChanges runs only when the scan reported no internal error; otherwise
					' the collected errors are returned unchanged.
					If ErrorMessages.Count <= 0 Then
						schemaManager.PerformChanges(tableToManages)


						' Cleared before events are raised, so status reports after this point are
						' not collected.
						schemaManager.ReportStatusProc = Nothing

						tableToManage = CType(tableToManages(0), Tabl.TableToManage)
						Dim schemaMgr As Tabl.TableSchemaManager = schemaManager.GetCachedTableSchemaManager(tableToManage.Connection.DatabaseServer, tableToManage.Connection.DatabaseName, tableToManage.TableName)
						' The table counts as added only if the entry's action is still Link after
						' PerformChanges.
						toBeLinked = (tableToManage.Action = Tabl.TableSchemaManager.MigrationAction.Link)
						If toBeLinked Then
							If setInUsed Then
								' The lookup before linking returned Nothing, so the definition is
								' fetched again before being marked in use.
								schemaInfo = schemaManager.GetCurrentlyLinkedTableDefinition(tableName, connectionName, Nothing)
								Tabl.XmlTableDefinition.SetInUse(schemaInfo, Nothing, "", False)
							End If
							' Deferred event naming the table by JoinConnectionTable of connection
							' and table.
							RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, Designer.AppWizardUtils.JoinConnectionTable(connectionName, tableName), True)
							theMainForm.objMainStatusBar.Text = tableName & " has been added to this application."
						Else
							' NotSupported returns at once without adding a message, so the list
							' can be empty although the table was not added; Finally still clears
							' the callback.
							If tableToManage.Action = Tabl.TableSchemaManager.MigrationAction.NotSupported Then
								Return ErrorMessages
							End If
							continueAdd = False
							theMainForm.objMainStatusBar.Text = "Unable to add " & tableName & " to this application."
							errorMsg = "Unable to add table " & tableName & " to application.  Link result:" & tableToManage.Action.ToString
							ErrorMessages.Add(errorMsg)
							CommonUtils.LogEvent(errorMsg, "", "TablePropertiesPageUtils.LinkTable", Nothing, System.Diagnostics.EventLogEntryType.Information)
						End If

					Else
						continueAdd = False
						schemaManager.ReportStatusProc = Nothing
					End If
				Else
					' For an already linked table, only InUse = False leads to any change: mark in
					' use, save the source XML, raise Added.
					If schemaInfo.InUse = False Then
						Tabl.XmlTableDefinition.SetInUse(schemaInfo, Nothing, "", False)
						ApplicationFunctions.SaveSourceXML(schemaInfo)
						RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, Designer.AppWizardUtils.JoinConnectionTable(connectionName, tableName), True)
						theMainForm.objMainStatusBar.Text = tableName & " has been added to this application."
					End If
				End If
			Catch EX As Exception
				' The failure message joins any errors already collected, and the same list is
				' returned below.
				continueAdd = False
				errorMsg = "Unable to add table " & tableName & " to application."
				ErrorMessages.Add(errorMsg)
				CommonUtils.LogEvent(errorMsg, "", "EntityChangeEventHandler.RaiseEntityChangeEvent", EX, System.Diagnostics.EventLogEntryType.Information)
			Finally
				schemaManager.ReportStatusProc = Nothing
			End Try
			Return ErrorMessages
		End Function
#End Region

	End Class

End Namespace
