' A binder form for a table-statistic tag: the user picks a server, database and table, then a
' field, and chooses Count or Sum. The constructor wires the table group's combo boxes, restores
' the stored table selection, sets the radio buttons and fills the field list. Later table changes
' link the table if needed and reload the fields only when the table differs from
' _currentTableName. SaveBindings writes the table attribute and the field and function
' passthroughs, then defers to the base class.
#Region "Imports statements"

Option Strict On
Option Explicit On
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Designer

#End Region

Namespace DesignerUI

	Partial Friend Class TableStatisticStyleBinder

#Region "Member vars"

		''' <summary>
		''' These constants are the attribute and passthrough keys and the two function values saved
		''' by SaveBindings.
		''' </summary>
		Private Const TABLENAME_ATTRIBUTE As String = "TableName"
		Private Const TABLESTAT_TYPE As String = "QueryFunction"
		Private Const FIELDNAME_ATTRIBUTE As String = "QueryParameters"
		Private Const COUNT As String = "Count"
		Private Const SUM As String = "Sum"
		''' <summary>
		''' Holds the table whose fields are currently loaded, so the table-change handler reloads
		''' the field list only on a real change.
		''' </summary>
		Private _currentTableName As String = ""

#End Region

#Region "DB Form Structure"

		Private WithEvents cmbQueryPanelTableSelector As ComboBox

