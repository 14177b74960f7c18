Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports ForeignKey = GalvaVik.Designer.SchemaManagement.ForeignKey
Imports GalvaVik.Designer.EdmxDom

Namespace Designer

	''' <summary>
	''' Rebuilds one table's entries in the EDMX file shared by its database. Each run removes this
	''' table's storage, conceptual and mapping entries by name and writes them again, leaving other
	''' tables' entries in place.
	''' </summary>
	Friend Class EdmxGenerator
		Private tableDef As SchemaManagement.XmlTableDefinition
		Private tableDefChanged As Boolean
		Private messageDelegate As StatusMessageEventHandler
		Private incrementDelegate As BuildStatusDialog.IncrementCounterDelegate
		Private edmx As TEdmx
		Private tRun As TRuntime
		Private tDes As TDesigner
		Private SSDLentContainer As EntityContainer
		Private CSDLentContainer As EntityContainer1
		Private databaseName As String
		Private modelName As String
		Private entitiesName As String

		Friend Sub New(ByVal tableName As String, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
			Dim entry As DataAccessBuilder.CacheEntry = CacheUtils.GetDataAccessBuilderData(tableName)
			Me.tableDef = entry.TableDef
			Me.tableDefChanged = False
			Me.messageDelegate = messageDelegate
			Me.incrementDelegate = incrementDelegate
			Me.edmx = New TEdmx
			Me.tRun = Nothing
			Me.tDes = Nothing
			Me.SSDLentContainer = Nothing
			Me.CSDLentContainer = Nothing
			Me.databaseName = entry.TableDef.Connection.DatabaseName
			' The model name depends only on the database name, so every table of one database
			' writes into the same .edmx file.
			Me.modelName = NamingPolicy.GetEntityFrameworkModelName(Me.databaseName)
			' The connection name becomes both the conceptual container name and
			' CdmEntityContainer in the mappings, and the two must agree.
			Me.entitiesName = tableDef.ConnectionName
		End Sub

		''' <summary>
		''' Returns the EDMX path, or Nothing when the server is not SQL Server and no file was
		''' written.
		''' </summary>
		Friend Function Generate() As String
			Dim edmxFile As String = GetEdmxFileName()
			' LoadFromFile and SaveToFile report failure through err, which is then thrown.
			Dim err As Exception = New Exception

			' Only support MS SQL Server through connection, for now
			If tableDef.Connection.TypeOfServer <> DatabaseConnection.ServerType.MS_SQL_SERVER AndAlso tableDef.Connection.TypeOfServer <> DatabaseConnection.ServerType.MS_SQL_SERVER Then
				' Return nothing to indicate EDMX file not generated, because we do not support
				Return Nothing
			End If

			' Load the existing EDMX file
			If System.IO.File.Exists(edmxFile) Then
				If Not TEdmx.LoadFromFile(edmxFile, Me.edmx, err) Then
					Throw err
				Else
					' If the file holds more than one runtime or designer section, the last of
					' each is used.
					For Each e As Object In Me.edmx.Items
						If TypeOf (e) Is TRuntime Then
							Me.tRun = CType(e, TRuntime)
						ElseIf TypeOf (e) Is TDesigner Then
							Me.tDes = CType(e, TDesigner)
						End If
					Next
				End If
			End If

			' Create the missing parts from scratch
			If Me.tRun Is Nothing Then
				Me.tRun = New TRuntime
				Me.edmx.Items.Add(Me.tRun)
			End If
			If Me.tDes Is Nothing Then
				Me.tDes = New TDesigner
				Me.edmx.Items.Add(Me.tDes)
			End If
			If Me.SSDLentContainer Is Nothing Then
				Me.SSDLentContainer = New EntityContainer
			End If
			If Me.CSDLentContainer Is Nothing Then
				Me.CSDLentContainer = New EntityContainer1
			End If

			' Virtual tables get no storage entities, sets or associations; only the conceptual
			' model and the mappings are written for them. This step must run before GenerateCSDL
			' and GenerateMSL, because GenerateSSDLEntityType can mark columns as primary keys and
			' those steps read that flag.
			If tableDef.Type <> Definition.TABLETYPES.VIRTUAL Then
				' Generate SSDL for the table
				'
				Me.GenerateSSDL()

				' Sort entries to make them generate in certain kinda same order each time,
				' so less confuse us 
				Me.SSDLentContainer.Items.Sort(AddressOf EntityContainerItemsComparison)
				Me.tRun.StorageModels.Schema.EntityType.Sort(AddressOf EntityTypeComparison)
				Me.tRun.StorageModels.Schema.Association.Sort(AddressOf AssociationComparison)
			End If

			' Generate CSDL for the table
			'
			Me.GenerateCSDL()

			' Sort entries to make them generate in certain kinda same order each time,
			' so less confuse us 
			Me.CSDLentContainer.Items.Sort(AddressOf EntityContainer1ItemsComparison)
			Me.tRun.ConceptualModels.Schema.EntityType.Sort(AddressOf EntityType1Comparison)
			Me.tRun.ConceptualModels.Schema.Association.Sort(AddressOf Association1Comparison)

			' Generate MSL for the table
			'
			Me.GenerateMSL()

			' Sort entries to make them generate in certain kinda same order each time,
			' so less confuse us 
			Me.tRun.Mappings.Mapping.EntityContainerMapping.Items.Sort(AddressOf EntityContainerMappingComparison)

			' Save back to definition file if we made any change on it
			'
			If Me.tableDefChanged AndAlso Not ApplicationFunctions.SaveSourceXML(Me.tableDef) Then
				Throw New Exception("Unable to update table definition for " & Me.tableDef.TableName)
			End If

			' Save EDMX file
			'
			If Not Me.edmx.SaveToFile(edmxFile, err) Then
				Throw err
			Else
				' Result EDMX file path and name
				Return edmxFile
			End If
		End Function

		Friend Function GetEdmxFileName() As String
			' No separator is inserted, so GetDataAccessDir must end with one. For example, the
			' model Sales gives the data access directory followed directly by Sales.edmx.
			Return DataAccessGenerator.GetDataAccessDir() & Me.modelName & ".edmx"
		End Function

		Private Sub GenerateSSDL()
			Dim entity As TSchema = Me.tRun.StorageModels.Schema
			entity.Namespace = Me.modelName & ".Store"
			entity.Alias = "Self"
			entity.Provider = "System.Data.SqlClient"
			' The manifest token is "2005" for both accepted server types.
			entity.ProviderManifestToken = "2005"
			If entity.EntityContainer.Count = 0 Then
				Me.SSDLentContainer.Name = Me.modelName & "StoreContainer"
				entity.EntityContainer.Add(Me.SSDLentContainer)
			End If
			' A container already in the file wins over the new one and keeps its name.
			' GenerateMSL always sets StorageEntityContainer to the model name plus
			' "StoreContainer", which is the name given only to a container created here.
			Me.SSDLentContainer = entity.EntityContainer(0)
			entity = Nothing

			Me.GenerateSSDLEntityContainerEntitySet()
			Me.GenerateSSDLEntityType()
		End Sub

		' Product the <EntitySet Name="Product" EntityType="SSDL_CodeFirst.Store.Product" Schema="Production" store:Type="Views" store:Name="Product" />
		' to EntityContainer block in SSDL
		'
		Private Sub GenerateSSDLEntityContainerEntitySet()
			' Remove the existing Table EntitySet if any
			'
			For Each item As Object In Me.SSDLentContainer.Items
				If TypeOf (item) Is EntityContainerEntitySet Then
					Dim ces As EntityContainerEntitySet = item

					If ces.Name = Me.tableDef.TableName Then
						Me.SSDLentContainer.Items.Remove(ces)
						' Only the first entry with this name is removed. The loop must stop right
						' after Remove, because the collection being enumerated has just changed;
						' the other removal loops in this class follow the same rule.
						Exit For
					End If
				End If
			Next

			' Generate new Table EntitySet
			'
			Dim entitySetEntitySet As New EntityContainerEntitySet

			With entitySetEntitySet
				.Name = Me.tableDef.TableName
				' This name must match the storage namespace set in GenerateSSDL followed by the
				' entity type name set in GenerateSSDLEntityType.
				.EntityType = Me.modelName & ".Store." & Me.tableDef.TableName
				If Me.tableDef.Type = Definition.TABLETYPES.VIEW Then
					' For View type
					.Type = TSourceType.Views
					.TypeSpecified = True
					.Schema1 = Me.tableDef.Owner
					.Name1 = Me.tableDef.TableName
				Else
					' For Table type
					.Type = TSourceType.Tables
					.TypeSpecified = True
					.Schema = Me.tableDef.Owner
				End If
			End With

			' Build the DefiningQuery for a view
			'
			If Me.tableDef.Type = Definition.TABLETYPES.VIEW Then
				' Using string builder to hold the SELECT statement
				'
				Dim stringBuilder As New System.Text.StringBuilder
				With stringBuilder
					.Append("SELECT ")
					.AppendLine()
					Dim start As Boolean = True

					' Loop though all fields for this table
					For Each col As ColumnDefinition In Me.tableDef.GetColumns()
						' Add a separator before every field but the first
						If Not start Then
							.Append(",")
							.AppendLine()
						End If

						' For a view V owned by dbo with columns A and B, the lines are "SELECT",
						' "[V].[A] AS [A],", "[V].[B] AS [B]" and "FROM [dbo].[V] AS [V]". With no
						' columns the select list is empty.
						.AppendFormat("       [{0}].[{1}] AS [{2}]", Me.tableDef.TableName, col.UniqueName, col.UniqueName)

						' Remember we no longer at the first item so we need comma for the following field
						start = False
					Next
					.AppendLine()
					.AppendFormat("       FROM [{0}].[{1}] AS [{2}]", Me.tableDef.Owner, Me.tableDef.TableName, Me.tableDef.TableName)
				End With

				entitySetEntitySet.DefiningQuery = stringBuilder.ToString
			End If

			' Adding the EntitySet into EntityContainer
			'
			Me.SSDLentContainer.Items.Add(entitySetEntitySet)
		End Sub

		' Product the 
		'	<EntityType Name="Product">
		'		<Key>
		'			<PropertyRef Name="Product_Id" />
		'		</Key>
		'		<Property Name="Category_Id" Type="int" />
		'		<Property Name="Product_Id" Type="int" Nullable="false" StoreGeneratedPattern="Identity" />
		'		<Property Name="Price" Type="decimal" Precision="18" Scale="2" />
		'		<Property Name="Product_Name" Type="nvarchar" MaxLength="50" />
		'		<Property Name="Category_Id1" Type="int" />
		'	</EntityType>
		' to Schema block in SSDL
		'
		Private Sub GenerateSSDLEntityType()
			For Each entityType As TEntityType In Me.tRun.StorageModels.Schema.EntityType
				If entityType.Name = Me.tableDef.TableName Then
					' The existing entry will be remove and we will write the entry from scratch
					Me.tRun.StorageModels.Schema.EntityType.Remove(entityType)
					Exit For
				End If
			Next

			' Generate the Table
			'
			Dim entityType2 As New TEntityType
			entityType2.Name = Me.tableDef.TableName

			' Product the properties for the table
			'
			Dim allPrimaryKeysNullable As Boolean = Not Me.tableDef.HasPrimayKey
			Dim aNotNull As Boolean = False
			For Each column As ColumnDefinition In Me.tableDef.GetColumns()
				If column.NotNull Then
					aNotNull = True
					Exit For
				End If
			Next

			For Each column As ColumnDefinition In Me.tableDef.GetColumns()
				Dim entityProperty As New TEntityProperty
				With entityProperty
					.Name = column.UniqueName
					.Type = column.DatabaseType				' Already convert to EDM type like 'nvarchar' in SchemaLoader
					.Nullable = Not column.NotNull
					.Documentation = Nothing
					If column.Identity Then
						.StoreGeneratedPattern = TStoreGeneratedPattern.Identity
						.StoreGeneratedPatternSpecified = True
					ElseIf column.ComputedInDataBase Then
						.StoreGeneratedPattern = TStoreGeneratedPattern.Computed
						.StoreGeneratedPatternSpecified = True
					End If
					If Me.ShouldOutputMaxlength(column.DatabaseType) Then
						.MaxLength = column.LengthSet
					End If
				End With
				entityType2.Items.Add(entityProperty)

				' A column is a key if it is a primary key or a virtual primary key. When the
				' table has no primary key, every NOT NULL column is a key instead. The conceptual
				' key uses the same rule.
				If column.PrimaryKey Or column.VirtualPrimayKey OrElse (allPrimaryKeysNullable AndAlso column.NotNull) Then
					Dim propertyRef As New TPropertyRef
					propertyRef.Name = column.UniqueName
					If entityType2.Key() Is Nothing Then
						entityType2.Key = New TEntityKeyElement
					End If
					entityType2.Key.PropertyRef.Add(propertyRef)
					' A table with no declared primary key uses all its NOT NULL columns as the
					' key. Those columns are written back to the table definition as user-set
					' virtual primary keys, and tableDefChanged makes Generate save the
					' definition.
					If allPrimaryKeysNullable Then
						column.PrimaryKey = True
						column.VirtualPrimayKey(XmlDefinition.DataSources.User) = True
						Me.tableDefChanged = True
					End If
				End If
			Next

			' Generate the AssociationEnds for Table
			'
			' Get all Foreign Keys using the explicit relationships
			'
			Dim foreignKeys As ArrayList = Me.tableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)

			For Each fkey As ForeignKey In foreignKeys
				Me.GenerateSSDLEntityContainerAssociation(fkey)
				Me.GenerateSSDLAssociation(fkey)
			Next

			' Sort the properties of the EntityType
			'
			entityType2.Items.Sort(AddressOf EntityTypeItemsComparison)

			' Key stays Nothing when no column qualified, for example a table with no primary key
			' whose columns are all nullable.
			If Not IsNothing(entityType2.Key) Then
				entityType2.Key.PropertyRef.Sort(AddressOf PropertyRefComparison)
			End If

			Me.tRun.StorageModels.Schema.EntityType.Add(entityType2)
		End Sub

		' Product the AssociationSet for the foreign key
		' to the EntityContainer block in SSDL
		'
		Private Sub GenerateSSDLEntityContainerAssociation(ByVal fk As ForeignKey)
			Dim foreignKeyName As String = EdmNamingPolicy.GetForeignKeyName(fk.Name)
			Dim associationSet As EntityContainerAssociationSet
			Dim associationSetEnd1 As EntityContainerAssociationSetEnd = New EntityContainerAssociationSetEnd
			Dim associationSetEnd2 As EntityContainerAssociationSetEnd = New EntityContainerAssociationSetEnd

			' Generate the Association into EntityContainer
			'
			For Each item As Object In Me.SSDLentContainer.Items
				If TypeOf (item) Is EntityContainerAssociationSet Then
					associationSet = item
					If associationSet.Name = foreignKeyName Then
						Me.SSDLentContainer.Items.Remove(associationSet)
						Exit For
					End If
				End If
			Next

			' Generate new Association
			'
			associationSet = New EntityContainerAssociationSet
			associationSet.Name = foreignKeyName
			associationSet.Association = Me.modelName & ".Store." & foreignKeyName

			associationSetEnd1.Role = fk.ParentTable
			associationSetEnd1.EntitySet = fk.ParentTable
			If fk.ChildTableName = fk.ParentTable Then
				' In a self-reference both roles would carry the table name, so "1" is appended to
				' the child role to keep them distinct. For example, Employee to Employee gives
				' the roles Employee and Employee1. The same suffix rule appears in the store,
				' conceptual and mapping code, and the role names must agree across all of them.
				associationSetEnd2.Role = fk.ChildTableName & "1"
			Else
				associationSetEnd2.Role = fk.ChildTableName
			End If
			associationSetEnd2.EntitySet = fk.ChildTableName

			associationSet.End.Add(associationSetEnd1)
			associationSet.End.Add(associationSetEnd2)

			Me.SSDLentContainer.Items.Add(associationSet)
		End Sub

		' Generate the Association into Schema in SSDL in .EDMX file
		'
		Private Sub GenerateSSDLAssociation(ByVal fk As ForeignKey)
			Dim foreignKeyName As String = EdmNamingPolicy.GetForeignKeyName(fk.Name)
			Dim association As TAssociation
			Dim associationEnd1 As TAssociationEnd = New TAssociationEnd
			Dim associationEnd2 As TAssociationEnd = New TAssociationEnd

			For Each item As TAssociation In Me.tRun.StorageModels.Schema.Association
				If item.Name = foreignKeyName Then
					Me.tRun.StorageModels.Schema.Association.Remove(item)
					Exit For
				End If
			Next

			' Generate new Association
			'
			association = New TAssociation
			association.Name = foreignKeyName

			' Products the Multiplicity value for the AssociationEnds
			'
			associationEnd1.Role = fk.ParentTable
			associationEnd1.Type = Me.modelName & ".Store." & fk.ParentTable

			Dim parentNotNull As Boolean = False
			Dim parentPrimaryKeyMatched As Boolean = False
			For Each fkc As ForeignKeyColumn In fk.Columns
				' fkc.Name is looked up among this table's own columns. If any foreign-key column
				' is NOT NULL the parent end is 1, otherwise it is 0..1. For example, a nullable
				' Order.CustomerId gives Customer 0..1 and Order many.
				Dim parentEntityColumnDefinition As ColumnDefinition = Me.tableDef.GetColumnByAnyName(fkc.Name)
				If parentEntityColumnDefinition.NotNull Then
					parentNotNull = True
				End If
				If parentEntityColumnDefinition.PrimaryKey AndAlso Me.tableDef.GetPrimaryColumns().Count = 1 Then
					' Check for 1-to-0..1 relationship which means the primary key of the parent table also reference the store table,  
					' so both column are primary key
					parentPrimaryKeyMatched = True
				End If
			Next
			If parentNotNull Then
				associationEnd1.Multiplicity = TMultiplicity.Item1
			Else
				associationEnd1.Multiplicity = TMultiplicity.Item01
			End If

			' The second associationEnd
			'
			If fk.ChildTableName = fk.ParentTable Then
				associationEnd2.Role = fk.ChildTableName & "1"
			Else
				associationEnd2.Role = fk.ChildTableName
			End If
			associationEnd2.Type = Me.modelName & ".Store." & fk.ChildTableName
			' The child end is 0..1 only when a foreign-key column is a primary key and the table
			' has exactly one primary key column, so each parent row has at most one child row.
			' Otherwise the child end is many.
			If parentPrimaryKeyMatched Then
				associationEnd2.Multiplicity = TMultiplicity.Item01
			Else
				associationEnd2.Multiplicity = TMultiplicity.Item
			End If

			association.End.Add(associationEnd1)
			association.End.Add(associationEnd2)

			association.ReferentialConstraint.Principal.Role = fk.ParentTable
			If fk.ChildTableName = fk.ParentTable Then
				association.ReferentialConstraint.Dependent.Role = fk.ChildTableName & "1"
			Else
				association.ReferentialConstraint.Dependent.Role = fk.ChildTableName
			End If

			' Add the PropertyRef element into ReferentialConstraint block
			'
			For Each fkc As ForeignKeyColumn In fk.Columns
				Dim parentPropertyRef As TPropertyRef = New TPropertyRef
				Dim childPropertyRef As TPropertyRef = New TPropertyRef

				parentPropertyRef.Name = fkc.ParentName
				childPropertyRef.Name = fkc.Name

				association.ReferentialConstraint.Principal.PropertyRef.Add(parentPropertyRef)
				association.ReferentialConstraint.Dependent.PropertyRef.Add(childPropertyRef)
			Next

			Me.tRun.StorageModels.Schema.Association.Add(association)
		End Sub

		' Product the <Schema Namespace="SSDL_CodeFirst" Alias="Self" p1:UseStrongSpatialTypes="false" xmlns:annotation="http://schemas.microsoft.com/ado/2009/02/edm/annotation" xmlns:p1="http://schemas.microsoft.com/ado/2009/02/edm/annotation" xmlns="http://schemas.microsoft.com/ado/2009/11/edm">
		'	<EntityContainer Name="SSDL_CodeFirstContext" p1:LazyLoadingEnabled="true">
		' to Schema block in CSDL
		'
		Private Sub GenerateCSDL()
			Dim entity As TSchema1 = Me.tRun.ConceptualModels.Schema
			entity.Namespace = Me.modelName
			entity.Alias = "Self"
			If entity.EntityContainer.Count = 0 Then
				Me.CSDLentContainer.Name = Me.entitiesName
				entity.EntityContainer.Add(Me.CSDLentContainer)
			End If
			Me.CSDLentContainer = entity.EntityContainer(0)
			entity = Nothing

			Me.GenerateCSDLEntityContainerEntitySet()
			Me.GenerateCSDLEntityType()
		End Sub

		' Products the EntitySet in the EntityContainer1 in EDMX file:
		'	<EntityContainer Name="SSDL_CodeFirstContext" p1:LazyLoadingEnabled="true">
		'		<EntitySet Name="Categories" EntityType="SSDL_CodeFirst.Category" />
		'		<EntitySet Name="Products" EntityType="SSDL_CodeFirst.Product" />
		'
		Private Sub GenerateCSDLEntityContainerEntitySet()
			' Remove the existing Table EntitySet if any
			'
			Dim entityName As String = EdmNamingPolicy.GetEntitySetName(Me.tableDef)

			' Remove the existing
			'
			For Each item As Object In Me.CSDLentContainer.Items
				If TypeOf (item) Is EntityContainerEntitySet1 Then
					Dim ces As EntityContainerEntitySet1 = item

					If ces.Name = entityName Then
						Me.CSDLentContainer.Items.Remove(ces)
						Exit For
					End If
				End If
			Next

			' Check the table/view have Primary keys
			'
			Dim aNotNull As Boolean = False
			If Not Me.tableDef.HasPrimayKey() Then
				' EDM file should not generator entities set for the table/views without Keys
				' by check at least on column which is nullable or not
				For Each column As ColumnDefinition In Me.tableDef.GetColumns()
					If column.NotNull Then
						aNotNull = True
						Exit For
					End If
				Next
			End If
			' No entity set is written when the table has neither a primary key nor a NOT NULL
			' column, because such a table yields no key columns. GenerateCSDLEntityType skips the
			' entity type by the same test.
			If Me.tableDef.HasPrimayKey OrElse aNotNull Then
				Dim entitySetEntitySet1 As New EntityContainerEntitySet1
				With entitySetEntitySet1
					.Name = entityName
					.EntityType = Me.modelName & "." & EdmNamingPolicy.GetTableName(Me.tableDef.TableName)
				End With

				Me.CSDLentContainer.Items.Add(entitySetEntitySet1)
			End If
		End Sub

		' Product the Entitype block in CSDL
		'	<EntityType Name="Category">
		'		<Key>
		'			<PropertyRef Name="Category_Id" />
		'		</Key>
		'		<Property Name="Category_Id" Type="Int32" Nullable="false" />
		'		<Property Name="Category_Name" Type="String" Nullable="true" MaxLength="50" />
		'		<NavigationProperty Name="Products" Relationship="SSDL_CodeFirst.FK_Product_Category" FromRole="Category" ToRole="Product" />
		'	</EntityType>
		'
		Private Sub GenerateCSDLEntityType()
			Dim entity As TEntityType1
			Dim aNotNull As Boolean = False
			Dim hasEntityType As Object = False

			' Remove the existing
			'
			For Each entity In Me.tRun.ConceptualModels.Schema.EntityType
				If entity.Name = EdmNamingPolicy.GetTableName(Me.tableDef.TableName) Then
					If Not IsNothing(entity.Key) Then
						entity.Key.Clear()
					End If

					' Only scalar properties and the key are cleared. Navigation properties stay
					' because the ones pointing at this entity are added while other tables are
					' generated, and they would be lost each time this table is regenerated.
					entity.Items.RemoveAll(AddressOf IsEntityProperty1)
					hasEntityType = True
					Exit For
				End If
			Next

			' Check the table/view have Primary keys
			'
			aNotNull = False
			If Not Me.tableDef.HasPrimayKey() Then
				' EDM file should not generator entities for the table/views without Keys
				' by check at least on column which is nullable or not
				For Each column As ColumnDefinition In Me.tableDef.GetColumns()
					If column.NotNull Then
						aNotNull = True
						Exit For
					End If
				Next
			End If

			' Product the Entity Type for the Table/View
			'
			If Not Me.tableDef.HasPrimayKey AndAlso Not aNotNull Then
				Exit Sub
			End If

			' Add the Entity Type to CSDL
			'
			If Not hasEntityType Then
				' When no entity was found, the For Each variable is left on the last item in the
				' list, so a fresh entity must be created here.
				entity = New TEntityType1
			End If
			entity.Name = EdmNamingPolicy.GetTableName(Me.tableDef.TableName)

			' Loop on all fields for the table to Products the properties for the Entity type
			'
			Dim allPrimaryKeysNullable As Boolean = Not Me.tableDef.HasPrimayKey
			Dim aNotNullFlag As Boolean = False
			For Each column As ColumnDefinition In Me.tableDef.GetColumns()
				If column.NotNull Then
					aNotNullFlag = True
					Exit For
				End If
			Next
			For Each column As ColumnDefinition In Me.tableDef.GetColumns()
				Dim hasForeignKey As Boolean = (column.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0)

				' See if it is not primarykey and nullable or not nullable
				'
				If column.PrimaryKey OrElse Not hasForeignKey Then
					Dim entityProperty1 As New TEntityProperty1
					With entityProperty1
						If Me.tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
							.Name = EdmNamingPolicy.GetColumnName(Me.tableDef.TableName, column.UniqueName)
						Else
							.Name = EdmNamingPolicy.GetColumnName(Me.tableDef.TableName, column.UniqueName)
						End If
						' System.TypeCode has no Guid member, so uniqueidentifier is mapped by
						' name. Every other type uses its TypeCode name, with Object written as
						' Binary.
						If InvariantLCase(column.DatabaseType) = "uniqueidentifier" Then
							.Type = "Guid"
						Else
							.Type = CType(BaseClasses.Data.DataTypes.DbTypeToSystemTypeCode(column.DatabaseType, Me.tableDef.Connection.TypeOfServer), TypeCode).ToString.Replace("Object", "Binary")
						End If
						.Nullable = Not column.NotNull
						.Documentation = Nothing
						If Me.ShouldOutputMaxlength(column.DatabaseType) Then
							.MaxLength = column.LengthSet
						End If
						' Text, ntext and image get MaxLength "Max". This type list does not
						' overlap the one in ShouldOutputMaxlength, so the two assignments never
						' both apply.
						If Me.ShouldOutputMaxMaxlength(column.DatabaseType) Then
							.MaxLength = "Max"
						End If
						' A result of -1 from this helper and from ShouldOutputFixedLength leaves
						' the attribute out of the file.
						Select Case Me.ShouldOutputUnicode(column.DatabaseType)
							Case 1
								.Unicode = True
								.UnicodeSpecified = True

							Case 0
								.Unicode = False
								.UnicodeSpecified = True

							Case Else
								.UnicodeSpecified = False
						End Select
						Select Case Me.ShouldOutputFixedLength(column.DatabaseType)
							Case 1
								.FixedLength = True
								.FixedLengthSpecified = True

							Case 0
								.FixedLength = False
								.FixedLengthSpecified = True

							Case Else
								.FixedLengthSpecified = False
						End Select
						If Me.ShouldOutputPrecisionScale(column.DatabaseType) AndAlso Not IsNothing(column.LengthSet) AndAlso column.LengthSet.Length > 0 Then
							Dim parts() As String = Split(column.LengthSet, ".")

							If parts.Length > 0 Then
								' A LengthSet of "18.2" gives Precision 18 and Scale 2, and "10"
								' gives Precision only. CShort throws on text that is not a number
								' or is above 32767, and that exception leaves Generate.
								.Precision = CShort(parts(0)).ToString
								If parts.Length = 2 Then
									.Scale = CShort(parts(1)).ToString
								End If
							End If
						End If
						If column.DefaultValue IsNot Nothing AndAlso column.DefaultValue.Length > 0 Then
							.DefaultValue = Me.ConvertDefaultValue(column)
						End If
					End With  ' With entityProperty1
					entity.Items.Add(entityProperty1)
				End If

				' Products the PropertyRef element for this Entity type
				'
				If column.PrimaryKey Or column.VirtualPrimayKey OrElse (allPrimaryKeysNullable AndAlso column.NotNull) Then
					Dim propertyRef1 As New TPropertyRef1
					If Me.tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
						propertyRef1.Name = EdmNamingPolicy.GetColumnName(Me.tableDef.TableName, column.UniqueName)
					Else
						propertyRef1.Name = EdmNamingPolicy.GetColumnName(Me.tableDef.TableName, column.UniqueName)
					End If
					If entity.Key() Is Nothing Then
						entity.Key = New System.Collections.Generic.List(Of TPropertyRef1)
					End If
					entity.Key.Add(propertyRef1)
				End If
			Next

			' We need to products the Navigation property here if this table/view has foreign keys
			'
			Dim foreignKeys As ArrayList = Me.tableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
			For Each fkey As ForeignKey In foreignKeys
				Dim foreignKeyName As String = EdmNamingPolicy.GetForeignKeyName(fkey.Name)

				' Product the Association into Schema in EDMX file
				'
				Me.GenerateCSDLEntityContainerAssociation(fkey)
				Me.GenerateCSDLAssociation(fkey)

				' Products the NavigationProperty in EntityType block in CSDL
				' One NavigationProperty for each
				'		<NavigationProperty Name="pk_orderitems_orders" Relationship="CSDL_CodeFirst.pk_orderitems_orders" FromRole="orderitems" ToRole="orders" />
				'
				Dim navigationProperty1 As New TNavigationProperty1
				With navigationProperty1
					.Relationship = Me.modelName & "." & foreignKeyName
					If fkey.ChildTableName = fkey.ParentTable Then
						' In a self-reference both navigation properties land on the same entity,
						' so they are named with "1" and "2" to stay distinct. The roles X and X1
						' match the ends built in GenerateCSDLAssociation.
						.Name = EdmNamingPolicy.GetTableName(fkey.ParentTable) & "1"
						.FromRole = EdmNamingPolicy.GetTableName(fkey.ChildTableName)
						.ToRole = EdmNamingPolicy.GetTableName(fkey.ParentTable) & "1"
					Else
						.Name = EdmNamingPolicy.GetTableName(fkey.ParentTable)
						.FromRole = EdmNamingPolicy.GetTableName(fkey.ChildTableName)
						.ToRole = EdmNamingPolicy.GetTableName(fkey.ParentTable)
					End If
				End With

				' Products the NavigationProperty on the parent EntityType in CSDL
				'		<NavigationProperty Name="pk_orderitems_orderlines" Relationship="CSDL_CodeFirst.pk_orderitems_orderlines" FromRole="orderitems" ToRole="orderlines" />
				'
				Dim navigationProperty2 As New TNavigationProperty1
				With navigationProperty2
					.Relationship = Me.modelName & "." & foreignKeyName
					If fkey.ChildTableName = fkey.ParentTable Then
						.Name = EdmNamingPolicy.GetTableName(fkey.ChildTableName) & "2"
						.FromRole = EdmNamingPolicy.GetTableName(fkey.ParentTable) & "1"
						.ToRole = EdmNamingPolicy.GetTableName(fkey.ChildTableName)
					Else
						.Name = EdmNamingPolicy.GetTableName(fkey.ChildTableName)
						.FromRole = EdmNamingPolicy.GetTableName(fkey.ParentTable)
						.ToRole = EdmNamingPolicy.GetTableName(fkey.ChildTableName)
					End If
				End With  ' With navigationProperty2

				' Product the Navigation Property for both Child and Parent Table
				'
				For Each t As Object In entity.Items
					If TypeOf (t) Is TNavigationProperty1 Then
						Dim navp As TNavigationProperty1 = t

						' An older navigation property with the same name is replaced rather than
						' duplicated.
						If navp.Name = navigationProperty1.Name Then
							entity.Items.Remove(navp)
							Exit For
						End If
					End If
				Next
				entity.Items.Add(navigationProperty1)

				' Check for Self-join 
				Dim EntityTypeExist As Object = False
				Dim enitytype As TEntityType1 = Nothing
				If fkey.ChildTableName = fkey.ParentTable Then
					' This also means the EntityType is same for both entity
					EntityTypeExist = True
					enitytype = entity
				Else
					For Each enitytype In Me.tRun.ConceptualModels.Schema.EntityType
						If enitytype.Name = EdmNamingPolicy.GetTableName(fkey.ParentTable) Then
							EntityTypeExist = True
							Exit For
						End If
					Next
					If Not EntityTypeExist Then
						enitytype = New TEntityType1
						enitytype.Name = EdmNamingPolicy.GetTableName(fkey.ParentTable)
						' A parent entity that has not been generated yet is added as a stub
						' holding only its name and this navigation property. When the parent
						' table is generated later, the lookup by name above finds the stub, fills
						' it in and keeps the navigation property.
						Me.tRun.ConceptualModels.Schema.EntityType.Add(enitytype)
					End If
				End If    ' If fkey.ChildTableName = fkey.ParentTable

				' A stub created just above has no items, so there is nothing to remove from it.
				If EntityTypeExist Then
					' Remove the duplicate Navigation Property from the parent entity
					For Each t As Object In enitytype.Items
						If TypeOf (t) Is TNavigationProperty1 Then
							Dim navp As TNavigationProperty1 = t

							If navp.Name = navigationProperty2.Name Then
								enitytype.Items.Remove(navp)
								Exit For
							End If
						End If
					Next
				End If  ' If EntityTypeExist

				enitytype.Items.Add(navigationProperty2)

				' The parent entity is sorted here, because the sort below covers only this
				' entity.
				enitytype.Items.Sort(AddressOf EntityType1ItemsComparison)
			Next        ' For Each fkey As ForeignKey In foreignKeys

			' Sort the properties of the EntityType
			'
			entity.Items.Sort(AddressOf EntityType1ItemsComparison)

			' Adding the Entity Type into Schema block
			'
			If Not IsNothing(entity.Key) Then
				entity.Key.Sort(AddressOf PropertyRef1Comparison)

				' Check for EntityType item count before adding it to schema block
				' so EF will not load the model file due to empty EntityType per EF validation rule
				If Not hasEntityType Then
					Me.tRun.ConceptualModels.Schema.EntityType.Add(entity)
				End If
			End If
		End Sub


		' Product the AssociationSet in the EntityContainer block in the CSDL file
		'
		Private Sub GenerateCSDLEntityContainerAssociation(ByVal fk As ForeignKey)
			Dim foreignKeyName As String = EdmNamingPolicy.GetForeignKeyName(fk.Name)
			Dim associationSet As EntityContainerAssociationSet1
			Dim associationSetEnd1 As EntityContainerAssociationSetEnd1 = New EntityContainerAssociationSetEnd1
			Dim associationSetEnd2 As EntityContainerAssociationSetEnd1 = New EntityContainerAssociationSetEnd1

			' Product the AssociationSet in the EntityContainer block
			' Remove the existing Association for Entities
			'
			For Each item As Object In Me.CSDLentContainer.Items
				If TypeOf (item) Is EntityContainerAssociationSet1 Then
					associationSet = item
					If associationSet.Name = foreignKeyName Then
						Me.CSDLentContainer.Items.Remove(associationSet)
						Exit For
					End If
				End If
			Next

			' Generate new Association
			' Should be the Association Set not the Association, and the Set Name not the Class Name
			'
			Dim parentEntityName As String = EdmNamingPolicy.GetTableName(fk.ParentTable)
			Dim childEntityName As String = EdmNamingPolicy.GetTableName(fk.ChildTableName)

			associationSet = New EntityContainerAssociationSet1
			associationSet.Name = foreignKeyName
			associationSet.Association = Me.modelName & "." & foreignKeyName

			associationSetEnd1.Role = parentEntityName
			' The ends use entity set names, while the roles use entity type names. Both come from
			' EdmNamingPolicy and must match the names used in the entity container and the
			' association.
			associationSetEnd1.EntitySet = EdmNamingPolicy.GetEntitySetName(fk.ParentTable)

			' Must using ChildTableName its self for checking
			If fk.ChildTableName = fk.ParentTable Then
				associationSetEnd2.Role = childEntityName & "1"
			Else
				associationSetEnd2.Role = childEntityName
			End If
			associationSetEnd2.EntitySet = EdmNamingPolicy.GetEntitySetName(fk.ChildTableName)

			associationSet.End.Add(associationSetEnd1)
			associationSet.End.Add(associationSetEnd2)

			Me.CSDLentContainer.Items.Add(associationSet)
		End Sub

		Private Sub GenerateCSDLAssociation(ByVal fk As ForeignKey)
			Dim foreignKeyName As String = EdmNamingPolicy.GetForeignKeyName(fk.Name)
			Dim association As TAssociation1
			Dim associationEnd1 As TAssociationEnd1 = New TAssociationEnd1
			Dim associationEnd2 As TAssociationEnd1 = New TAssociationEnd1

			For Each item As TAssociation1 In Me.tRun.ConceptualModels.Schema.Association
				If item.Name = foreignKeyName Then
					Me.tRun.ConceptualModels.Schema.Association.Remove(item)
					Exit For
				End If
			Next

			' Generate new Association
			'
			Dim parentEntityName As String = EdmNamingPolicy.GetTableName(fk.ParentTable)
			Dim childEntityName As String = EdmNamingPolicy.GetTableName(fk.ChildTableName)

			association = New TAssociation1
			association.Name = foreignKeyName

			' Products the Multiplicity value for the AssociationEnds
			'
			associationEnd1.Role = parentEntityName
			associationEnd1.Type = Me.modelName & "." & parentEntityName

			Dim parentNotNull As Boolean = False
			Dim childIsPrimaryKey As Boolean = False
			Dim parentPrimaryKeyMatched As Boolean = False
			For Each fkc As ForeignKeyColumn In fk.Columns
				Dim parentEntityColumnDefinition As ColumnDefinition = Me.tableDef.GetColumnByAnyName(fkc.Name)
				If parentEntityColumnDefinition.NotNull Then
					parentNotNull = True
				End If
				If parentEntityColumnDefinition.PrimaryKey Then
					childIsPrimaryKey = True
				End If
				If parentEntityColumnDefinition.PrimaryKey AndAlso Me.tableDef.GetPrimaryColumns().Count = 1 Then
					' Check for 1-to-0..1 relationship which means the primary key of the parent table also reference the store table,  
					' so both column are primary key
					parentPrimaryKeyMatched = True
				End If
			Next
			If parentNotNull Then
				associationEnd1.Multiplicity = TMultiplicity1.Item1
			Else
				associationEnd1.Multiplicity = TMultiplicity1.Item01
			End If

			' The second associationEnd
			'
			If fk.ChildTableName = fk.ParentTable Then
				associationEnd2.Role = childEntityName & "1"
			Else
				associationEnd2.Role = childEntityName
			End If
			associationEnd2.Type = Me.modelName & "." & childEntityName
			If parentPrimaryKeyMatched Then
				associationEnd2.Multiplicity = TMultiplicity1.Item01
			Else
				associationEnd2.Multiplicity = TMultiplicity1.Item
			End If

			association.End.Add(associationEnd1)
			association.End.Add(associationEnd2)

			' A referential constraint is written only when a foreign-key column of this table is
			' a primary key. Otherwise the association carries no constraint and the link is
			' mapped by GenerateMSLAssociationSetMapping.
			If childIsPrimaryKey Then
				association.ReferentialConstraint = New TConstraint1
				association.ReferentialConstraint.Principal = New TReferentialConstraintRoleElement1
				association.ReferentialConstraint.Dependent = New TReferentialConstraintRoleElement1

				association.ReferentialConstraint.Principal.Role = parentEntityName
				If fk.ChildTableName = fk.ParentTable Then
					association.ReferentialConstraint.Dependent.Role = childEntityName & "1"
				Else
					association.ReferentialConstraint.Dependent.Role = childEntityName
				End If

				' Add the PropertyRef element into ReferentialConstraint block
				'
				For Each fkc As ForeignKeyColumn In fk.Columns
					Dim parentPropertyRef As TPropertyRef1 = New TPropertyRef1
					Dim childPropertyRef As TPropertyRef1 = New TPropertyRef1

					parentPropertyRef.Name = fkc.ParentName
					If Me.tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
						childPropertyRef.Name = EdmNamingPolicy.GetColumnName(fk.ChildTableName, fkc.Name)
					Else
						childPropertyRef.Name = fkc.Name
					End If

					association.ReferentialConstraint.Principal.PropertyRef.Add(parentPropertyRef)
					association.ReferentialConstraint.Dependent.PropertyRef.Add(childPropertyRef)
				Next
			End If

			Me.tRun.ConceptualModels.Schema.Association.Add(association)
		End Sub

		' Product the Mapping block in CSDL
		'   <Mapping Space="C-S">
		'		<EntityContainerMapping StorageEntityContainer="SSDL_CodeFirstStoreContainer" CdmEntityContainer="SSDL_CodeFirstContext">
		'			.../..
		'		</EntityContainerMapping>
		'	</Mapping>
		'
		Private Sub GenerateMSL()
			Select Case ApplicationFunctions.GetApplicationCodeLanguage()
				Case System.Management.CodeLanguage.CSharp
					' Both code languages use the same mapping space. Any other language leaves
					' Space as it was loaded.
					Me.tRun.Mappings.Mapping.Space = TSpace.CS

				Case System.Management.CodeLanguage.VB
					Me.tRun.Mappings.Mapping.Space = TSpace.CS
			End Select

			' Default value for attributes
			Me.tRun.Mappings.Mapping.EntityContainerMapping.StorageEntityContainer = Me.modelName & "StoreContainer"
			Me.tRun.Mappings.Mapping.EntityContainerMapping.CdmEntityContainer = Me.entitiesName

			Me.GenerateMSLEntitySetMapping()
		End Sub

		' Products the EntitySetMapping
		'            <EntitySetMapping Name="Products">
		'				<EntityTypeMapping TypeName="IsTypeOf(SSDL_CodeFirst.Product)">
		'					<MappingFragment StoreEntitySet="Product">
		'						<ScalarProperty Name="Product_Id" ColumnName="Product_Id" />
		'						<ScalarProperty Name="Category_Id1" ColumnName="Category_Id" />
		'						<ScalarProperty Name="Category_Id" ColumnName="Category_Id" />
		'						<ScalarProperty Name="Price" ColumnName="Price" />
		'						<ScalarProperty Name="Product_Name" ColumnName="Product_Name" />
		'					</MappingFragment>
		'				</EntityTypeMapping>
		'          </EntitySetMapping>
		' In the EntityContainerMapping block
		'
		Private Sub GenerateMSLEntitySetMapping()
			Dim entitySetName As String = EdmNamingPolicy.GetEntitySetName(Me.tableDef)
			Dim entitySetMapping As TEntitySetMapping

			For Each item As Object In Me.tRun.Mappings.Mapping.EntityContainerMapping.Items
				If TypeOf (item) Is TEntitySetMapping Then
					entitySetMapping = item
					If entitySetMapping.Name = entitySetName Then
						Me.tRun.Mappings.Mapping.EntityContainerMapping.Items.Remove(entitySetMapping)
						Exit For
					End If
				End If
			Next

			' Generate EntitySetMapping for Table
			'
			entitySetMapping = New TEntitySetMapping
			entitySetMapping.Name = entitySetName

			Dim entityTypeMapping As New TEntityTypeMapping
			With entityTypeMapping
				' IsTypeOf maps this type and any type derived from it. The name must match the
				' conceptual entity type name.
				.TypeName = "IsTypeOf(" & Me.modelName & "." & EdmNamingPolicy.GetTableName(Me.tableDef.TableName) & ")"
			End With
			entitySetMapping.Items.Add(entityTypeMapping)

			' Loop on all fields for the table
			For Each column As ColumnDefinition In Me.tableDef.GetColumns()
				Dim hasForeignKey As Boolean = (column.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0)

				' Products the MappingFragment for each field
				If column.PrimaryKey OrElse Not hasForeignKey Then
					Dim columnName As String
					Dim tableName As String

					Dim scalarProperty0 As New TScalarProperty
					If Me.tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
						columnName = EdmNamingPolicy.GetColumnNameFromUniqueName(column.UniqueName)
						' For virtual tables each column's unique name carries its source table,
						' so the columns are grouped into one MappingFragment per source table.
						' TableAliasName is used when the unique name has no table part.
						tableName = EdmNamingPolicy.GetTableNameFromUniqueName(column.UniqueName)
						If tableName Is Nothing Then
							tableName = column.TableAliasName
						End If
					Else
						columnName = column.UniqueName
						tableName = Me.tableDef.TableName
					End If

					' Default value for attributes
					Dim storeEntitySet As String = tableName
					With scalarProperty0
						.Name = EdmNamingPolicy.GetColumnName(tableName, column.UniqueName)
						.ColumnName = columnName
					End With

					Dim mappingFragment0 As TMappingFragment = Nothing
					For Each mappingFragment1 As TMappingFragment In entityTypeMapping.MappingFragment
						If mappingFragment1.StoreEntitySet = storeEntitySet Then
							mappingFragment0 = mappingFragment1
							Exit For
						End If
					Next
					If mappingFragment0 Is Nothing Then
						mappingFragment0 = New TMappingFragment
						mappingFragment0.StoreEntitySet = storeEntitySet
						entityTypeMapping.MappingFragment.Add(mappingFragment0)
					End If

					mappingFragment0.Items.Add(scalarProperty0)
					' Sorting after every add keeps each fragment ordered by property name.
					mappingFragment0.Items.Sort(AddressOf MappingFragmentComparison)
				End If
			Next

			' Products the mapping for AssociationSet
			'
			' Get all Foreign Keys using the explicit relationships
			'
			Dim foreignKeys As ArrayList = Me.tableDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
			For Each fkey As ForeignKey In foreignKeys
				Me.GenerateMSLAssociationSetMapping(fkey)
			Next

			' The entity set mapping is appended after its association set mappings. The final
			' sort in Generate puts entity set mappings first.
			Me.tRun.Mappings.Mapping.EntityContainerMapping.Items.Add(entitySetMapping)
		End Sub


		' Product the AssociationSetMapping in EntityContainerMapping block in CSDL
		'	<AssociationSetMapping Name="FK_Product_Category" TypeName="SSDL_CodeFirst.FK_Product_Category" StoreEntitySet="Product">
		'		<EndProperty Name="Category">
		'			<ScalarProperty Name="Category_Id" ColumnName="Category_Id1" />
		'		</EndProperty>
		'		<EndProperty Name="Product">
		'			<ScalarProperty Name="Product_Id" ColumnName="Product_Id" />
		'		</EndProperty>
		'		<Condition ColumnName="Category_Id" IsNull="false" />
		'	</AssociationSetMapping>
		'
		Private Sub GenerateMSLAssociationSetMapping(ByVal fk As ForeignKey)
			Dim foreignKeyName As String = EdmNamingPolicy.GetForeignKeyName(fk.Name)
			Dim associationSetMapping As TAssociationSetMapping
			Dim associationSetEndMapping1 As TEndProperty = New TEndProperty
			Dim associationSetEndMapping2 As TEndProperty = New TEndProperty

			For Each item As Object In Me.tRun.Mappings.Mapping.EntityContainerMapping.Items
				If TypeOf (item) Is TAssociationSetMapping Then
					associationSetMapping = item
					If associationSetMapping.Name = foreignKeyName Then
						Me.tRun.Mappings.Mapping.EntityContainerMapping.Items.Remove(associationSetMapping)
						Exit For
					End If
				End If
			Next

			Dim parentEntityName As String = EdmNamingPolicy.GetTableName(fk.ParentTable)
			Dim childEntityName As String = EdmNamingPolicy.GetTableName(fk.ChildTableName)

			' Generate the AssociationSetMapping
			associationSetMapping = New TAssociationSetMapping
			associationSetMapping.Name = foreignKeyName
			associationSetMapping.TypeName = Me.modelName & "." & foreignKeyName
			' The association is stored in this table, whose columns hold the foreign-key values.
			associationSetMapping.StoreEntitySet = Me.tableDef.TableName

			associationSetEndMapping1.Name = parentEntityName
			If childEntityName = parentEntityName Then
				associationSetEndMapping2.Name = childEntityName & "1"
			Else
				associationSetEndMapping2.Name = childEntityName
			End If

			For Each fkc As ForeignKeyColumn In fk.Columns
				Dim scalarProperty As New TScalarProperty
				If Me.tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
					scalarProperty.Name = EdmNamingPolicy.GetColumnName(Me.tableDef.TableName, fkc.ParentName)
					scalarProperty.ColumnName = EdmNamingPolicy.GetColumnNameFromUniqueName(fkc.Name)
				Else
					scalarProperty.Name = EdmNamingPolicy.GetColumnName(Me.tableDef.TableName, fkc.ParentName)
					scalarProperty.ColumnName = fkc.Name
				End If
				' The first end is the parent role, which maps the parent's key property names to
				' this table's foreign-key columns.
				associationSetEndMapping1.ScalarProperty.Add(scalarProperty)

				' Products the Condition element 
				'		<Condition ColumnName="Customer_Id" IsNull="false" />
				'
				Dim col As ColumnDefinition = Me.tableDef.GetColumnByAnyName(fkc.Name)
				' Each nullable, non-identity foreign-key column gets an IsNull="false" condition,
				' so rows where that column is null are not read as a link. A column not found in
				' this table gets no condition.
				If Not col Is Nothing AndAlso Not col.Identity AndAlso Not col.NotNull Then
					Dim condition As New TCondition
					With condition
						' This uses the raw fkc.Name even for virtual tables, while ColumnName
						' above uses the split name.
						.ColumnName = fkc.Name   ' The easy way, expose the original column name from X-ref
						.IsNull = False
						.IsNullSpecified = True
					End With
					associationSetMapping.Condition.Add(condition)
				End If
			Next

			For Each columnName As String In Me.tableDef.GetPrimaryColumns
				Dim scalarProperty As New TScalarProperty
				If Me.tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
					scalarProperty.Name = EdmNamingPolicy.GetColumnName(Me.tableDef.TableName, columnName)
					scalarProperty.ColumnName = EdmNamingPolicy.GetColumnNameFromUniqueName(columnName)
				Else
					scalarProperty.Name = EdmNamingPolicy.GetColumnName(Me.tableDef.TableName, columnName)
					scalarProperty.ColumnName = columnName
				End If
				' The second end maps this table's own primary key columns, since StoreEntitySet
				' is this table. A table with no primary columns leaves this end empty.
				associationSetEndMapping2.ScalarProperty.Add(scalarProperty)
			Next

			associationSetMapping.EndProperty.Add(associationSetEndMapping1)
			associationSetMapping.EndProperty.Add(associationSetEndMapping2)

			Me.tRun.Mappings.Mapping.EntityContainerMapping.Items.Add(associationSetMapping)
		End Sub


#Region "Comparison Functions"

		Private Shared Function IsEntityProperty(ByVal obj As Object) As Boolean
			If TypeOf (obj) Is TEntityProperty Then
				Return True
			End If
			Return False
		End Function


		Private Shared Function IsEntityProperty1(ByVal obj As Object) As Boolean
			If TypeOf (obj) Is TEntityProperty1 Then
				Return True
			End If
			Return False
		End Function


		''' <summary>
		''' Entity sets sort before association sets, and each kind sorts by name using the
		''' culture-sensitive String.CompareTo. Items of any other type compare as 0, and List.Sort
		''' is not stable, so items that compare equal can change order between runs.
		''' </summary>
		Private Shared Function EntityContainerItemsComparison(ByVal x As Object, ByVal y As Object) As Integer
			Dim xvalue, yvalue As Integer

			If TypeOf (x) Is EntityContainerEntitySet Then
				xvalue = 1
			ElseIf TypeOf (x) Is EntityContainerAssociationSet Then
				xvalue = 2
			End If

			If TypeOf (y) Is EntityContainerEntitySet Then
				yvalue = 1
			ElseIf TypeOf (y) Is EntityContainerAssociationSet Then
				yvalue = 2
			End If

			Select Case xvalue
				Case 1
					Select Case yvalue
						Case 1
							Return CType(x, EntityContainerEntitySet).Name.CompareTo(CType(y, EntityContainerEntitySet).Name)

						Case 2
							Return -1
					End Select

				Case 2
					Select Case yvalue
						Case 1
							Return 1

						Case 2
							Return CType(x, EntityContainerAssociationSet).Name.CompareTo(CType(y, EntityContainerAssociationSet).Name)
					End Select
			End Select
			Return 0
		End Function


		Private Shared Function EntityContainer1ItemsComparison(ByVal x As Object, ByVal y As Object) As Integer
			Dim xvalue, yvalue As Integer

			If TypeOf (x) Is EntityContainerEntitySet1 Then
				xvalue = 1
			ElseIf TypeOf (x) Is EntityContainerAssociationSet1 Then
				xvalue = 2
			End If

			If TypeOf (y) Is EntityContainerEntitySet1 Then
				yvalue = 1
			ElseIf TypeOf (y) Is EntityContainerAssociationSet1 Then
				yvalue = 2
			End If

			Select Case xvalue
				Case 1
					Select Case yvalue
						Case 1
							Return CType(x, EntityContainerEntitySet1).Name.CompareTo(CType(y, EntityContainerEntitySet1).Name)

						Case 2
							Return -1
					End Select

				Case 2
					Select Case yvalue
						Case 1
							Return 1

						Case 2
							' Conceptual association sets are ordered by the roles of their first
							' two ends, not by name, so each set needs at least two ends or the
							' indexing throws. Two sets between the same roles compare equal.
							Dim endx1, endx2, endy1, endy2 As EntityContainerAssociationSetEnd1
							With CType(x, EntityContainerAssociationSet1)
								endx1 = .End(0)
								endx2 = .End(1)
							End With
							With CType(y, EntityContainerAssociationSet1)
								endy1 = .End(0)
								endy2 = .End(1)
							End With

							If endx1.Role.CompareTo(endy1.Role) = 0 Then
								Return endx2.Role.CompareTo(endy2.Role)
							Else
								Return endx1.Role.CompareTo(endy1.Role)
							End If
					End Select
			End Select
			Return 0
		End Function


		Private Shared Function EntityContainerMappingComparison(ByVal x As Object, ByVal y As Object) As Integer
			Dim xvalue, yvalue As Integer

			If TypeOf (x) Is TEntitySetMapping Then
				xvalue = 1
			ElseIf TypeOf (x) Is TAssociationSetMapping Then
				xvalue = 2
			End If

			If TypeOf (y) Is TEntitySetMapping Then
				yvalue = 1
			ElseIf TypeOf (y) Is TAssociationSetMapping Then
				yvalue = 2
			End If

			Select Case xvalue
				Case 1
					Select Case yvalue
						Case 1
							Return CType(x, TEntitySetMapping).Name.CompareTo(CType(y, TEntitySetMapping).Name)

						Case 2
							Return -1
					End Select

				Case 2
					Select Case yvalue
						Case 1
							Return 1

						Case 2
							Return CType(x, TAssociationSetMapping).Name.CompareTo(CType(y, TAssociationSetMapping).Name)
					End Select
			End Select
			Return 0
		End Function


		Private Shared Function EntityTypeComparison(ByVal x As TEntityType, ByVal y As TEntityType) As Integer
			Return x.Name.CompareTo(y.Name)
		End Function

		Private Shared Function EntityType1Comparison(ByVal x As TEntityType1, ByVal y As TEntityType1) As Integer
			Return x.Name.CompareTo(y.Name)
		End Function

		Private Shared Function EntityTypeItemsComparison(ByVal x As Object, ByVal y As Object) As Integer
			Dim xvalue, yvalue As Integer

			If TypeOf (x) Is TEntityProperty Then
				xvalue = 1
			ElseIf TypeOf (x) Is TNavigationProperty Then
				xvalue = 2
			End If

			If TypeOf (y) Is TEntityProperty Then
				yvalue = 1
			ElseIf TypeOf (y) Is TNavigationProperty Then
				yvalue = 2
			End If

			Select Case xvalue
				Case 1
					Select Case yvalue
						Case 1
							Return CType(x, TEntityProperty).Name.CompareTo(CType(y, TEntityProperty).Name)

						Case 2
							Return -1
					End Select

				Case 2
					Select Case yvalue
						Case 1
							Return 1

						Case 2
							Return CType(x, TNavigationProperty).Name.CompareTo(CType(y, TNavigationProperty).Name)
					End Select
			End Select
			Return 0
		End Function


		Private Shared Function EntityType1ItemsComparison(ByVal x As Object, ByVal y As Object) As Integer
			Dim xvalue, yvalue As Integer

			If TypeOf (x) Is TEntityProperty1 Then
				xvalue = 1
			ElseIf TypeOf (x) Is TNavigationProperty1 Then
				xvalue = 2
			End If

			If TypeOf (y) Is TEntityProperty1 Then
				yvalue = 1
			ElseIf TypeOf (y) Is TNavigationProperty1 Then
				yvalue = 2
			End If

			Select Case xvalue
				Case 1
					Select Case yvalue
						Case 1
							Return CType(x, TEntityProperty1).Name.CompareTo(CType(y, TEntityProperty1).Name)

						Case 2
							Return -1
					End Select

				Case 2
					Select Case yvalue
						Case 1
							Return 1

						Case 2
							Return CType(x, TNavigationProperty1).Name.CompareTo(CType(y, TNavigationProperty1).Name)
					End Select
			End Select
			Return 0
		End Function


		Private Shared Function AssociationComparison(ByVal x As TAssociation, ByVal y As TAssociation) As Integer
			Return x.Name.CompareTo(y.Name)
		End Function


		Private Shared Function Association1Comparison(ByVal x As TAssociation1, ByVal y As TAssociation1) As Integer
			' Associations are ordered by the roles of their first two ends, as in
			' EntityContainer1ItemsComparison, and the same two-end requirement applies.
			Dim endx1, endx2, endy1, endy2 As TAssociationEnd1
			With x
				endx1 = .End(0)
				endx2 = .End(1)
			End With
			With y
				endy1 = .End(0)
				endy2 = .End(1)
			End With

			If endx1.Role.CompareTo(endy1.Role) = 0 Then
				Return endx2.Role.CompareTo(endy2.Role)
			Else
				Return endx1.Role.CompareTo(endy1.Role)
			End If
		End Function


		''' <summary>
		''' Scalar properties sort by Name, and any other item compares equal to everything.
		''' </summary>
		Private Shared Function MappingFragmentComparison(ByVal x As Object, ByVal y As Object) As Integer
			Dim xvalue, yvalue As Integer

			If TypeOf (x) Is TScalarProperty Then
				xvalue = 1
			Else : xvalue = 0
			End If

			If TypeOf (y) Is TScalarProperty Then
				yvalue = 1
			Else
				yvalue = 0
			End If

			Select Case xvalue
				Case 1
					Select Case yvalue
						Case 1
							Return CType(x, TScalarProperty).Name.CompareTo(CType(y, TScalarProperty).Name)

						Case Else
							Return 0
					End Select
				Case Else
					Return 0
			End Select
		End Function


		Private Shared Function PropertyRefComparison(ByVal x As TPropertyRef, ByVal y As TPropertyRef) As Integer
			Return x.Name.CompareTo(y.Name)
		End Function


		Private Shared Function PropertyRef1Comparison(ByVal x As TPropertyRef1, ByVal y As TPropertyRef1) As Integer
			Return x.Name.CompareTo(y.Name)
		End Function
#End Region


#Region " Utilities "

		Private Function ShouldOutputMaxlength(ByVal dbType As String) As Boolean
			' Facets are written only for MsSql connections. Any other connection type gets none,
			' even when Generate accepted the server type.
			If Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.SQLCLIENT Then
				Select Case dbType
					Case "char", "nchar", "varchar", "nvarchar"
						Return True

					Case Else
						Return False
				End Select
			ElseIf Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.ODBC Then
				' unsupported at this time
			End If
			Return False
		End Function


		Private Function ShouldOutputMaxMaxlength(ByVal dbType As String) As Boolean
			If Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.SQLCLIENT Then
				Select Case dbType
					Case "text", "ntext", "image"
						Return True

					Case Else
						Return False
				End Select
			ElseIf Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.ODBC Then
				' unsupported at this time
			End If
			Return False
		End Function

		Private Function ShouldOutputFixedLength(ByVal dbType As String) As Integer
			' As only TRUE or FALSE are allowed for this property plus unspecified, and
			' the user's data type (such as char vs. varchar) is the same across their
			' field's, we are either going to output this or not.  
			' Only output FALSE if we come across a "non-fixed" type (such as varchar) and
			' TRUE otherwise.  Returns 1 for true, 0 for false, and -1 for do not output.
			If Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.SQLCLIENT Then
				Select Case dbType
					Case "char", "nchar"
						Return 1
					Case "varchar", "nvarchar", "text", "ntext", "image"
						Return 0
				End Select
			ElseIf Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.ODBC Then
				' unsupported at this time
			End If
			Return -1
		End Function

		Private Function ShouldOutputUnicode(ByVal dbType As String) As Integer
			' As only TRUE or FALSE are allowed for this property plus unspecified, and
			' the user's data type (such as char vs. nchar) is the same across their
			' field's, we are either going to output this or not.  
			' Output TRUE for a unicode type (such as nvarchar) and FALSE for a
			' non-unicode type.  Returns 1 for true, 0 for false, and -1 for do not output.
			If Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.SQLCLIENT Then
				Select Case dbType
					Case "nchar", "nvarchar", "ntext"
						Return 1
					Case "char", "varchar", "text"
						Return 0
				End Select
			ElseIf Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.ODBC Then
				' unsupported at this time
			End If
			Return -1
		End Function

		Private Function ShouldOutputPrecisionScale(ByVal dbType As String) As Boolean
			If Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.SQLCLIENT Then
				Select Case dbType
					Case "decimal", "money"
						Return True
				End Select
			ElseIf Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.ODBC Then
				' unsupported at this time
			End If
			Return False
		End Function

		Private Function ConvertDefaultValue(ByVal col As ColumnDefinition) As String
			If col.DefaultValue Is Nothing OrElse col.DefaultValue.Length = 0 Then
				Return Nothing
			End If

			Dim defaultValue As String
			Dim formatText As String = ""
			If Not col.Format Is Nothing AndAlso col.Format.Length > 0 Then
				formatText = col.Format
			End If

			If Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.SQLCLIENT Then
				Try
					' Numeric and date defaults are parsed with the column's Format and written in
					' a normalized form. Any other type passes through unchanged.
					Select Case col.DatabaseType
						Case "bigint", "int", "smallint"
							Dim result As Long = NumberParser.ParseInteger(col.DefaultValue, col.Format)
							defaultValue = result.ToString()
						Case "decimal", "numeric", "money", "smallmoney"
							Dim result As Decimal = NumberParser.ParseDecimal(col.DefaultValue, col.Format)
							' The invariant culture is used, so the decimal separator does not
							' follow the machine's settings.
							defaultValue = result.ToString(System.Globalization.CultureInfo.InvariantCulture)
						Case "float"
							' The Double is held in a Decimal, so a value outside the Decimal
							' range throws, and the Catch below drops the default.
							Dim result As Decimal = NumberParser.ParseDouble(col.DefaultValue, col.Format)
							defaultValue = result.ToString()
						Case "datetime", "smalldatetime"
							Dim result As Date = DateParser.ParseDate(col.DefaultValue, col.Format)
							' Z is copied into the text as a literal character; the value is not
							' converted to UTC.
							defaultValue = result.ToString("yyyy-MM-dd HH:mm:ss.fffZ")

						Case Else
							defaultValue = col.DefaultValue
					End Select
				Catch ex As Exception
					' default value an invalid format, so leave it out entirely
					defaultValue = Nothing
				End Try
			ElseIf Me.tableDef.Connection.TypeOfConnection = DatabaseConnection.ConnectionType.ODBC Then
				Return Nothing
			Else
				' Connection types other than MsSql and ODBC get the default value unchanged.
				Return col.DefaultValue
			End If

			Return defaultValue
		End Function

#End Region

	End Class

End Namespace
