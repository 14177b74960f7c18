#Region "Option Statements"

Option Explicit On
Option Strict On

#End Region

#Region "Imports statements"

Imports System.Collections.Generic
Imports BaseClasses.Data.BaseColumn
Imports BaseClasses.Data.SqlBuilder

#End Region  ' Imports statements

Namespace Data

	''' <summary>
	''' A ForeignKey is a BaseKey that point to a given Primary Key in another table.
	''' </summary>
	<Serializable()> _
	Public Class ForeignKey
		Inherits BaseKey
		''' <summary>
		''' This list maps all the Primary Key Columns from the "PrimayKeyTableDefinition" 
		''' to the BaseColumn that makes up this FK.
		''' </summary>
		''' <remarks></remarks>
		Private _PrimaryKeyColumnMap As ArrayList

		''' <summary>
		''' Used to cache the display columns specified by the Foreign Key columns to be 
		''' used when displaying the value of this foreign key 
		''' </summary>
		''' <remarks></remarks>
		Private _PrimaryKeyDisplayColumns As String

		''' <summary>
		''' Used to determine if Apply Display As should be applied to this column 
		''' </summary>
		''' <remarks></remarks>
		Private _ApplyDisplayAs As Boolean

		''' <summary>
		''' Contains the pthe format for displaying the values of the foreign key.	
		''' </summary>
		''' <remarks></remarks>
		Private _PrimaryKeyDisplayFormat As String = Nothing

		''' <summary>
		''' This property holds the Shared TableDefinition of the table containing the Primary Key 
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property PrimaryKeyTableDefinition() As TableDefinition
			Get
				Return Me._PrimaryKeyTableDefinition
			End Get
			Set(ByVal value As TableDefinition)
				' A read-only key rejects any change of the table it points to.
				If Me.IsReadOnly = True Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If

				Me._PrimaryKeyTableDefinition = value
			End Set
		End Property
		Private _PrimaryKeyTableDefinition As TableDefinition

		''' <summary>
		''' This property has a list of columns from the PrimaryKeyTable which will
		''' be used to display the value of this foreign key.
		''' For example, if the FK is pointing to the Term.KeyTerm key in the Term table,
		''' Keyterm could be set to point to Term.Term and Term.Definition - If both
		''' are set then the rendered value of the FK will be displayed as:
		''' 	KeyTerm/Definition
		''' along with a hover (tool tip of the definition.
		''' Note: this value is used only for display purposes.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks>
		''' If this property is used to display columns, then the it should cached 
		''' in the '_PrimaryKeyColumns' object for improved performance
		''' </remarks>
		Public Property PrimaryKeyDisplayColumns() As String
			Get
				Return Me._PrimaryKeyDisplayColumns
			End Get
			Set(ByVal value As String)
				If IsReadOnly = True Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				' Nothing or an empty string is ignored, so this setter cannot clear the list.
				' AddRelationship writes the field directly and can clear it.
				If Not (value Is Nothing) AndAlso (value.Length > 0) Then
					Me._PrimaryKeyDisplayColumns = value
				End If
			End Set
		End Property

		''' <summary>
		''' Starts True in the constructor. Each AddRelationship call overwrites it with that
		''' column's flag, so the last column added decides.
		''' </summary>
		Public ReadOnly Property IsApplyDisplayAs As Boolean
			Get
				Return Me._ApplyDisplayAs
			End Get
		End Property

		''' <summary>
		'''  Contains the display format for displaying the values of the foreign key.
		'''  It accepts data in the same format as the string.Format() method.
		'''  The GetPrimaryKeyDisplayColumns() method is used to get an array of columns to 
		''' use in the string.Format() call.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property PrimaryKeyDisplayFormat() As String
			Get
				Return _PrimaryKeyDisplayFormat
			End Get
			Set(ByVal value As String)
				Me._PrimaryKeyDisplayFormat = value
			End Set
		End Property

		''' <summary>
		''' This property returns true if this ForeignKey is expanding values
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overridable ReadOnly Property IsExpandsValues() As Boolean
			Get
				' Trim turns Nothing into an empty string, so a missing or blank list means no
				' expansion.
				Return (Len(Trim(Me.PrimaryKeyDisplayColumns)) > 0)
			End Get
		End Property

