' Shows the schema properties of the table or field selected in the designer tree, and saves edits
' to table-level settings. Reload stores the schema manager and table info, refreshes the linked
' table definition through GetUpdatedTableInfo, and builds the per-column migration status map in
' InitializeChanges. It then fills either the field or the table property object, depending on the
' tree node type. The shared _startingUp flag is raised while those objects are filled, so the
' change handlers return at once instead of reacting to values set by code. Each handler writes
' the new value into _schema, saves it with ApplicationFunctions.SaveSourceXML, raises an entity
' change event and flags dependent pages for refresh. Much of the state comes from shared members
' of TablePropertiesPage.
Imports System.Windows.Forms
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI.TableProperties
Partial Friend Class TablePropertiesDisplay
	Inherits UserControl

	''' <summary>
	''' Maps a column unique name to its ColumnSchemaChanges.MigrationAction. InitializeChanges
	''' rebuilds it only for nodes drawn in orange, and DisplayFieldProperties reads it on that same
	''' orange path, so it is Nothing until that branch has run once.
	''' </summary>
	Private fieldStatus As Hashtable
	''' <summary>
	''' Set by Reload and used by the handlers to flag that the schema manager needs a refresh after
	''' a link or an updatability change.
	''' </summary>
	Private _scmgr As SchemaManager

	''' <summary>
	''' Shared, so one flag covers every instance. Each Friend change handler tests it first and
	''' returns while property objects are being filled by code.
	''' </summary>
	Shared _startingUp As Boolean

	'is table relinked
	Private _isLinked As Boolean = False

	''' <summary>
	''' The order of steps matters. GetUpdatedTableInfo(False) keeps the passed tableInfo but sets
	''' _schema and _columns, which both Display methods read. InitializeChanges must run before
	''' DisplayFieldProperties because it fills fieldStatus and _columnsInDatabase, which the
	''' orange-node branch of DisplayFieldProperties reads.
	''' </summary>
	Friend Sub Reload(ByVal scmgr As SchemaManager, _
		ByVal tableInfo As TableSchemaManager, _
		ByVal selectedField As String, _
		ByRef fieldProperties As FieldProperties, _
		ByRef tableProperties1 As TableProperties)

		Dim mainForm As Main.MainForm = Main.MainForm.Instance
		' The current tree selection must be a DesignerTreeNode; CType throws InvalidCastException
		' for any other node type.
		Dim tNode As DesignerTreeNode = CType(mainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)

		_scmgr = scmgr
		_tableInfo = tableInfo
		'This is the same value as in tableInfo unless its DBoracle with sequences.
		GetUpdatedTableInfo(False)

		If tNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseQuery OrElse _
			(tNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField _
			AndAlso CType(tNode.Parent, DesignerTreeNode).NodeType = DesignerTreeNode.TreeNodeType.DatabaseQuery) Then
			If tableProperties1 IsNot Nothing Then

			End If

		Else
			If tableProperties1 IsNot Nothing Then

			End If

		End If

		_selectedField = selectedField
		' The node's Tag text is kept as the connection name. QueryDialog compares it with the
		' wizard's connection to decide whether another table node must be selected.
		_selectedConn = tNode.Tag.ToString

		MyInitialize(scmgr, tableInfo)
		InitializeChanges(scmgr, tableInfo, selectedField, fieldProperties)

		' Field nodes show column properties; every other node type shows the table-level
		' properties.
		If tNode.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
			DisplayFieldProperties(selectedField, fieldProperties)
		Else
			DisplayTableProperties(tableProperties1)
		End If
	End Sub

	Friend Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

	''' <summary>
	''' Lets other pages check whether this control is currently filling property objects by code.
	''' </summary>
	Friend Shared ReadOnly Property StartUp() As Boolean
		Get
			Return _startingUp
		End Get
	End Property

	Private Sub MyInitialize(ByVal scmgr As SchemaManager, ByVal tableInfo As TableSchemaManager)
	End Sub

	''' <summary>
	''' Cuts the value at the first "." or, if there is none, at the current culture's currency
	''' decimal separator, and then passes it with the digit set to RemoveInvalidCharsFromString.
	''' For example, "12.50" becomes "12" before that filter. Any exception returns the value as it
	''' stood when the exception happened.
	''' </summary>
	Friend Shared Function ConvertDecimalToIntString(ByVal length As String) As String
		Try
			If length.IndexOf(".") >= 0 Then
				length = length.Substring(0, length.IndexOf("."))
			Else
				Dim decimalSep As String = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator
				If length.IndexOf(decimalSep) >= 0 Then
					length = length.Substring(0, length.IndexOf(decimalSep))
				End If
			End If

			Dim validChars() As Char = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}
			length = BaseClasses.Utils.StringUtils.RemoveInvalidCharsFromString(validChars, length)
			Return length
		Catch ex As Exception
			Return length
		End Try
	End Function

	''' <summary>
	''' Mirrors ConvertDecimalToIntString but keeps the part after the last separator, so "10.25"
	''' becomes "25", and a value with no separator passes through whole. Unlike the first-half
	''' version it has no Try, so exceptions reach the caller.
	''' </summary>
	Friend Shared Function ConvertDecimalToIntStringSecondHalf(ByVal length As String) As String
		If length.LastIndexOf(".") >= 0 Then
			length = length.Substring(length.LastIndexOf(".") + 1)
		Else
			Dim decimalSep As String = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator
			If length.LastIndexOf(decimalSep) >= 0 Then
				length = length.Substring(length.LastIndexOf(decimalSep) + 1)
			End If
		End If
		Dim validChars() As Char = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}
		length = BaseClasses.Utils.StringUtils.RemoveInvalidCharsFromString(validChars, length)
		Return length
	End Function

	''' <summary>
	''' Produces the Yes/No text the property grids show.
	''' FieldPropertiesDialog.ConvertYesNoToBoolean reads such text back elsewhere in this class.
	''' </summary>
	Public Shared Function Yesify(ByVal isTrue As Boolean) As String
		If isTrue Then
			Return "Yes"
		Else
			Return "No"
		End If
	End Function

	'translates function value into the ui value i.e. "allcaps" -> All capital letters
	Friend Shared Function GetCaseConversion(ByVal functionValue As String) As String
		' Removes the "notrim" flag and commas before the lookup, so "allcaps,notrim" is matched
		' as "allcaps". The search is linear over the "String" case functions, and an unmatched
		' value yields "".
		functionValue = functionValue.Replace("notrim", "").Replace(",", "")
		Dim uifunction As OptionValuePair
		Dim list As ArrayList = Designer.Designer.getSelectCaseFunction("String")
		For Each uifunction In list
			If uifunction.value = functionValue Then
				Return uifunction.display
			End If
		Next
		Return ""
	End Function

	'indicates if relink is going to cause a particular change
	Friend Sub IndicateRelinkChange(ByRef theLabel As Label, ByVal hasChanges As Boolean)
		' Highlights the label only when there is a change and the table is being relinked. Every
		' other call restores regular black text, so the same call also clears an earlier
		' highlight.
		If hasChanges AndAlso _
			_tableInfo.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink Then
			theLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			theLabel.ForeColor = System.Drawing.Color.Orange
		Else
			theLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
			theLabel.ForeColor = System.Drawing.Color.Black
		End If
	End Sub

	''' <summary>
	''' Compares the foreign keys of the design-time column with those of the database column, and
	''' hands both arrays back through the ByRef parameters. When physicalForeignKeys is False it
	''' returns at once and leaves the arrays untouched. Otherwise the comparison is positional: a
	''' different count, or any pair at the same index with a different name, parent table or
	''' columns, counts as different. The same keys in a different order therefore also count as
	''' different.
	''' </summary>
	Friend Function AreForeignKeysDifferent(ByRef col As ColumnDefinition, ByRef colInDB As ColumnDefinition, ByVal physicalForeignKeys As Boolean, ByRef nextFKs() As ForeignKey, ByRef previousFKs() As ForeignKey) As Boolean
		Dim prevFK As ForeignKey
		Dim nextFK As ForeignKey
		If physicalForeignKeys = False Then
			Return False
		End If
		Dim type As ForeignKey.ForeignKeyType
		If physicalForeignKeys Then
			type = ForeignKey.ForeignKeyType.Explicit
		Else
			type = ForeignKey.ForeignKeyType.Implicit
		End If
		' previousFKs come from col, the design-time definition, and nextFKs come from colInDB,
		' the database side; DisplayFieldProperties passes them in that order.
		previousFKs = CType(col.GetForeignKeys(True, type).ToArray(GetType(ForeignKey)), ForeignKey())
		nextFKs = CType(colInDB.GetForeignKeys(True, type).ToArray(GetType(ForeignKey)), ForeignKey())
		If previousFKs.Length <> nextFKs.Length Then Return True
		Dim i As Integer
		For i = 0 To previousFKs.Length - 1
			prevFK = previousFKs(i)
			nextFK = nextFKs(i)
			If prevFK.Name <> nextFK.Name Then Return True
			If prevFK.ParentTable <> nextFK.ParentTable Then Return True
			If Not prevFK.ColumnsEqual(nextFK) Then Return True
		Next
		Return False
	End Function

	''' <summary>
	''' Fills tableProperties1 from the currently linked table definition while _startingUp is
	''' raised. An exception ends the fill without a message, and Finally always lowers the flag
	''' again.
	''' </summary>
	Friend Sub DisplayTableProperties(ByRef tableProperties1 As TableProperties)
		Try
			_startingUp = True
			Dim currentTableDef As XmlTableDefinition = TablePropertiesPage.scmgr.GetCurrentlyLinkedTableDefinition(TablePropertiesPage.selectedTableName)

			' The table counts as linked only when a linked definition exists and is marked InUse.
			Me._isLinked = Not IsNothing(currentTableDef) AndAlso currentTableDef.InUse

			'Table paging method
			If (currentTableDef Is Nothing OrElse (Not GalvaVik.Designer.SchemaLookup.IsSql2005OrGreater(currentTableDef.Connection))) Then
				' A paging method can be edited only when the definition exists and its connection
				' passes IsSql2005OrGreater; otherwise it is read-only and shown as empty.
				TableProperties.PagingMethod_Readonly = True
				Me._pagingMethod = ""
			Else
				TableProperties.PagingMethod_Readonly = False
				Me._pagingMethod = currentTableDef.PagingMethod
			End If

			'Default folder name 

			TableProperties.Default_Folder_Readonly = True
			TableProperties.Default_Menu_Readonly = True

			TableProperties.Default_QSPath_Readonly = True
			' The folder, menu and QS path fields start read-only and are unlocked only for a
			' definition that is InUse. When no definition exists, TableCodeName on
			' tableProperties1 keeps whatever it held before.
			If currentTableDef Is Nothing Then
				Me._defaultFolder = ""
				Me._defaultMenu = ""
				Me._tableCodeName = ""
				Me._defaultQSPath = ""
			Else
				If currentTableDef.InUse Then
					TableProperties.Default_Folder_Readonly = False
					TableProperties.Default_Menu_Readonly = False
					TableProperties.Default_QSPath_Readonly = False
				End If
				Me._defaultFolder = currentTableDef.FolderName
				Me._defaultMenu = currentTableDef.MenuName
				Me._defaultQSPath = currentTableDef.QSPath
				tableProperties1.TableCodeName = currentTableDef.TableCodeName
			End If

			'set initial properties
			tableProperties1.IncludeInApplication = Yesify(Me._isLinked)
			tableProperties1.PagingMethod = Me._pagingMethod
			tableProperties1.FolderName = Me._defaultFolder
			tableProperties1.MenuName = Me._defaultMenu
			tableProperties1.QSPath = Me._defaultQSPath
			tableProperties1.TableUniqueName = TablePropertiesPage.selectedTableName
			' Once the table is included ("Yes"), or when no linked definition exists, the field
			' becomes read-only, so the UI offers only the No-to-Yes change.
			TableProperties.IncludeInApplication_ReadOnly = _
				Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(tableProperties1.IncludeInApplication) OrElse currentTableDef Is Nothing
			tableProperties1.IncludeInApplication = tableProperties1.IncludeInApplication

			'set insert update and delete
			TableProperties.AllowInsertUpdateDelete_ReadOnly = Not Me._isLinked
			' Shows Yes only when the schema has a primary key and can create, edit and delete
			' records; a table without a key always shows No.
			If Me._schema.HasPrimayKey Then
				tableProperties1.AllowInsertUpdateDelete = _
				  Yesify(Me._schema.CanCreateRecords AndAlso _
				   Me._schema.CanEditRecords AndAlso _
				   Me._schema.CanDeleteRecords)
			Else
				tableProperties1.AllowInsertUpdateDelete = Yesify(False)
			End If

			'set previous values
			previous_IncludeInApplication = Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(tableProperties1.IncludeInApplication)
			previous_Update = Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(tableProperties1.AllowInsertUpdateDelete)
		Catch
		Finally
			_startingUp = False
		End Try

	End Sub

	''' <summary>
	''' Fills fieldProperties for one column. It finds the column, formats its length and
	''' attributes, fills the sequence list, builds foreign key link texts and, for orange nodes,
	''' adds "(New:...)" annotations for pending schema differences. The thread culture is switched
	''' by TurnOnCurrentCulture and restored in Finally.
	''' </summary>
	Friend Sub DisplayFieldProperties(ByVal uniqueFieldName As String, ByVal fieldProperties As FieldProperties)
		' Captured before TurnOnCurrentCulture so that Finally can put the original culture back.
		Dim oldCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

		Try
			_startingUp = True
			Dialogs.FieldPropertiesDialog.TurnOnCurrentCulture()

			'Initialize
			Dim fieldAdded As Boolean = False 'For showing right arrow

			'Set up current column
			Dim colInDB As ColumnDefinition = TabUtils.FindColumn(Me._columns, uniqueFieldName)
			' The design-time column in _columns is used first. When it is missing, or the parent
			' table node is orange, the column is reread from the schema-side definition, which
			' also replaces _columnsInDatabase, and _columns is the fallback. Because Or does not
			' short-circuit, the parent node is read even when the column was found.
			If IsNothing(colInDB) _
				Or TablePropertiesPage.currentSelectedNode.Parent.ForeColor = Color.Orange Then
				Dim anXmlTableDefinition As XmlTableDefinition = TablePropertiesPage.scmgr.GetTableDefinitionAccordingToSchema(TablePropertiesPage.currentConnectionName, TablePropertiesPage.selectedTableName)
				_columnsInDatabase = anXmlTableDefinition.GetColumns
				Dim current_col As ColumnDefinition = TabUtils.FindColumn(_columnsInDatabase, uniqueFieldName)
				colInDB = current_col

				If IsNothing(colInDB) Then

					colInDB = TabUtils.FindColumn(_columns, uniqueFieldName)
				End If
			End If
			' Foreign key info comes from the page's current table definition and feeds the link
			' loop further down.
			Me._keysInfo = TabUtils.GetForeignKeyInfo(TablePropertiesPage.currentTableDefinition)

			fieldProperties.DatabaseFieldName = colInDB.UniqueName
			fieldProperties.DatabaseDataType = colInDB.DatabaseType

			' Need to process dbLen to revent the display field length overflow.
			Dim dbLen As String = colInDB.LengthSet.Trim()
			' The converted dbLen is only tested for emptiness; the value actually shown is
			' rebuilt from the raw LengthSet below.
			dbLen = ConvertDecimalToIntString(dbLen)
			If dbLen = "" Then
				fieldProperties.DatabaseFieldLength = ""
			Else
				Dim tmpColInDBLengthStr As String
				tmpColInDBLengthStr = colInDB.LengthSet.Trim()
				' The purpose of this line is to revert the decimal part to the original i.e. "1,234.567" might be changed to "1.234.567,
				tmpColInDBLengthStr = tmpColInDBLengthStr.Replace(",", ".")
				tmpColInDBLengthStr = tmpColInDBLengthStr.Replace(".", System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator)
				Try
					Dim decimalDisplayLength As Decimal = [Decimal].Parse(tmpColInDBLengthStr)

					' "N" adds group separators and two rounded decimals; only the integer part is
					' kept here. For example, in a culture using ".", "1000" gives "1,000.00",
					' which is cut to "1,000".
					fieldProperties.DatabaseFieldLength = decimalDisplayLength.ToString("N")
					Dim idx As Integer
					idx = fieldProperties.DatabaseFieldLength.ToString().IndexOf(System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator)
					If idx >= 0 Then
						fieldProperties.DatabaseFieldLength = fieldProperties.DatabaseFieldLength.ToString().Substring(0, idx)
					End If
					' The purpose of this line is to revert the decimal part to the original i.e. "1,234.567" might be changed to "1.234.567,
					Dim idx1 As Integer = tmpColInDBLengthStr.IndexOf(System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator)
					' The original fraction is appended instead of the rounded one, so "10.125" is
					' shown as "10" plus ".125".
					If idx1 >= 0 Then
						fieldProperties.DatabaseFieldLength &= tmpColInDBLengthStr.Substring(idx1)
					End If
				Catch ex As Exception
				End Try
			End If


			'to display unabbreviated Yes/No for fields
			fieldProperties.PrimaryKey = Yesify(_schema.HasPrimayKey AndAlso Not _schema.IsPrimaryKeyVirtual AndAlso colInDB.PrimaryKey)
			' Only a real, non-virtual key column shows Yes. For a composite key the count is
			' appended: with three key columns the text is "Yes (of 3 " followed by
			' CommonUtils.Pluralize of "field" and ")".
			Dim pcols As ArrayList = _schema.GetPrimaryColumns
			If Not IsNothing(pcols) _
				AndAlso _schema.HasPrimayKey AndAlso Not _schema.IsPrimaryKeyVirtual AndAlso colInDB.PrimaryKey Then
				Dim numPrimaryKeys As Integer = pcols.Count
				If numPrimaryKeys > 1 Then
					Dim s As String = " (of " & numPrimaryKeys & " " & CommonUtils.Pluralize("field", numPrimaryKeys, False) & ")"
					fieldProperties.PrimaryKey &= s
				End If
			End If
			fieldProperties.Indexed = Yesify(colInDB.Index)
			fieldProperties.DatabaseNotNULL = Yesify(colInDB.NotNull)
			fieldProperties.ComputedInDB = Yesify(colInDB.ComputedInDataBase)
			fieldProperties.DefaultValueInDB = colInDB.DBDefaultValue
			fieldProperties.CaseSensitive = Yesify(colInDB.CaseSensitive)
			fieldProperties.Collation = colInDB.Collation
			fieldProperties.FullText = Yesify(colInDB.FullText)

			'UseDBSequence
			If colInDB.TableDef.Connection.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.Oracle AndAlso _
				colInDB.DatabaseType = "NUMBER" Then
				' For NUMBER columns on a ServerType.Oracle connection, the shared
				' useDBSequenceArrayList is filled once with "<None>" followed by the sequence
				' names read from the database. It is then reused for later fields until a
				' non-sequence field clears it. A default such as "SEQ1.nextval" selects "SEQ1" if
				' that name is listed; an unlisted name leaves the value "".
				FieldProperties.UseDBSequence_ReadOnly = False
				fieldProperties.UseDBSequence = ""
				If FieldProperties.useDBSequenceArrayList Is Nothing Then
					FieldProperties.useDBSequenceArrayList = New ArrayList()
				End If
				If FieldProperties.useDBSequenceArrayList.Count = 0 Then
					FieldProperties.useDBSequenceArrayList.Add("<None>")
					Dim aList As ArrayList = SchemaManagement.SchemaReaderOracle.GetDatabaseSequences(colInDB.TableDef.Connection)
					Dim sName As String
					For Each sName In aList
						FieldProperties.useDBSequenceArrayList.Add(sName)
					Next
				End If
				If Not IsNothing(colInDB.DBDefaultValue) AndAlso colInDB.DBDefaultValue.EndsWith(".nextval") Then
					Dim tmpstr As String = colInDB.DBDefaultValue.Substring(0, colInDB.DBDefaultValue.IndexOf(".nextval"))
					If FieldProperties.useDBSequenceArrayList.Contains(tmpstr) Then
						fieldProperties.UseDBSequence = tmpstr
					End If
				Else
					' Without a ".nextval" default the first list entry is selected, which is
					' "<None>" whenever this method filled the list.
					fieldProperties.UseDBSequence = FieldProperties.useDBSequenceArrayList(0)
				End If
			Else
				FieldProperties.UseDBSequence_ReadOnly = True
				fieldProperties.UseDBSequence = ""
				If Not FieldProperties.useDBSequenceArrayList Is Nothing Then
					' Clearing the list makes the next sequence-capable field reload the names
					' from the database.
					FieldProperties.useDBSequenceArrayList.Clear()
				End If
			End If

			Dim ui As String = ""
			ui = colInDB.DefaultUiName
			' A default UI name equal to this marker value is replaced by a name derived from the
			' column's unique name.
			If ui = "%LANRODEX_DEFAULT%" Then
				ui = CommonUtils.ConvertDBNameToUIName(colInDB.UniqueName, True)
			End If
			fieldProperties.LabelText = ui


			fieldProperties.ExcludeFromPage = colInDB.ExcludeFromPage
			fieldProperties.Required = Yesify(colInDB.Required)

			'enable/disable virtual primary key field
			TablePropertiesPage.UpdateVirtualPrimaryKeyEnabling(fieldProperties)

			'find foreign keys
			fieldProperties.ForegionKeys = ""
			fieldProperties.VirtualForegionKeys = ""
			' The control's Name is overwritten with "<Table.Field>" for the selected column.
			Me.Name = "<" & _schema.TableName & "." & colInDB.DisplayName & ">"

			Dim theListItem As New System.Web.UI.WebControls.ListItem(Me.Name, "")

			Dim isVirtualFK As Boolean = False
			' The foreign key entries are walked from last to first. For each entry belonging to
			' this table, the inner loop finds the first non-deleted target field whose name
			' matches the column's DisplayName or UniqueName. Despite its name, isVirtualFK is set
			' for any match; whether the link goes to VirtualForegionKeys or to ForegionKeys
			' depends on fkInfo.Virtual.
			If _keysInfo.Count > 0 Then
				Dim list() As TabUtils.FKInfo = CType(_keysInfo.ToArray(GetType(TabUtils.FKInfo)), TabUtils.FKInfo())
				Dim numForeignKeysMappedToThisField As Integer = 0
				Dim fkFI As TabUtils.FKFieldInfo = Nothing

				isVirtualFK = False

				For i As Integer = list.Length - 1 To 0 Step -1
					Dim fkInfo As TabUtils.FKInfo = list(i)
					Dim fkFieldInfo() As TabUtils.FKFieldInfo = CType(fkInfo.TargetUniqueFieldNames.ToArray(GetType(TabUtils.FKFieldInfo)), TabUtils.FKFieldInfo())

					isVirtualFK = False

					If fkInfo.TableName = _schema.TableName Then
						' fkFI is declared outside this loop, so after Exit For it still holds the
						' matched entry, and ForeignKeyLink reads its TargetUniqueFieldName below.
						For Each fkFI In fkFieldInfo
							If Not fkFI.Delete AndAlso (((fkFI.UniqueFieldName = colInDB.DisplayName)) Or (fkFI.UniqueFieldName = colInDB.UniqueName)) Then
								If _schema.Type = Definition.TABLETYPES.VIRTUAL Then
									isVirtualFK = True
									If fieldAdded Then Exit For
									fieldAdded = (fkFieldInfo.Length = 1)
									Exit For
								Else
									isVirtualFK = True
									If fieldAdded Then Exit For
									fieldAdded = (fkFieldInfo.Length = 1)
									Exit For
								End If
							End If
						Next
					End If
					If isVirtualFK Then
						Dim inOtherTable As String = ""
						Dim numOfFieldsInOtherTable As Integer = fkInfo.TargetUniqueFieldNames.Count
						' A key that targets several fields carries an "(of N ...)" suffix, built
						' the same way as the primary key count.
						If numOfFieldsInOtherTable > 1 Then
							inOtherTable = " (of " & numOfFieldsInOtherTable & " " & CommonUtils.Pluralize("field", numOfFieldsInOtherTable, False) & ")"
						End If

						Dim plist As String = TablePropertiesPage.currentConnectionName

						Dim flink1 As New ForeignKeyLink(plist, fkInfo.TableName, fkInfo.TargetTableName, fkInfo.TargetTableOwner, fkFI.TargetUniqueFieldName, inOtherTable)

						' Links are collected as comma-joined text, virtual and physical keys in
						' separate properties.
						If fkInfo.Virtual Then
							If fieldProperties.VirtualForegionKeys.Equals("") Then
								fieldProperties.VirtualForegionKeys = flink1.Text
							Else
								fieldProperties.VirtualForegionKeys = fieldProperties.VirtualForegionKeys & "," & flink1.Text
							End If
						Else
							If fieldProperties.ForegionKeys.Equals("") Then
								fieldProperties.ForegionKeys = flink1.Text
							Else
								fieldProperties.ForegionKeys &= "," & flink1.Text
							End If
						End If
						flink1.Dock = DockStyle.Top
						numForeignKeysMappedToThisField += 1
					End If
				Next
			End If
			Dim e As IEnumerator = _keysInfo.GetEnumerator

			Dim checkField As String = ""
			Dim isDifferent As Boolean = False


			checkField = Me._selectedField
			' An orange field node has a pending migration action. Add and Rename make MappedField
			' editable; Change, Delete and None keep it read-only, and None also leaves
			' allowMapping False, so no "(New:...)" annotations appear.
			If TablePropertiesPage.currentSelectedNode.ForeColor = Color.Orange Then

				Dim anAlternateAction As ColumnSchemaChanges.MigrationAction = CType(fieldStatus(uniqueFieldName), ColumnSchemaChanges.MigrationAction)
				Dim allowMapping As Boolean = False
				Select Case anAlternateAction
					Case ColumnSchemaChanges.MigrationAction.Add, ColumnSchemaChanges.MigrationAction.Rename
						FieldProperties.MappedField_ReadOnly = False
						allowMapping = True
					Case ColumnSchemaChanges.MigrationAction.Change
						FieldProperties.MappedField_ReadOnly = True
						allowMapping = True
					Case ColumnSchemaChanges.MigrationAction.Delete
						FieldProperties.MappedField_ReadOnly = True
						allowMapping = True
					Case ColumnSchemaChanges.MigrationAction.None
						FieldProperties.MappedField_ReadOnly = True
				End Select
				' colInDB is the design-time column and colInDB2 the database column. Each falls
				' back to the other, so the comparisons below read from Nothing only when both are
				' missing.
				colInDB = TabUtils.FindColumn(Me._columns, uniqueFieldName)
				Dim colInDB2 As ColumnDefinition = TabUtils.FindColumn(Me._columnsInDatabase, uniqueFieldName)
				If IsNothing(colInDB) Then
					colInDB = colInDB2
				End If
				If colInDB2 Is Nothing Then
					colInDB2 = colInDB
				End If

				' Each differing attribute is shown as "old (New:new)", for example "varchar
				' (New:nvarchar)".
				If allowMapping And (colInDB.UniqueName <> colInDB2.UniqueName) Then
					fieldProperties.DatabaseFieldName = colInDB.UniqueName.ToString + " (New:" + colInDB2.UniqueName + ")"
				End If
				If allowMapping And (colInDB.DatabaseType <> colInDB2.DatabaseType) Then
					fieldProperties.DatabaseDataType = colInDB.DatabaseType.ToString + " (New:" + colInDB2.DatabaseType + ")"
				End If
				If allowMapping And (colInDB.LengthSet <> colInDB2.LengthSet) Then
					fieldProperties.DatabaseFieldLength = colInDB.LengthSet.ToString + " (New:" + colInDB2.LengthSet + ")"
				End If
				If allowMapping And (colInDB.NotNull <> colInDB2.NotNull) Then
					fieldProperties.DatabaseNotNULL = Yesify(colInDB.NotNull) + " (New:" + Yesify(colInDB2.NotNull) + ")"
				End If
				' A primary key difference is reported only when both sides agree on
				' VirtualPrimayKey.
				If allowMapping And (colInDB.VirtualPrimayKey = colInDB2.VirtualPrimayKey) And (colInDB.PrimaryKey <> colInDB2.PrimaryKey) Then
					fieldProperties.PrimaryKey = Yesify(colInDB.PrimaryKey) + " (New:" + Yesify(colInDB2.PrimaryKey) + ")"
				End If
				If allowMapping And (colInDB.Index <> colInDB2.Index) Then
					fieldProperties.Indexed = Yesify(colInDB.Index) + " (New:" + Yesify(colInDB2.Index) + ")"
				End If
				If allowMapping And (colInDB.CaseSensitive <> colInDB2.CaseSensitive) Then
					fieldProperties.CaseSensitive = Yesify(colInDB.CaseSensitive) + " (New:" + Yesify(colInDB2.CaseSensitive) + ")"
				End If
				If allowMapping And (colInDB.Collation <> colInDB2.Collation) Then
					fieldProperties.Collation = colInDB.Collation + " (New:" + colInDB2.Collation + ")"
				End If
				If allowMapping And (colInDB.FullText <> colInDB2.FullText) Then
					fieldProperties.FullText = Yesify(colInDB.FullText) + " (New:" + Yesify(colInDB2.FullText) + ")"
				End If
				If allowMapping And allowMapping And (colInDB.DBDefaultValue <> colInDB2.DBDefaultValue) Then
					fieldProperties.DefaultValueInDB = colInDB.DBDefaultValue + " (New:" + colInDB2.DBDefaultValue + ")"
				End If
				If allowMapping And allowMapping And (colInDB.ComputedInDataBase <> colInDB2.ComputedInDataBase) Then
					fieldProperties.ComputedInDB = Yesify(colInDB.ComputedInDataBase) + " (New:" + Yesify(colInDB2.ComputedInDataBase) + ")"
				End If

			End If
			Dim displayChange As Boolean = False
			' Annotated foreign key changes are shown only when the parent table node is orange;
			' otherwise only the current key list is shown.
			If (Not (TablePropertiesPage.currentSelectedNode Is Nothing)) And (Not (TablePropertiesPage.currentSelectedNode.Parent Is Nothing)) _
				AndAlso TablePropertiesPage.currentSelectedNode.Parent.ForeColor = Color.Orange Then
				displayChange = True
			End If

			' Compares the explicit foreign keys of the design-time and database columns. On a
			' difference, the previous keys are listed as comma-joined owner-qualified names, and
			' when displayChange is set the new keys follow inside " (New: ... )", for example "A
			' (New:B,C )".
			If _columns IsNot Nothing Then
				colInDB = TabUtils.FindColumn(Me._columns, uniqueFieldName)
				If _columnsInDatabase IsNot Nothing Then
					Dim colInDB2 As ColumnDefinition = TabUtils.FindColumn(Me._columnsInDatabase, uniqueFieldName)
					If IsNothing(colInDB) Then
						colInDB = colInDB2
					End If
					Dim nextForeignKeys() As ForeignKey = Nothing
					Dim previousForeignKeys() As ForeignKey = Nothing
					If ((colInDB2 IsNot Nothing) AndAlso AreForeignKeysDifferent(colInDB, colInDB2, True, nextForeignKeys, previousForeignKeys)) Then
						'determine Foreign Keys in database
						Dim fkInDBDisplay As String = ""
						Dim fkInDb As ForeignKey
						For Each fkInDb In previousForeignKeys
							Dim c As ForeignKeyColumn = CType(fkInDb.Columns(0), ForeignKeyColumn)
							If (c IsNot Nothing) Then
								Dim fieldDBName As String = c.ParentName
								If Not (fkInDb.ParentTableOwner.Equals("")) Then fkInDBDisplay += fkInDb.ParentTableOwner + "."
								fkInDBDisplay += TableNamingManager.GetFieldDisplayText(fkInDb.ParentTable, fieldDBName)
								fkInDBDisplay += ","
							End If
						Next
						' Removes the trailing comma left by the loop above.
						If fkInDBDisplay.EndsWith(",") Then fkInDBDisplay = fkInDBDisplay.Substring(0, fkInDBDisplay.Length - 1)

						If displayChange Then
							fieldProperties.ForegionKeys = fkInDBDisplay & " (New:"
							Dim fk2 As ForeignKey
							For Each fk2 In nextForeignKeys
								' The string ends with ":" only before the first new key, so a
								' comma goes in front of every later entry.
								If Not (fieldProperties.ForegionKeys.EndsWith(":")) Then fieldProperties.ForegionKeys += ","
								Dim c As ForeignKeyColumn = CType(fk2.Columns(0), ForeignKeyColumn)
								If (c IsNot Nothing) Then
									Dim fieldDBName As String = c.ParentName

									If Not (fk2.ParentTableOwner.Equals("")) Then fieldProperties.ForegionKeys += fk2.ParentTableOwner + "."
									fieldProperties.ForegionKeys += TableNamingManager.GetTableNameFromTableUniqueName(fk2.ParentTable) + "." + fieldDBName
								End If
							Next
							fieldProperties.ForegionKeys += " )"

						Else
							fieldProperties.ForegionKeys = fkInDBDisplay
						End If
					End If
				End If
			End If

		Finally
			' Restores the flag and the culture even if filling failed. The inner Catch keeps a
			' failure during the restore from leaving the Finally.
			Try
				_startingUp = False
				System.Threading.Thread.CurrentThread.CurrentCulture = oldCultureInfo
			Catch ex1 As Exception
			End Try
		End Try ' to reset the culutre to the initial value even if any exception happens in DisplayFieldProperties procedure
	End Sub

	''' <summary>
	''' Migration information for the table; replaced by InitializeChanges, MapFieldDialog and
	''' GetUpdatedTableInfo(True).
	''' </summary>
	Private _tableInfo As TableSchemaManager
	''' <summary>
	''' The table definition that every change handler edits and saves with SaveSourceXML.
	''' </summary>
	Private _schema As XmlTableDefinition
	''' <summary>
	''' Foreign key entries for the current table definition, set by DisplayFieldProperties.
	''' </summary>
	Private _keysInfo As ArrayList
	''' <summary>
	''' The menu, QS path, folder, code name and paging values mirror what the table property grid
	''' shows.
	''' </summary>
	Private _defaultMenu As String
	Private _defaultQSPath As String
	Private _defaultFolder As String
	Private _tableCodeName As String
	Private _pagingMethod As String
	''' <summary>
	''' The connection name taken from the selected tree node's Tag in Reload.
	''' </summary>
	Private _selectedConn As String
	Private _selectedField As String

	''' <summary>
	''' Shared baselines, set when the table properties are displayed and updated only after a
	''' handler has dealt with a change.
	''' </summary>
	Friend Shared previous_IncludeInApplication As Boolean
	Friend Shared previous_Update As Boolean

	'need to get table information again for virtual table updatable changes
	Private Sub GetUpdatedTableInfo(Optional ByVal needRefresh As Boolean = True)
		' With needRefresh the table info is fetched again from the page's schema manager. _schema
		' prefers the currently linked definition and falls back to the table info's indexer.
		' _columns changes only when a definition was found; otherwise the earlier columns stay.
		If needRefresh Then
			_tableInfo = TablePropertiesPage.scmgr.GetTableSchemaManager(TablePropertiesPage.selectedTableName, TablePropertiesPage.currentConnectionName)
		End If
		_schema = TablePropertiesPage.scmgr.GetCurrentlyLinkedTableDefinition(TablePropertiesPage.selectedTableName)
		If _schema Is Nothing Then
			_schema = _tableInfo(True)
		End If
		If _schema IsNot Nothing Then
			_columns = _schema.GetColumns
		End If
	End Sub

	'handles change in IncludeInApplication
	Friend Sub IncludeInApplicationChanged()
		' Acts only when the value differs from the baseline, and only the change to "Yes" does
		' work: confirm, validate the name, then link. Cancel, an invalid name or a link error set
		' the value back to "No". A change to "No" only moves the baseline.
		If _startingUp Then Return

		If previous_IncludeInApplication <> Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(TablePropertiesPage.tableProperties.IncludeInApplication) Then

			If TablePropertiesPage.tableProperties.IncludeInApplication.Trim.Equals("Yes") Then
				If MessageBox.Show("Including this table/view in the application will create data access code when the application is rebuilt.  No layout pages will be created.  Are you sure you want to add this table/view to your application?", "Confirm Include", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.Cancel Then
					TableProperties.IncludeInApplication_ReadOnly = False
					TablePropertiesPage.tableProperties.IncludeInApplication = "No"
				Else
					Dim mainForm As Main.MainForm = Main.MainForm.Instance

					Dim errorMsg As String = ""
					If Not SchemaManagement.TableSchemaManager.IsValidTableName(TablePropertiesPage.selectedTableName, errorMsg) Then
						MessageBox.Show("Unable to include " + TablePropertiesPage.selectedTableName + " in this application " + errorMsg, "Error Including Table", MessageBoxButtons.OK, MessageBoxIcon.Warning)
						TableProperties.IncludeInApplication_ReadOnly = False
						TablePropertiesPage.tableProperties.IncludeInApplication = "No"
					Else
						Dim dialog As StatusDialog = Nothing
						ContextManager.LockDesignerUI(dialog)
						mainForm.objMainStatusBar.Text = "Including table " + TablePropertiesPage.selectedTableName + " in application."
						' LinkTable returns a list of error messages; an empty list means the
						' table was linked, and otherwise only the first message is shown.
						Dim errorlist As ArrayList = TabUtils.LinkTable(TablePropertiesPage.selectedTableName, TablePropertiesPage.currentConnectionName, True)
						If errorlist.Count <= 0 Then
							TableProperties.IncludeInApplication_ReadOnly = True
							TablePropertiesPage.tableProperties.IncludeInApplication = TablePropertiesPage.tableProperties.IncludeInApplication
							' After linking, the schema manager is flagged for refresh, an Added
							' event is raised, and the table info is reread so that _schema
							' becomes the newly linked definition for later handlers.
							_scmgr.IsNeedsRefresh = True
							TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, Designer.AppWizardUtils.JoinConnectionTable(TablePropertiesPage.currentConnectionName, TablePropertiesPage.selectedTableName), False)
							GetUpdatedTableInfo()
						Else
							TableProperties.IncludeInApplication_ReadOnly = False
							TablePropertiesPage.tableProperties.IncludeInApplication = "No"
							MessageBox.Show(CType(errorlist(0), String), "Error Including Table", MessageBoxButtons.OK, MessageBoxIcon.Warning)
						End If
						' Reached on both the success and the error branch, balancing the
						' LockDesignerUI call above.
						ContextManager.UnLockDesignerUI()
					End If

					Me._isLinked = Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(TablePropertiesPage.tableProperties.IncludeInApplication)
				End If
			End If
			' The baseline takes whatever the grid now holds, including the "No" set back after a
			' cancel.
			previous_IncludeInApplication = Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(TablePropertiesPage.tableProperties.IncludeInApplication)

		End If
	End Sub

	'handles change in Paging Method
	Friend Sub UpdatePagingMethodChanged()
		' Writes the paging method into _schema and saves it. When the save fails, the new value
		' stays in _schema but no change event is raised and no page is marked dirty.
		If _startingUp Then Return
		Try
			Me.Cursor = Cursors.WaitCursor
			_pagingMethod = TablePropertiesPage.tableProperties.PagingMethod
			_schema.PagingMethod = _pagingMethod

			If Not (ApplicationFunctions.SaveSourceXML(_schema)) Then
				MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.")
				Return
			End If
			TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, Designer.AppWizardUtils.JoinConnectionTable(_schema.ConnectionName, _schema.TableName), False)
			PagePropertiesPage.NeedToRefresh = True
			DesignAndPreviewPage.IsDirty = True
		Catch ex As Exception
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

	'handle change in menu
	Friend Sub UpdateMenuChanged()
		' Follows the same save-and-notify pattern as the paging handler.
		If _startingUp Then Return
		Try
			Me.Cursor = Cursors.WaitCursor
			_defaultMenu = TablePropertiesPage.tableProperties.MenuName
			' An empty menu is rejected before _schema is touched, but _defaultMenu already holds
			' the empty value.
			If _defaultMenu = "" Then
				MessageBox.Show("Please specify a default menu.", "Default menu", _
				   MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			End If

			_schema.MenuName = _defaultMenu

			If Not (ApplicationFunctions.SaveSourceXML(_schema)) Then
				MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.")
				Return
			End If
			TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, Designer.AppWizardUtils.JoinConnectionTable(_schema.ConnectionName, _schema.TableName), False)
			PagePropertiesPage.NeedToRefresh = True
			DesignAndPreviewPage.IsDirty = True
		Catch ex As Exception
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

	'handle change in folder
	Friend Sub UpdateFolderChanged()
		' Checks the folder name step by step: not empty, no slashes, and only letters, digits,
		' space, hyphen or underscore, so "My Pages" passes and "a.b" fails at the dot. It then
		' tries the name on the file system before saving.
		If _startingUp Then Return
		Try
			Me.Cursor = Cursors.WaitCursor
			_defaultFolder = TablePropertiesPage.tableProperties.FolderName
			If _defaultFolder = "" Then
				MessageBox.Show("Please specify a default folder name.", "Default folder name", _
					MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			End If
			If (_defaultFolder.Contains("\") OrElse _defaultFolder.Contains("/")) Then
				MessageBox.Show("Slash is not allowed.", "Default folder name", _
					MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			End If
			Dim chars() As Char
			chars = _defaultFolder.ToCharArray
			Dim character As Char
			For Each character In chars
				If Not Char.IsLetterOrDigit(character) AndAlso character <> Chr(&H20) _
						AndAlso character <> Chr(&H2D) AndAlso character <> Chr(&H5F) Then
					MessageBox.Show("Folder name cannot contain special character(s).", "Default folder name", _
				   MessageBoxButtons.OK, MessageBoxIcon.Error)
					Return
				End If
			Next

			Try
				Dim newFolder As String
				newFolder = SharedUtils.GetApplicationDirectory + "\" + _defaultFolder
				' A folder that does not exist yet is created and at once deleted under the
				' application directory, so a name the file system refuses is reported before it
				' is saved. An existing folder skips this test.
				If Not (System.IO.Directory.Exists(newFolder)) Then
					System.IO.Directory.CreateDirectory(newFolder)
					System.IO.Directory.Delete(newFolder)
				End If

			Catch e As Exception
				MessageBox.Show(e.Message, "Create directory", _
				   MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			End Try

			_schema.FolderName = _defaultFolder

			If Not (ApplicationFunctions.SaveSourceXML(_schema)) Then
				MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.")
				Return
			End If
			TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, Designer.AppWizardUtils.JoinConnectionTable(_schema.ConnectionName, _schema.TableName), False)
			PagePropertiesPage.NeedToRefresh = True
			DesignAndPreviewPage.IsDirty = True

		Catch ex As Exception
		Finally
			Me.Cursor = Cursors.Default
		End Try

	End Sub

	'handler for change in QSPath
	Friend Sub UpdateQSPathChanged()
		' Besides the usual save and notify, it sets the "RegenerateAll" option. The design page
		' is marked dirty only when the main form has one open.
		If _startingUp Then Return
		Try
			Me.Cursor = Cursors.WaitCursor
			_defaultQSPath = TablePropertiesPage.tableProperties.QSPath
			_schema.QSPath = _defaultQSPath

			If Not (ApplicationFunctions.SaveSourceXML(_schema)) Then
				MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.")
				Return
			End If
			TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, Designer.AppWizardUtils.JoinConnectionTable(_schema.ConnectionName, _schema.TableName), False)
			PagePropertiesPage.NeedToRefresh = True
			Designer.AppInfoSettings.Current.SetOptionValue("RegenerateAll", "True", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
			If Main.MainForm.Instance IsNot Nothing AndAlso Main.MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
				DesignAndPreviewPage.IsDirty = True
			End If

		Catch ex As Exception
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

	'Handle change in updatable
	Friend Sub UpdatableChanged()
		' Acts only when the Yes/No value differs from the baseline. A read-only database or a
		' table without a primary key sets the value back to "No"; those early returns leave
		' previous_Update unchanged.
		If _startingUp Then Return

		Try
			If previous_Update <> Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(TablePropertiesPage.tableProperties.AllowInsertUpdateDelete) Then
				Me.Cursor = Cursors.WaitCursor


				If Designer.SchemaLookup.IsReadOnlyDatabase(_schema.ConnectionName) Then
					MessageBox.Show("You cannot check the allow insert, update, and delete on this table or view because the table is readonly.", "Cannot allow insert, update, and delete.", _
				   MessageBoxButtons.OK, MessageBoxIcon.Information)
					' _startingUp is raised around the reset so that, if the assignment raises
					' this handler again, that call returns at once.
					_startingUp = True
					TablePropertiesPage.tableProperties.AllowInsertUpdateDelete = "No"
					_startingUp = False
					Return
				End If
				If Not _schema.HasPrimayKey Then
					MessageBox.Show("You need to set a virtual primary key before you can allow insert, update, and delete on this table or view.", "Cannot allow insert, update, and delete.", _
				   MessageBoxButtons.OK, MessageBoxIcon.Information)
					_startingUp = True
					TablePropertiesPage.tableProperties.AllowInsertUpdateDelete = "No"
					_startingUp = False
					Return
				End If

				' The table's read-only state is the inverse of the Yes/No choice: "Yes" clears
				' read-only.
				_schema.SetReadOnlyInformation(Not Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(TablePropertiesPage.tableProperties.AllowInsertUpdateDelete))

				Try
					If Not (ApplicationFunctions.SaveSourceXML(_schema)) Then
						MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.")
						Return
					End If
					' This handler raises an Added event, where the other setting handlers raise
					' Changed.
					TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, Designer.AppWizardUtils.JoinConnectionTable(_schema.ConnectionName, _schema.TableName), False)
				Catch ex As Exception
				End Try

				' These steps and the baseline update are skipped when SaveSourceXML fails,
				' because of the Return inside the inner Try.
				_scmgr.IsNeedsRefresh = True

				GetUpdatedTableInfo()
				previous_Update = Dialogs.FieldPropertiesDialog.ConvertYesNoToBoolean(TablePropertiesPage.tableProperties.AllowInsertUpdateDelete)
			End If
		Catch ex As Exception
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

	'handle the query dialog
	Friend Sub QueryDialog()

		' Opens the page builder wizard titled with the current table name. After OK the database
		' tree is refreshed, and when the wizard used a different connection from this node's,
		' that connection's table node is selected.
		Dim pageTitle As String = TablePropertiesPage.currentSchema.TableName
		Dim pageWizardDialog As New PageBuilderWizardDialog(pageTitle, True, "")
		If pageWizardDialog.InitializedSuccessfully Then
			If pageWizardDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
				Dim sm As SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
				Dim pageName As String = Me._schema.TableName
				Dim connectionName As String = pageWizardDialog.CurrentDBConnection.ConnectionName

				Main.MainForm.Instance.objTreeView.RefreshDatabaseNode(True, True)
				If connectionName <> _selectedConn Then
					Main.MainForm.Instance.objTreeView.SelectTableNode(connectionName, pageName)
				Else
					Dim tmgr As TableSchemaManager = sm.GetTableSchemaManager(pageName, connectionName)
				End If
			End If
		End If

	End Sub

	'handle map field dialog
	Friend Sub MapFieldDialog()
		Dim mainForm As Main.MainForm = Main.MainForm.Instance
		Dim tNode As DesignerTreeNode = CType(mainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode)

		Dim renameDialog As Dialogs.FieldRenameDialog

		Dim tmpFieldName As String = ""
		' Removes the status suffixes from the node text to get the field name, so "Price
		' (renamed)" becomes "Price".
		tmpFieldName = tNode.Text.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim
		_tableInfo = TablePropertiesPage.scmgr.GetTableSchemaManager(TablePropertiesPage.selectedTableName, TablePropertiesPage.currentConnectionName)
		renameDialog = New Dialogs.FieldRenameDialog(_tableInfo, tmpFieldName)

		renameDialog.ShowDialog()

		If renameDialog.DialogResult = DialogResult.OK Then
			' After a rename, fieldStatus and the mapping state are rebuilt before the tree is
			' refreshed.
			InitializeChanges(_scmgr, _tableInfo, _selectedField, TablePropertiesPage.fieldProperties)
			'First find the 'selected field' child node in the field list node
			Dim selectedFieldNodeIndex As Integer = Main.MainForm.Instance.objTreeView.SelectedNode.Index
			Dim fieldNode As DesignerTreeNode = CType(Main.MainForm.Instance.objTreeView.SelectedNode.Parent, DesignerTreeNode)
			Main.MainForm.Instance.objTreeView.SelectedNode = fieldNode
			Main.MainForm.Instance.objTreeView.RefreshFieldNode(fieldNode)
			Main.MainForm.Instance.objTreeView.SelectedNode = Main.MainForm.Instance.objTreeView.SelectedNode.Nodes(selectedFieldNodeIndex)
		End If
	End Sub

	''' <summary>
	''' Runs only when the page has a current schema, and makes IncludeInApplication read-only for
	''' VIRTUAL tables. For orange nodes it rebuilds fieldStatus and _columnsInDatabase and sets
	''' whether MappedField can be edited. Any exception ends it without a message.
	''' </summary>
	Friend Sub InitializeChanges(ByVal scmgr As SchemaManager, ByVal tableInfo As TableSchemaManager, ByVal selectedField As String, ByRef fieldProperties As FieldProperties)
		Try
			If TablePropertiesPage.currentSchema IsNot Nothing Then

				Dim currentTableDef As XmlTableDefinition = TablePropertiesPage.currentSchema
				Me._isLinked = Not IsNothing(currentTableDef)
				TableProperties.IncludeInApplication_ReadOnly = TablePropertiesPage.currentSchema.Type = Definition.TABLETYPES.VIRTUAL
				FieldProperties.MappedField_ReadOnly = True

				If TablePropertiesPage.currentSelectedNode.ForeColor = Color.Orange AndAlso Not currentTableDef Is Nothing Then

					'its changed
					Dim connection As BaseClasses.Configuration.DatabaseConnection
					Dim connections As DatabaseConnectionList = New GalvaVik.Designer.DatabaseConnectionList
					Dim server As String, database As String
					For Each connection In connections.GetArrayList
						' Connection names are compared in invariant upper case. If none matches,
						' server and database stay Nothing and the lookup by table name and
						' connection name below is the fallback.
						If BaseClasses.Utils.StringUtils.InvariantUCase(connection.ConnectionName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(TablePropertiesPage.currentConnectionName)) Then
							server = connection.DatabaseServer
							database = connection.DatabaseName
							Exit For
						End If
					Next
					_tableInfo = scmgr.GetTableSchemaManager(server, database, TablePropertiesPage.selectedTableName)
					If _tableInfo Is Nothing Then
						_tableInfo = scmgr.GetTableSchemaManager(TablePropertiesPage.selectedTableName, TablePropertiesPage.currentConnectionName)
					End If
					Dim colInDB As ColumnDefinition
					Dim mig As ColumnSchemaChanges.MigrationAction
					' see if it is added

					Dim list As New ArrayList
					fieldStatus = New Hashtable

					FieldProperties.MappedField_ReadOnly = (Not _tableInfo.TableMigrationAction = TableSchemaManager.MigrationAction.ReLink)
					_columns = currentTableDef.GetColumns
					colInDB = Nothing
					Dim numDeleted As Integer
					Dim index As Integer

					Dim dbcol As ColumnDefinition

					Dim schemaTableDef As XmlTableDefinition = _tableInfo.TableDefintionAccordingToSchema
					If IsNothing(schemaTableDef) Then
						schemaTableDef = currentTableDef
					End If
					_columnsInDatabase = schemaTableDef.GetColumns

					dbcol = Nothing
					numDeleted = 0
					' numDeleted counts the database-side columns that have no design-time column
					' of the same unique name.
					For index = _columnsInDatabase.Length - 1 To 0 Step -1
						dbcol = _columnsInDatabase(index)
						colInDB = TabUtils.FindColumn(_columns, dbcol.UniqueName)
						If IsNothing(colInDB) Then
							numDeleted += 1
						End If
					Next
					Dim mappedField As Boolean = False

					For index = 0 To _columns.Length - 1
						colInDB = _columns(index)
						' Every design-time column gets its action. Hashtable.Add throws on a
						' duplicate key, so a database column added below under a name already
						' present ends the method through the outer Catch.
						fieldStatus.Add(colInDB.UniqueName, _tableInfo.GetColumnAction(colInDB))
					Next
					If Not mappedField Then
						FieldProperties.MappedField_ReadOnly = True
					End If
					For index = 0 To _columnsInDatabase.Length - 1
						dbcol = _columnsInDatabase(index)
						If Not IsNothing(dbcol) Then
							Dim testchange As String = dbcol.UniqueName
							Select Case _tableInfo.GetColumnAction(dbcol)
								Case ColumnSchemaChanges.MigrationAction.Add
									' Of the database-side columns only Add and Rename actions are
									' recorded, which covers columns that exist only in the
									' database.
									fieldStatus.Add(dbcol.UniqueName, _tableInfo.GetColumnAction(dbcol))
								Case ColumnSchemaChanges.MigrationAction.None
									testchange = "   " + testchange
								Case ColumnSchemaChanges.MigrationAction.Rename
									fieldStatus.Add(dbcol.UniqueName, _tableInfo.GetColumnAction(dbcol))

								Case Else
							End Select
						End If
					Next
					mig = CType(fieldStatus(selectedField), ColumnSchemaChanges.MigrationAction)

					Dim doUpdate As Boolean = False

					' The selected field's action decides the mapping state: Add and Rename leave
					' MappedField editable, and every other action keeps it read-only.
					Select Case mig
						Case ColumnSchemaChanges.MigrationAction.Add, ColumnSchemaChanges.MigrationAction.Rename
							FieldProperties.MappedField_ReadOnly = False
							doUpdate = True
						Case ColumnSchemaChanges.MigrationAction.Change
							FieldProperties.MappedField_ReadOnly = True
							doUpdate = True
						Case ColumnSchemaChanges.MigrationAction.Delete
							FieldProperties.MappedField_ReadOnly = True
							doUpdate = True
						Case ColumnSchemaChanges.MigrationAction.None
							FieldProperties.MappedField_ReadOnly = True

					End Select
					If IsNothing(dbcol) Then
						dbcol = colInDB
					End If

				End If

			End If
		Catch
		End Try
	End Sub

#Region "Other prop"
	Private _isEditable As Boolean
	Private _originalSourceCode As String

#End Region


	Private _rowHeader As UserControl
	Private _rows As ArrayList

	''' <summary>
	''' Design-time columns of the linked or current definition; _columnsInDatabase below holds the
	''' columns of the definition as read from the schema.
	''' </summary>
	Private _columns() As ColumnDefinition
	Private _columnsInDatabase() As ColumnDefinition

	Friend Const WIDTH_MULTIPLIER As Decimal = 1

End Class
End Namespace