#End Region

		Friend Sub New()
			MyBase.New()
			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call
		End Sub

		Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As Cdf.ComponentDefinition)
			MyBase.New(node, cbf, "TableStatistic")

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			' Handlers are attached here, before InitializeTableList makes its selections, so any
			' SelectedIndexChanged those selections raise reaches them.
			CustomizeDBTblGrp()

			InitializeTableList()

			' With no linked tables, every binding control is hidden and only the explanatory
			' label stays visible.
			If GalvaVik.Designer.ApplicationFunctions.GetLinkedTables(True, True).Count < 1 Then
				lblNoLinkedTables.Text = "This application currently has no linked database tables." & vbCrLf & "Binding of FieldValue tags requires at least one linked table."
				gbxDisplay.Visible = False
				tblDBGrp.Visible = False
				pnlRBs.Visible = False
				lblField.Visible = False
				cmbField.Visible = False
			Else
				lblNoLinkedTables.Visible = False

				Dim passThrough As String = GetPassthrough(TABLESTAT_TYPE)

				' define default
				Dim paramTypeAttributeVal As String = CType(node.TypeParam, String)
				' An empty type parameter on the node falls back to Count.
				If paramTypeAttributeVal = "" Then
					paramTypeAttributeVal = COUNT
				End If

				' A stored passthrough wins over the node's type parameter. The comparison ignores
				' case, and any value other than Count (for example "Average") checks Sum.
				If passThrough <> "" Then
					If StringUtils.InvariantLCase(passThrough) = StringUtils.InvariantLCase(COUNT) Then
						rbtnCount.Checked = True
					Else
						rbtnSum.Checked = True
					End If
				Else
					If StringUtils.InvariantLCase(paramTypeAttributeVal) = StringUtils.InvariantLCase(COUNT) Then
						rbtnCount.Checked = True
					Else
						rbtnSum.Checked = True
					End If
				End If

				Dim fieldName As String = GetPassthrough(FIELDNAME_ATTRIBUTE)
				Dim table As String = BinderUtils.GetSelectedItemValue(tblDBGrp.cmbTable)

				PopulateFieldList(fieldName, table, cmbField, "", True, True)

				' Recorded after the field list is filled, so a later table event for the same
				' table does not reload it.
				_currentTableName = BinderUtils.GetSelectedItemValue(tblDBGrp.cmbTable)
			End If

		End Sub

		Private Sub CustomizeDBTblGrp()
			Dim selectTableStr As String = "Select a table"

			tblDBGrp.InfoTipTable.InfoText = selectTableStr

			AddHandler tblDBGrp.cmbServers.SelectedIndexChanged, AddressOf Me.On_tblDBGrp_cmb_Server_SelectedIndexChanged
			AddHandler tblDBGrp.cmbDatabase.SelectedIndexChanged, AddressOf Me.On_tblDBGrp_cmb_Database_SelectedIndexChanged
			AddHandler tblDBGrp.cmbTable.SelectedIndexChanged, AddressOf Me.On_tblDBGrp_cmb_Table_SelectedIndexChanged

			tblDBGrp.InitializeServerList(GalvaVik.Designer.SchemaManagement.Common.SchemaMgr, True, Nothing, Nothing)
		End Sub

		Private Sub InitializeTableList()
			Dim tableName As String = ""

			' The tag's own Table attribute takes precedence; the parent compositor's is used only
			' when that attribute is empty.
			If GetAttribute("Table") <> "" Then
				tableName = GetAttribute("Table")
			ElseIf Not (ParentCompositor) Is Nothing AndAlso _
				ParentCompositor.IsAttributePresent("Table") AndAlso ParentCompositor.GetAttribute("Table", Nothing) <> "" Then
				tableName = ParentCompositor.GetAttribute("Table", Nothing)
			End If

			If tableName.Trim <> "" Then
				' Note that even if we are not in the linked mode, we want to retain the selection
				' so that in the case of tag selection menu from the screen designer, the tag would
				' point to the same table
				_currentTableName = tableName

				Dim tableDefinition As XmlTableDefinition = GalvaVik.Designer.ApplicationFunctions.GetTableData(tableName, False)

				If Not IsNothing(tableDefinition) AndAlso Not IsNothing(tableDefinition.Connection) Then
					Dim databaseConnection As BaseClasses.Configuration.DatabaseConnection = tableDefinition.Connection

					' The selection cascades: the database is tried only if the server was found,
					' and the table only if the database was found.
					Dim numServers As Integer = tblDBGrp.SelectServer(databaseConnection.DatabaseServerDisplayName, False)
					If numServers > 0 Then
						Dim numDBs As Integer = tblDBGrp.SelectDatabase(databaseConnection.DatabaseName, False)
						If numDBs > 0 Then
							tblDBGrp.SelectTable(tableName, False)
						End If
					End If
				End If
			End If
		End Sub

		Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)
			Dim tblSelected As String
			Dim serverSelected As String
			Dim DBSelected As String

			' Placeholder entries count as no selection, compared case-insensitively. For example,
			' a table chosen under "<Please select a server>" still saves an empty Table
			' attribute.
			tblSelected = BinderUtils.GetSelectedItemValue(tblDBGrp.cmbTable)
			serverSelected = BinderUtils.GetSelectedItemValue(tblDBGrp.cmbServers)
			DBSelected = BinderUtils.GetSelectedItemValue(tblDBGrp.cmbDatabase)

			If Not IsNothing(tblSelected) Then
				If StringUtils.InvariantUCase(tblSelected).Equals(StringUtils.InvariantUCase("<Please select a table>")) Then
					tblSelected = ""
				ElseIf StringUtils.InvariantUCase(serverSelected).Equals(StringUtils.InvariantUCase("<Please select a server>")) Then
					tblSelected = ""
				ElseIf StringUtils.InvariantUCase(DBSelected).Equals(StringUtils.InvariantUCase("<Please select a database>")) Then
					tblSelected = ""
				End If
			Else
				tblSelected = ""
			End If

			SetAttribute("Table", tblSelected)
			' The function is saved as Count when that radio is checked and otherwise as Sum, so
			' exactly one of the two is always written.
			SetPassthrough(FIELDNAME_ATTRIBUTE, BinderUtils.GetSelectedItemValue(cmbField), True)
			If rbtnCount.Checked Then
				SetPassthrough(TABLESTAT_TYPE, COUNT, True)
			Else
				SetPassthrough(TABLESTAT_TYPE, SUM, True)
			End If

			' The base save runs last, after this form's attributes and passthroughs are set.
			MyBase.SaveBindings(deviceSize)
		End Sub

		Private Sub On_tblDBGrp_cmb_Server_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
			tblDBGrp.OnCmbServer_SelectedIndexChanged()
		End Sub

		Private Sub On_tblDBGrp_cmb_Database_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
			tblDBGrp.On_CmbDatabase_SelectedIndexChanged(True)
		End Sub

		Private Sub On_tblDBGrp_cmb_Table_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
			' The field handling runs only when the table group reports that the change should
			' proceed.
			If tblDBGrp.OnCmbTable_SelectedIndexChanged(False) Then
				cmbTableViewQuery_SelectedValueChanged(tblDBGrp)
			End If
		End Sub

		Private Sub cmbTableViewQuery_SelectedValueChanged(ByVal tableDBGrp As Global.GalvaVik.tableDatabaseGroup)
			Dim errString As String = ""
			Dim localChosenTable As String = ""
			Dim dbConn As BaseClasses.Configuration.DatabaseConnection
			Dim tblSelected As String = BinderUtils.GetSelectedItemValue(tblDBGrp.cmbTable)
			dbConn = tableDBGrp.GetDBConnectionForSpecifiedTableInDropDown(tblSelected)

			' link new table if necessary
			LinkTableIfNecessary()

			Try
				Dim sm As SchemaManager = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr
				XmlTableDefinition.SetInUse(sm.GetCurrentlyLinkedTableDefinition(tblSelected), Nothing, "", True)
			Catch ex As Exception
				' Ignore any exceptions.  Putting the call here anyway
				' forces the table to be Linked and Caching if it is not
				' already so.
			End Try

			' The stored field name is passed again so it can be reselected if the new table has
			' it.
			If tblSelected <> _currentTableName Then
				_currentTableName = tblSelected
				PopulateFieldList(GetPassthrough(FIELDNAME_ATTRIBUTE), tblSelected, cmbField, "", True, True)
			End If
		End Sub

		Friend Function LinkTableIfNecessary() As Boolean
			' If the table is already linked this returns True without contacting a server;
			' otherwise it returns whatever LinkNewServer(False) reports.
			If tblDBGrp.IsSelectedTableLinked Then Return True
			Return tblDBGrp.LinkNewServer(False)
		End Function

	End Class

End Namespace