#Region "Constructors"
		''' <summary>
		''' constructor.  Initializes member variables.
		''' </summary>
		''' <param name="name">Physical Column Name</param>
		''' <param name="tableDef">Table definition this column belongs to</param>
		''' <param name="primaryKeyTableDefinition">Table Definition of the Primary Key Table</param>
		''' <remarks></remarks>
		Public Sub New(ByVal name As String, ByVal tableDef As TableDefinition, _
									 ByVal primaryKeyTableDefinition As TableDefinition)
			MyBase.New(name, tableDef)
			Me.PrimaryKeyTableDefinition = primaryKeyTableDefinition
			' The map is kept parallel to Columns: entry i holds the parent column name for
			' Columns(i).
			Me._PrimaryKeyColumnMap = New ArrayList
			Me._PrimaryKeyDisplayColumns = Nothing
			Me._ApplyDisplayAs = True
		End Sub
#End Region

		''' <summary>
		''' Sets the primary Key Column Mappings.  This should only be used by internal Mapping tools
		''' </summary>
		''' <param name="column">The CHILD BaseColumn of this foreign key</param>
		''' <param name="primayKeyColumn">the PARENT column name for the Primary key</param>
		''' <param name="primaryKeyDisplayColumns">The display columns for this Primary Key. 
		''' If set to null or string.empty no columns are displayed, only the raw value of the key</param>
		''' <remarks></remarks>
		Public Sub AddRelationship(ByVal column As BaseColumn, ByVal primayKeyColumn As String, _
								   ByVal primaryKeyDisplayColumns As String)
			' AddColumn and the map add must stay paired and in this order. Otherwise
			' GetPrimaryKeyColumnName reads the wrong parent name by index.
			AddColumn(column)
			Me._PrimaryKeyColumnMap.Add(primayKeyColumn)
			' Each call replaces the display columns without going through the property setter.
			' The last call wins, Nothing or empty is stored as given, and the read-only check is
			' not applied.
			Me._PrimaryKeyDisplayColumns = primaryKeyDisplayColumns
			Me._ApplyDisplayAs = column.IsApplyDisplayAs
		End Sub

		''' <summary>
		''' Returns the name of the primary Key Column name for the BaseColum
		''' </summary>
		''' <param name="column">Column to search for</param>
		''' <returns>String containing the column name</returns>
		''' <remarks></remarks>
		Public Function GetPrimaryKeyColumnName(ByVal column As BaseColumn) As String
			If Me.Columns.Contains(column) Then
				' Relies on the map being parallel to Columns. A column that is not part of this
				' key gives Nothing.
				Return CType(Me._PrimaryKeyColumnMap.Item(Me.Columns.IndexOf(column)), String)
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Returns the equivalent parent column for the ingoing children column
		''' </summary>
		''' <remarks></remarks>
		Public Function GetParentColumn(ByVal childColumn As BaseColumn) As BaseColumn
			' Get the Internal name of the foreign key column that 
			' corresponds to the primary key column
			Dim lookupColName As String = Me.GetPrimaryKeyColumnName(childColumn)

			'Retrieve the parent column based on this internal name value
			Return Me.PrimaryKeyTableDefinition.ColumnList.GetByAnyName(lookupColName)
		End Function

		''' <summary>
		''' Returns a sorted arraylist of the BaseColumns found in 'dfka' 
		''' (assuming 'dfka' is a string representation of a formula containing column names)
		''' The BaseColumns are sorted "shortest names" to "longest names"
		''' </summary>
		''' <returns>an empty Arraylist if no columns are found or an Arraylist of BaseColumns found</returns>
		''' <remarks></remarks>
		Public Shared Function GetColumnListForDFKAFormula(ByVal colList As ColumnList, ByVal dfka As String) As ArrayList
			' Lowercased here, and column names are lowercased below, so every match is
			' case-insensitive.
			dfka = dfka.Trim.ToLowerInvariant
			Dim retList As New ArrayList()
			Dim returnMap As New SortedList()
			' Any exception ends in an empty list, because retList is only filled after every
			' column has been placed.
			Try

				Dim originalformula As String = dfka
				Dim indexSave As Integer
				' An empty column list or a blank formula gives an empty list, not Nothing.
				If colList Is Nothing OrElse colList.Count = 0 OrElse _
										 String.IsNullOrEmpty(dfka) Then
					Return retList
				End If
				' Sort the collist based on length so that we have a nice shortest name first listing
				' and longest name listing so that "FirstName" is before "FullFirstName"
				Dim sortedList As New ColumnList()
				' Each column is inserted before the first one whose name is no longer than its
				' own. The list therefore ends up longest name first, with equal lengths in
				' reverse input order. Together with the removal below, a long name is consumed
				' before a shorter name inside it is tested. For "=fullfirstname" with FirstName
				' and FullFirstName, only FullFirstName is returned.
				For Each bc As BaseColumn In colList
					If sortedList.Count = 0 Then
						sortedList.Add(bc)
					Else
						Dim added As Boolean = False
						For i As Integer = 0 To sortedList.Count - 1
							If CType(sortedList(i), BaseColumn).InternalName.Length <= bc.InternalName.Length Then
								sortedList.Insert(i, bc)
								added = True
								Exit For
							End If
						Next
						If Not added Then
							sortedList.Add(bc)
						End If
					End If
				Next
				Dim tempLocation As Integer
				' Reduce dfka by removing the formula code name
				Dim formulaCodeName As String = CType(colList(0), BaseColumn).TableDefinition.TableCodeName.ToLowerInvariant
				' Strips the table's code name where it qualifies a column after a space, "=", "("
				' or "+", so those prefixes cannot match a column name. Only the search copy is
				' reduced; positions are taken from the unreduced formula.
				dfka = dfka.Replace(" " & formulaCodeName & ".", "").Replace("=" & formulaCodeName & ".", "").Replace("(" & formulaCodeName & ".", "").Replace("+" & formulaCodeName & ".", "")
				For Each bc As BaseColumn In sortedList
					' A column counts only if its internal name or code name still appears in the
					' reduced text.
					If Not String.IsNullOrEmpty(bc.InternalName) AndAlso dfka.Contains(bc.InternalName.ToLowerInvariant) Then
					ElseIf Not String.IsNullOrEmpty(bc.CodeName) AndAlso dfka.Contains(bc.CodeName.ToLowerInvariant) Then
					Else
						Continue For
					End If
					' The sort key is the earliest position of either name in the full formula, so
					' results come back in order of appearance.
					Dim codeName As String = If(String.IsNullOrEmpty(bc.CodeName), bc.InternalName, bc.CodeName).ToLowerInvariant
					indexSave = originalformula.IndexOf(bc.InternalName.ToLowerInvariant)
					If indexSave < 0 Then
						indexSave = originalformula.IndexOf(codeName)
					Else
						If originalformula.IndexOf(codeName) >= 0 Then
							indexSave = Math.Min(indexSave, originalformula.IndexOf(codeName))
						End If
					End If

					'  Find out if there is an actual formula for this column in 'dfka'
					While returnMap.ContainsKey(indexSave)	 ' if this key already exists in our list
						' Another column already holds this position, as when a shorter name sits
						' inside a longer one placed earlier. Look for a later occurrence of this
						' column's names; otherwise step one character on.
						If originalformula.Length > indexSave + 1 Then
							tempLocation = indexSave
							tempLocation = originalformula.IndexOf(bc.InternalName.ToLowerInvariant, indexSave + 1)
							If tempLocation < 0 Then
								tempLocation = originalformula.IndexOf(codeName, indexSave + 1)
							Else
								If originalformula.IndexOf(codeName, indexSave + 1) >= 0 Then
									tempLocation = Math.Min(tempLocation, originalformula.IndexOf(codeName, indexSave + 1))
								End If
							End If

							If ((tempLocation > 0) _
										AndAlso (tempLocation < originalformula.Length) _
										AndAlso (tempLocation > indexSave)) Then
								indexSave = tempLocation
							Else
								indexSave = indexSave + 1
							End If
						Else
							Exit While
						End If
					End While
					' Guarantees a unique key, since SortedList.Add throws on a duplicate key.
					While returnMap.ContainsKey(indexSave)	 ' if this key already exists in our list
						indexSave = indexSave + 1
					End While
					returnMap.Add(indexSave, bc)
					' Now reduce Dfka by removing the Column Name from the dfka column formula using just the
					' Using the Ordinal Position in the formula of the column we reduce DFKA such that there are no
					' duplicate column Names in an output list
					' Ex. if formula = " =firstname & firstname " and columns includes firstName and fullFirstName 
					dfka = dfka.Replace(bc.InternalName.ToLowerInvariant, "")
				Next
				' SortedList enumerates keys in ascending order, so the columns come out in
				' formula order.
				If returnMap.Count > 0 Then
					Dim col As IDictionaryEnumerator = returnMap.GetEnumerator
					While col.MoveNext
						retList.Add(col.Value)
					End While
				End If
			Catch ex As Exception
			End Try
			Return retList
		End Function	 ' GetColumnListForDFKAFormula()

		''' <summary>
		''' Returns a list of display columns for this Primary key.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetPrimaryKeyDisplayColumns() As BaseColumn()
			' No table definition or no primary key display columns, just return
			If (Information.IsNothing(Me.PrimaryKeyDisplayColumns) OrElse _
						 Me.PrimaryKeyDisplayColumns.Trim().Length = 0) Then
				' Returns Nothing rather than an empty array when no display columns are set.
				Return Nothing
			End If

			Dim tabDef As TableDefinition
			Dim retList As New ArrayList
			Dim bc As BaseColumn = Nothing

			' Get the Primary Key's Table defnition from the ColumnList of the FK's Table definition 
			tabDef = Me.PrimaryKeyTableDefinition
			' A leading "=" marks a formula: only the columns found in it are returned, in order
			' of appearance.
			If (Me.PrimaryKeyDisplayColumns.Trim.StartsWith("=")) Then
				' This is a formula which uses various columns in conjunction
				' not all columns listed will be returned
				retList = GetColumnListForDFKAFormula(tabDef.ColumnList, Me.PrimaryKeyDisplayColumns.Trim())
			Else
				' This is a list of physical columns
				' all Columns listed will be returned
				Dim colNames() As String = Me.PrimaryKeyDisplayColumns.Split(",".ToCharArray)
				Dim colName As String
				For Each colName In colNames
					' Try looking in the primary Key's table definition for a 
					' Base Column whose name matches, and get that corresponding object
					bc = tabDef.ColumnList.GetByAnyName(colName)

					' Names that resolve to no column are dropped without error.
					If Not (Information.IsNothing(bc)) Then
						retList.Add(bc)
					End If
				Next colName
			End If
			Return CType(retList.ToArray(GetType(BaseColumn)), BaseColumn())
		End Function

		''' <summary>
		''' Taking a params.Value object (which represents a Primary Key of the table pointed
		''' to by this Foreign Key), determine from this Foreign Key definition if this value set
		''' passed is valid (exists within the primary key table in the database).
		''' </summary>
		''' <param name="val"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function IsValidValue(ByVal val As KeyValue) As Boolean
			If (Information.IsNothing(val)) Then
				Return False
			End If
			' Checks only the count and that every column name is a mapped parent column name; no
			' database lookup is made here. Names are compared with case-sensitive string
			' equality, and order is not checked.
			If val.Count <> Me.Columns.Count Then
				Return False
			End If

			Dim i As Integer
			For i = 0 To val.Count - 1
				' Make sure that this value belongs to the Primary Key column definition
				If Not Me._PrimaryKeyColumnMap.Contains(val.ColumnName(i)) Then
					Return False
				End If
			Next

			Return True
		End Function

		''' <summary>
		''' Given the IPrimaryKeyRecord, convert the record id and properties into a string
		''' suitable to be displayed to the user. It uses the IDisplay interface of the
		''' values held in the record.  Optionally, if a display columns list is definied
		''' for this Foreign Key, then the value of these selected columns is displayed.
		''' </summary>
		''' <param name="record"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overloads Function ToDisplayString(ByVal record As IPrimaryKeyRecord) As String
			' item cannot be Nothing and must be a PrimaryKey object
			If (Information.IsNothing(record)) Then
				Throw New ArgumentNullException()
			End If

			' Rejects records from any table other than the one this key points to.
			If Not record.TableAccess.TableDefinition.Equals(Me.PrimaryKeyTableDefinition) Then
				Throw New ArgumentOutOfRangeException("record", record, "object is not a record in this Column's associated table")
			End If

			' No table definition or no primary key display columns, just return
			' the unique id of the PK
			If (Information.IsNothing(Me.PrimaryKeyDisplayColumns) OrElse _
						 Me.PrimaryKeyDisplayColumns.Trim().Length = 0) Then
				' Without display columns the record's ID is shown.
				Return record.GetID.ToDisplayString()
			End If

			Dim colList() As BaseColumn
			' .
			' . Otherwise there are some display columns defined
			' .
			colList = Me.GetPrimaryKeyDisplayColumns()

			Dim bc As BaseColumn
			Dim retList As New ArrayList
			' For a formula that names no known column the list is empty, and the joined result is
			' an empty string.
			For Each bc In colList
				retList.Add(bc.ToDisplayString(record.GetValue(bc)))
			Next
			Dim retArray() As String = CType(retList.ToArray(GetType(String)), String())

			' If there is a display format, use it, otherwise
			' Join each property value together with a comma.
			If Information.IsNothing(Me.PrimaryKeyDisplayFormat) Then
				Return Join(retArray, BaseClasses.Utils.ListSeparator)
			Else
				' The string array fills the placeholders in column order. For example, display
				' columns "Term,Definition" with format "{0} - {1}" give the Term value, " - ",
				' then the Definition value. A placeholder beyond the number of columns throws
				' FormatException.
				Return String.Format(Me.PrimaryKeyDisplayFormat, retArray)
			End If
		End Function

		''' <summary>
		''' Determine if the passed in primary key object is the parent
		''' key of this Foreign Key.  This method returns false
		''' if the supplied primary key object points to a different PrimaryKeyTable than
		''' this FK's PrimaryKeyTable
		''' </summary>
		''' <param name="pk"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function IsParentKey(ByVal pk As PrimaryKey) As Boolean
			If Information.IsNothing(pk) Then
				Return False
			End If

			' A different column count can never be the parent key.
			If Me.Columns.Count <> pk.Columns.Count Then
				Return False
			End If

			If Not Me.PrimaryKeyTableDefinition.Equals(pk.TableDefinition) Then
				Return False
			Else
				Dim fkc As BaseColumn
				Dim pkc As BaseColumn
				For Each fkc In Me.Columns
					' Each column's mapped parent column must be one of the key's columns.
					pkc = Me.GetParentColumn(fkc)
					If Not (pk.Columns.Contains(pkc)) Then
						Return False
					End If
				Next
			End If

			Return True
		End Function

		''' <summary>
		''' Returns true if this foreign key is a reference key from the more-inner table
		''' to the extends table.
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks>
		''' E.g., in DeptProfiles, Assume DeptProfileLocations extends DeptProfiles
		''' Then, the foreign key from DeptProfileLocations to DeptProfiles is
		''' a ReferenceToInnerTablePrimaryKey because the primary key of DeptProfiles
		''' is also referred to as a foreign key from DeptProfileLocations (which gets
		''' mapped to the corresponding primary key column in DeptProfileLocations).
		''' In this case, the foreign key in the outertable (which is to be handled 
		''' but should be behaving the same way as the primary key)
		''' </remarks>
		Friend ReadOnly Property IsReferenceToInnerTablePrimaryKey() As Boolean
			Get
				' Requires this key to point at the parent table's own primary key.
				Dim pk As PrimaryKey = Me.PrimaryKeyTableDefinition.PrimaryKey
				If Not Me.IsParentKey(pk) Then
					Return False
				End If

				' Every column needs an inner column that is a primary key column of a physical
				' table with the parent table's name. A single column without one makes the whole
				' result False.
				For Each c As BaseColumn In Me.Columns
					Dim c2 As BaseColumn = c.InnerColumn
					If (Not Information.IsNothing(c2)) Then
						If (pk.Columns.Contains(c2)) Then
							If Me.PrimaryKeyTableDefinition.Name = c2.PhysicalTableDefinition.Name Then
								Continue For
							End If
						End If

					End If
					Return False
				Next

				Return True
			End Get
		End Property

	End Class

End Namespace
