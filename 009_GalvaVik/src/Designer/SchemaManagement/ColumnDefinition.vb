Imports BaseClasses.Data
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.SchemaManagement.Common
Imports System.Linq

Namespace Designer.SchemaManagement

	''' <summary>
	''' Contains information about a tables's column
	''' </summary>
    ''' <remarks></remarks>
	<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
	Friend Class ColumnDefinition
		Implements IDisposable ' So we can call Dispose on it if we want some memory back

#Region " Table field Member Variables "
		''' <summary>
		''' Owning table, through whose cdf() every persisted change goes. While it is Nothing,
		''' setters update fields only and the foreign-key getters return "" or Nothing.
		''' </summary>
		Private TableDefinition As XmlTableDefinition

		Private _InternalName As String = ""
		Private _DisplayName As String = ""
		Private _DefaultUiName As String = ""
		Private _Type As String = ""
		Private _DatabaseType As String = ""
		Private _LengthSet As String = ""
		Private _Default As String = ""
		Private _DBDefault As String = ""
		Private _Constraint As String = ""
		Private _Index As Boolean = False
		Private _Unique As Boolean = False
		Private _Function As String = ""
		Private _Format As String = ""
		Private _DBFormat As String = ""
		Private _PrimaryKey As Boolean = False
		Private _Permanent As Boolean = False
		Private _ComputedInDataBase As Boolean = False
		Private _Identity As Boolean = False
		Private _ReadOnly As Boolean = False
		Private _Required As Boolean = False
		Private _NotNull As Boolean = False
        ''' <summary>
        ''' Case sensitivity is the only flag that defaults to True.
        ''' </summary>
        Private _CaseSensitive As Boolean = True
		Private _Collation As String = ""
		Private _FullText As Boolean = False
		Private _VisibleWidth As String = ""
		Private _TableAliasName As String = ""
		Private _TableClassName As String = ""
		Private _CodeName As String = ""
		Private _VirtualPrimayKey As Boolean = False
		Private _DataSource As XmlDefinition.DataSources = XmlDefinition.DataSources.UnSpecified

		Private _ApplyInitializeReadingRecord As Boolean = False
		Private _ApplyInitializeUpdatingRecord As Boolean = False
		Private _ApplyInitializeInsertingRecord As Boolean = False

		Private _ApplyValidateInsertingRecord As Boolean = False
		Private _ApplyValidateUpdatingRecord As Boolean = False

		Private _ReadingRecordFormula As String = ""
		Private _UpdatingRecordFormula As String = ""
		Private _InsertingRecordFormula As String = ""

		Private _UpdatingFormula As String = ""
		Private _ExcludeFromPage As String = ""
		Private _InsertingFormula As String = ""

		'''<summary>
		''' This attribute is used to apply the Default Value.
		''' </summary>
		Private _applyDefaultValue As Boolean = False

		'''<summary>
		''' This attribute is used to apply the Label Text.
		''' </summary>
		Private _applyLableText As Boolean = False

		'''<summary>
		''' This attribute is used to apply the DFKA.
		''' </summary>
		Private _applyDFKA As Boolean = False

		Private _calculation As SQLOperationType

#End Region ' Member Variables

#Region " Table field constructors "

		''' <summary>
		''' Called when the XMLDefinition is read in.
		''' </summary>
		''' <param name="InternalName"></param>
		''' <param name="tableDefinition"></param>
        ''' <remarks></remarks>
		Friend Sub New(ByVal InternalName As String, ByVal tableDefinition As XmlTableDefinition)
			' InternalName goes through its setter before TableDefinition is assigned. The
			' setter's file update therefore returns early, and reading a definition does not
			' write the tag back. Swapping these two lines would rewrite the tag for every column
			' that is read in.
			Me.InternalName = InternalName
			Me.TableDefinition = tableDefinition
			' Calculation is kept in memory only and is never written to the definition file.
			Me.Calculation = SQLOperationType.None
		End Sub

		''' <summary>
		''' Called when a new table is imported or created.
		''' </summary>
		''' <param name="InternalName"></param>
		''' <param name="DisplayName"></param>
		''' <param name="DefaultUiName"></param>
		''' <param name="Type"></param>
		''' <param name="DatabaseType"></param>
		''' <param name="LengthSet"></param>
		''' <param name="DefaultValue"></param>
		''' <param name="DBDefaultValue"></param>
		''' <param name="Constraint"></param>
		''' <param name="Index"></param>
		''' <param name="Unique"></param>
		''' <param name="ColumnFunction"></param>
		''' <param name="Format"></param>
		''' <param name="DBFormat"></param>
		''' <param name="PrimaryKey"></param>
		''' <param name="Permanent"></param>
		''' <param name="ComputedInDataBase"></param>
		''' <param name="Identity"></param>
		''' <param name="ReadOnlyColumn"></param>
		''' <param name="Required"></param>
		''' <param name="NotNull"></param>
		''' <param name="CaseSensitive"></param>
		''' <param name="Collation"></param>
		''' <param name="FullText"></param>
		''' <param name="visibleWidth"></param>
		''' <param name="tableAliasName"></param>
		''' <param name="tableClassName"></param>
		''' <param name="virtualPK"></param>
		''' <param name="tableDefinition"></param>
        ''' <remarks></remarks>
		Friend Sub New(ByVal InternalName As String, ByVal DisplayName As String, _
		ByVal DefaultUiName As String, ByVal Type As String, ByVal DatabaseType As String, _
		ByVal LengthSet As String, ByVal DefaultValue As String, ByVal DBDefaultValue As String, _
		ByVal Constraint As String, ByVal Index As Boolean, ByVal Unique As Boolean, _
		ByVal ColumnFunction As String, ByVal Format As String, ByVal DBFormat As String, _
		ByVal PrimaryKey As Boolean, ByVal Permanent As Boolean, ByVal ComputedInDataBase As Boolean, _
		ByVal Identity As Boolean, ByVal ReadOnlyColumn As Boolean, ByVal Required As Boolean, _
		ByVal NotNull As Boolean, ByVal CaseSensitive As Boolean, ByVal Collation As String, _
		ByVal FullText As Boolean, ByVal visibleWidth As String, ByVal tableAliasName As String, _
		ByVal tableClassName As String, ByVal virtualPK As Boolean, ByVal tableDefinition As XmlTableDefinition, _
		ByVal ApplyInitializeReadingRecord As Boolean, ByVal ApplyInitializeInsertingRecord As Boolean, ByVal ApplyInitializeUpdatingRecord As Boolean, _
		ByVal ApplyValidateInsertingRecord As Boolean, ByVal ApplyValidateUpdatingRecord As Boolean, _
		ByVal ReadingRecordFormula As String, ByVal InsertingRecordFormula As String, ByVal UpdatingRecordFormula As String, _
		ByVal InsertingFormula As String, ByVal UpdatingFormula As String, ByVal ExcludeFromPage As String, ByVal ApplyLabelText As Boolean, ByVal ApplyDefaultValue As Boolean, ByVal ApplyDFKA As Boolean)

			' Fields are assigned directly, not through the properties, so creating a column
			' writes nothing to the definition file and stamps no data sources.
			Me._InternalName = InternalName
			Me._DisplayName = DisplayName
			Me._DefaultUiName = DefaultUiName
			Me._Type = Type
			Me._DatabaseType = DatabaseType
			Me._LengthSet = LengthSet
			Me._Default = DefaultValue
			Me._DBDefault = DBDefaultValue
			Me._Constraint = Constraint
			Me._Index = Index
			Me._Unique = Unique
			Me._Function = ColumnFunction
			Me._Format = Format
			Me._DBFormat = DBFormat
			Me._PrimaryKey = PrimaryKey
			Me._Permanent = Permanent
			Me._ComputedInDataBase = ComputedInDataBase
			Me._Identity = Identity
			Me._ReadOnly = ReadOnlyColumn
			Me._Required = Required
			Me._NotNull = NotNull
			Me._CaseSensitive = CaseSensitive
			Me._Collation = Collation
			Me._FullText = FullText
			Me._VisibleWidth = visibleWidth
			Me._TableAliasName = tableAliasName
			Me._TableClassName = tableClassName
			Me._VirtualPrimayKey = virtualPK
			Me.TableDefinition = tableDefinition

			Me._ApplyInitializeReadingRecord = ApplyInitializeReadingRecord
			Me._ApplyInitializeInsertingRecord = ApplyInitializeInsertingRecord
			Me._ApplyInitializeUpdatingRecord = ApplyInitializeUpdatingRecord

			Me._ApplyValidateInsertingRecord = ApplyValidateInsertingRecord
			Me._ApplyValidateUpdatingRecord = ApplyValidateUpdatingRecord

			Me._ReadingRecordFormula = ReadingRecordFormula
			Me._InsertingRecordFormula = InsertingRecordFormula
			Me._UpdatingRecordFormula = UpdatingRecordFormula
			Me._InsertingFormula = InsertingFormula
			Me._UpdatingFormula = UpdatingFormula
			Me._ExcludeFromPage = ExcludeFromPage
			Me._applyLableText = ApplyLabelText
			Me._applyDefaultValue = ApplyDefaultValue
			Me._applyDFKA = ApplyDFKA

            Me._calculation = SQLOperationType.None
		End Sub

#End Region ' Table field constructors

#Region " ColumnDefinition Properties "

		''' <summary>
		''' Gets or sets the column's internal (code) name
		''' </summary>
		Friend Property InternalName() As String
			Get
				Return Me._InternalName
			End Get
			Set(ByVal Value As String)
				Me._InternalName = Value
				Me.UpdateColumnDefinition(Definition.columnTags.INTERNAL_NAME, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's database's name
		''' </summary>
		Friend Property DisplayName() As String
			Get
				Return _DisplayName
			End Get
			Set(ByVal Value As String)
				Me._DisplayName = Value
				Me.UpdateColumnDefinition(Definition.columnTags.DISPLAY_NAME, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's Default UI Name
		''' </summary>
        Public Property DefaultUiName() As String
            Get
                Return _DefaultUiName
            End Get
            Set(ByVal Value As String)
                ' An unchanged value writes nothing and leaves the tag's data source as it is, so
                ' assigning the same name again does not restamp it with the current DataSource.
                If Me._DefaultUiName <> Value Then
                    Me._DefaultUiName = Value
                    Me.UpdateColumnDefinition(Definition.columnTags.DEFAULT_UI_NAME, Value)
                    ' Stamps the tag with the current DataSource, so set DataSource before
                    ' assigning the value.
                    Me.UpdateColumnTagDataSource(Definition.columnTags.DEFAULT_UI_NAME)
                End If
            End Set
        End Property

		''' <summary>
		''' Gets or sets the column's data type (int, boolean, string, date)
		''' </summary>
		Friend Property Type() As String
			Get
				Return _Type
			End Get
			Set(ByVal Value As String)
				Me._Type = Value
				Me.UpdateColumnDefinition(Definition.columnTags.TYPE, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's database data type, aka "sqltype" (varchar, date, etc.)
		''' </summary>
		Friend Property DatabaseType() As String
			Get
				Return Me._DatabaseType
			End Get
			Set(ByVal Value As String)
				Me._DatabaseType = Value
				Me.UpdateColumnDefinition(Definition.columnTags.DB_TYPE, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's maximum storage length
		''' </summary>
		Friend Property LengthSet() As String
			Get
				Return _LengthSet
			End Get
			Set(ByVal Value As String)
				Me._LengthSet = Value
				Me.UpdateColumnDefinition(Definition.columnTags.LENGTH_SET, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's application default value
		''' </summary>
		Public Property DefaultValue() As String
			Get
				Return _Default
			End Get
			Set(ByVal Value As String)
				Me._Default = Value
                Me.UpdateColumnDefinition(Definition.columnTags.DEFAULT_, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's database default value
		''' </summary>
        Friend Property DBDefaultValue() As String
            Get
                Return _DBDefault
            End Get
            Set(ByVal Value As String)
                ' This one has no change guard, so even an unchanged value is written and
                ' restamped.
                Me._DBDefault = Value
                Me.UpdateColumnDefinition(Definition.columnTags.DB_DEFAULT, Value)
                Me.UpdateColumnTagDataSource(Definition.columnTags.DB_DEFAULT)
            End Set
        End Property

		''' <summary>
		''' Gets or sets the column's constraint value
		''' </summary>
		Friend Property Constraint() As String
			Get
				Return Me._Constraint
			End Get
			Set(ByVal Value As String)
				' Same guard as DefaultUiName: only a real change is written and stamped.
				If Me._Constraint <> Value Then
					Me._Constraint = Value
					Me.UpdateColumnDefinition(Definition.columnTags.CONSTRAINT, Value)
					Me.UpdateColumnTagDataSource(Definition.columnTags.CONSTRAINT)
				End If
			End Set
		End Property

		''' <summary>
		''' Sets/unsets whether a column should be indexed
		''' </summary>
		Friend Property [Index]() As Boolean
			Get
				Return Me._Index
			End Get
			Set(ByVal Value As Boolean)
				Me._Index = Value
				' Flags are stored in the definition file as "Y" or "N".
				Dim indexYN As String = "N"
				If Value Then indexYN = "Y"
				Me.UpdateColumnDefinition(Definition.columnTags.INDEX, indexYN)
			End Set
		End Property

		''' <summary>
		''' Gets or sets whether a column is unique
		''' </summary>
		Friend Property Unique() As Boolean
			Get
				Return Me._Unique
			End Get
			Set(ByVal Value As Boolean)
				Me._Unique = Value
				Dim uniqueYN As String = "N"
				If Value Then uniqueYN = "Y"
				Me.UpdateColumnDefinition(Definition.columnTags.UNIQUE, uniqueYN)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's data function value (like "crypt")
		''' </summary>
		Friend Property ColumnFunction() As String
			Get
				Return Me._Function
			End Get
			Set(ByVal Value As String)
				Me._Function = Value
				Me.UpdateColumnDefinition(Definition.columnTags.FUNCTION_, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's display format
		''' </summary>
		Friend Property Format() As String
			Get
				Return Me._Format
			End Get
			Set(ByVal Value As String)
				' Same guard as DefaultUiName: only a real change is written and stamped.
				If Me._Format <> Value Then
					Me._Format = Value
					Me.UpdateColumnDefinition(Definition.columnTags.FORMAT, Value)
					Me.UpdateColumnTagDataSource(Definition.columnTags.FORMAT)
				End If
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's database format
		''' </summary>
        Friend Property DBFormat() As String
            Get
                Return Me._DBFormat
            End Get
            Set(ByVal Value As String)
                Me._DBFormat = Value
                Me.UpdateColumnDefinition(Definition.columnTags.DB_FORMAT, Value)
            End Set
        End Property

		''' <summary>
		''' Sets/unsets whether a column is part of a primary key
		''' </summary>
		Friend Property PrimaryKey() As Boolean
			Get
				Return Me._PrimaryKey
			End Get
			Set(ByVal Value As Boolean)
				Me._PrimaryKey = Value
				Dim primarykeyYN As String = "N"
				If Value Then primarykeyYN = "Y"
				Me.UpdateColumnDefinition(Definition.columnTags.PK, primarykeyYN)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the table's owner to which this column has a foreign key relationship
		''' </summary>
		Friend Property ForeignKeyTableOwner() As String
			Get
				If TableDefinition Is Nothing Then
					Return ""
				End If

				Dim highestLevelFK As ForeignKey = Nothing
				Dim tmp As ForeignKey
				' The first foreign key is taken, then replaced by any later key whose first
				' column has a non-empty DisplayAs. The result is the last key with a display
				' formula, or the first key when none has one. Only Columns(0) of each key is
				' looked at.
				For Each tmp In TableDefinition.GetForeignKeys(Me, False, ForeignKey.ForeignKeyType.Explicit)
					Dim cc As ForeignKeyColumn = CType(tmp.Columns(0), ForeignKeyColumn)
					If highestLevelFK Is Nothing Or ( _
					Not IsNothing(cc.DisplayAs) AndAlso cc.DisplayAs.Length > 0) Then
						highestLevelFK = tmp
					End If
				Next

				If Not IsNothing(highestLevelFK) Then
					Return highestLevelFK.ParentTableOwner
				End If
				Return ""
			End Get
			Set(ByVal Value As String)
                ' Written both under each foreign key and as a column tag. The getter still reads
                ' the owner from the selected foreign key.
                UpdateColumnDefinition(Definition.columnTags.FKOWNER, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the name of the table to which this column has a foreign key relationship
		''' </summary>
		Friend Property ForeignKeyTable() As String
			Get
				If TableDefinition Is Nothing Then
					Return ""
				End If

				Dim highestLevelFK As ForeignKey = Nothing
				Dim tmp As ForeignKey
				For Each tmp In TableDefinition.GetForeignKeys(Me, False, ForeignKey.ForeignKeyType.Explicit)
					Dim cc As ForeignKeyColumn = CType(tmp.Columns(0), ForeignKeyColumn)
					If highestLevelFK Is Nothing Or ( _
					Not IsNothing(cc.DisplayAs) AndAlso cc.DisplayAs.Length > 0) Then
						highestLevelFK = tmp
					End If
				Next

				If Not IsNothing(highestLevelFK) Then
					Return highestLevelFK.ParentTable
				End If
				Return ""
			End Get
			Set(ByVal Value As String)
				' FKTABLE is never written by UpdateColumnDefinition, so this assignment has no
				' effect. The getter always derives the value.
				UpdateColumnDefinition(Definition.columnTags.FKTABLE, Value)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the name of the table to which this column has a foreign key relationship
		''' </summary>
        Default Friend Property InUsedFKTable(ByVal schemaMgr As SchemaManager) As String
            Get
                ' This is the class's default property, so col(schemaMgr) reads it.
                If TableDefinition Is Nothing Then
                    Return ""
                End If

                Dim highestLevelFK As ForeignKey = Nothing
                Dim tmp As ForeignKey
                ' Same selection as ForeignKeyTableOwner, but over the keys GetInUsedFKs returns
                ' for schemaMgr.
                For Each tmp In TableDefinition.GetInUsedFKs(schemaMgr, Me, False, ForeignKey.ForeignKeyType.Explicit)
                    Dim cc As ForeignKeyColumn = CType(tmp.Columns(0), ForeignKeyColumn)
                    If highestLevelFK Is Nothing Or ( _
                    Not IsNothing(cc.DisplayAs) AndAlso cc.DisplayAs.Length > 0) Then
                        highestLevelFK = tmp
                    End If
                Next

                If Not IsNothing(highestLevelFK) Then
                    Return highestLevelFK.ParentTable
                End If
                Return ""
            End Get
            Set(ByVal Value As String)
                ' Never written, like the ForeignKeyTable setter.
                Me.UpdateColumnDefinition(Definition.columnTags.FKTABLE, Value)
            End Set
        End Property

		''' <summary>
		''' Gets or sets the column to which this column has a foreign key relationship
		''' </summary>
		Friend Property ForeignKeyColumn() As String
			Get
				If TableDefinition Is Nothing Then
					Return ""
				End If

				Dim highestLevelFK As ForeignKey
				Dim highestLevelFKC As ForeignKeyColumn = Nothing
				Dim tmp As ForeignKey
				' Same selection rule, but the chosen key column is kept instead of the key.
				For Each tmp In TableDefinition.GetForeignKeys(Me, False, ForeignKey.ForeignKeyType.Explicit)
					highestLevelFK = tmp
					Dim cc As ForeignKeyColumn = CType(highestLevelFK.Columns(0), ForeignKeyColumn)
					If highestLevelFKC Is Nothing Or ( _
					Not IsNothing(cc.DisplayAs) AndAlso cc.DisplayAs.Length > 0) Then
						highestLevelFKC = cc
					End If
				Next

				If Not IsNothing(highestLevelFKC) Then
					Return highestLevelFKC.ParentName
				End If
				Return ""
			End Get
			Set(ByVal Value As String)
				' FKCOLUMN is never written, so this assignment has no effect.
				UpdateColumnDefinition(Definition.columnTags.FKCOLUMN, Value)
			End Set
		End Property


		''' <summary>
		''' Gets the column to which this column has a foreign key relationship
		''' </summary>
        Friend ReadOnly Property InUsedFKColumn(ByVal schemaMgr As SchemaManager) As String
            Get
                If TableDefinition Is Nothing Then
                    Return ""
                End If

                Dim highestLevelFK As ForeignKey
                Dim highestLevelFKC As ForeignKeyColumn = Nothing
                Dim tmp As ForeignKey
                ' Same selection rule over the in-use keys, keeping the column.
                For Each tmp In TableDefinition.GetInUsedFKs(schemaMgr, Me, False, ForeignKey.ForeignKeyType.Explicit)
                    highestLevelFK = tmp
                    Dim cc As ForeignKeyColumn = CType(highestLevelFK.Columns(0), ForeignKeyColumn)
                    If highestLevelFKC Is Nothing Or ( _
                    Not IsNothing(cc.DisplayAs) AndAlso cc.DisplayAs.Length > 0) Then
                        highestLevelFKC = cc
                    End If
                Next

                If Not IsNothing(highestLevelFKC) Then
                    Return highestLevelFKC.ParentName
                End If
                Return ""
            End Get
        End Property

		''' <summary>
		''' Gets the foreign key to which this column's foreign key relationship is associated
		''' </summary>
		Friend ReadOnly Property ForeignKey() As ForeignKey
			Get
				' Returns Nothing, not an empty value, when detached or when the column has no
				' keys.
				If TableDefinition Is Nothing Then
					Return Nothing
				End If

				Dim highestLevelFK As ForeignKey = Nothing
				Dim tmp As ForeignKey
				For Each tmp In TableDefinition.GetForeignKeys(Me, False, ForeignKey.ForeignKeyType.Explicit)
					Dim cc As ForeignKeyColumn = CType(tmp.Columns(0), ForeignKeyColumn)
					If highestLevelFK Is Nothing Or ( _
					Not IsNothing(cc.DisplayAs) AndAlso cc.DisplayAs.Length > 0) Then
						highestLevelFK = tmp
					End If
				Next

				If Not IsNothing(highestLevelFK) Then
					Return highestLevelFK
				End If
				Return Nothing
			End Get
		End Property

		''' <summary>
		''' Gets or sets the name of the foreign key to which this column's foreign key relationship is associated
		''' </summary>
		Friend Property ForeignKeyName() As String
			Get
				If TableDefinition Is Nothing Then
					Return ""
				End If

				Dim highestLevelFK As ForeignKey = Nothing
				Dim tmp As ForeignKey
				For Each tmp In TableDefinition.GetForeignKeys(Me, False, ForeignKey.ForeignKeyType.Explicit)
					Dim cc As ForeignKeyColumn = CType(tmp.Columns(0), ForeignKeyColumn)
					If highestLevelFK Is Nothing Or ( _
					Not IsNothing(cc.DisplayAs) AndAlso cc.DisplayAs.Length > 0) Then
						highestLevelFK = tmp
					End If
				Next

				If Not IsNothing(highestLevelFK) Then
					Return highestLevelFK.Name
				End If
				Return ""
			End Get
			Set(ByVal Value As String)
				' FKNAME is never written, so this assignment has no effect.
				UpdateColumnDefinition(Definition.columnTags.FKNAME, Value)
			End Set
		End Property

		''' <summary>
		''' Gets the name of the foreign key to which this column's foreign key relationship is associated
		''' </summary>
        Friend ReadOnly Property InUsedFKName(ByVal schemaMgr As SchemaManager) As String
            Get
                If TableDefinition Is Nothing Then
                    Return ""
                End If

                Dim highestLevelFK As ForeignKey = Nothing
                Dim tmp As ForeignKey
                ' Same selection rule over the in-use keys for schemaMgr.
                For Each tmp In TableDefinition.GetInUsedFKs(schemaMgr, Me, False, ForeignKey.ForeignKeyType.Explicit)
                    Dim cc As ForeignKeyColumn = CType(tmp.Columns(0), ForeignKeyColumn)
                    If highestLevelFK Is Nothing Or ( _
                    Not IsNothing(cc.DisplayAs) AndAlso cc.DisplayAs.Length > 0) Then
                        highestLevelFK = tmp
                    End If
                Next

                If Not IsNothing(highestLevelFK) Then
                    Return highestLevelFK.Name
                End If
                Return ""
            End Get

        End Property


		''' <summary>
		''' Gets or sets the column to which this column has a foreign key relationship
		''' </summary>
		Friend Property ForeignKeyColumnDisplay() As String
			Get
				If TableDefinition Is Nothing Then
					Return ""
				End If

				Dim highestLevelFKC As ForeignKeyColumn = Nothing
				Dim fk As ForeignKey

				' Same selection rule, keeping the key column whose DisplayAs is returned.
				For Each fk In TableDefinition.GetForeignKeys(Me, False, ForeignKey.ForeignKeyType.Explicit)
					Dim fkc As ForeignKeyColumn = CType(fk.Columns(0), ForeignKeyColumn)
					If highestLevelFKC Is Nothing Or ( _
					Not IsNothing(fkc.DisplayAs) AndAlso fkc.DisplayAs.Length > 0) Then
						highestLevelFKC = fkc
					End If
				Next

				If Not IsNothing(highestLevelFKC) Then
					' Can return Nothing rather than "" when the selected column has no DisplayAs.
					Return highestLevelFKC.DisplayAs
				End If
				Return ""
			End Get
			Set(ByVal Value As String)
				' Persisted only when the column already has a foreign key.
				UpdateColumnDefinition(Definition.columnTags.FKCOLUMN_DISPLAY, Value)
			End Set
		End Property

        Friend ReadOnly Property InUseDFKA(ByVal schemaMgr As SchemaManager) As String
            Get
                If TableDefinition Is Nothing Then
                    Return ""
                End If

                Dim highestLevelFKC As ForeignKeyColumn = Nothing
                Dim fk As ForeignKey

                ' Same selection rule over the in-use keys for schemaMgr.
                For Each fk In TableDefinition.GetInUsedFKs(schemaMgr, Me, False, ForeignKey.ForeignKeyType.Explicit)
                    Dim fkc As ForeignKeyColumn = CType(fk.Columns(0), ForeignKeyColumn)
                    If highestLevelFKC Is Nothing Or ( _
                    Not IsNothing(fkc.DisplayAs) AndAlso fkc.DisplayAs.Length > 0) Then
                        highestLevelFKC = fkc
                    End If
                Next

                If Not IsNothing(highestLevelFKC) Then
                    Return highestLevelFKC.DisplayAs
                End If
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing, not an empty array, when the display formula is switched off.
        ''' </summary>
        Friend Shared Function GetOrderByColumnsFromDFKA(ByVal col As ColumnDefinition) As OrderByType()
            Dim orderByColList As New ArrayList
            Dim pos As Integer = 0

            If Not col.ApplyDFKA Then Return Nothing

            Dim columns As Generic.SortedList(Of Integer, String) = GetAllColumnsFromDFKA(col)
            ' Entries arrive ordered by where each column first appears in the formula. Position
            ' counts from 0 and every direction is ascending. For "=t.last + t.first", last gets
            ' position 0 and first gets 1.
            For Each kvp As KeyValuePair(Of Integer, String) In columns
                Dim orderByObj As New OrderByType
                orderByObj.ColumnName = kvp.Value.ToString
                orderByObj.Direction = "Asc"
                orderByObj.Position = pos.ToString
                orderByColList.Add(orderByObj)
                pos = pos + 1
            Next

            ' A formula naming no columns gives an empty array.
            Return orderByColList.ToArray(GetType(OrderByType))
        End Function

        Friend Shared Function GetAllColumnsFromDFKA(ByVal col As ColumnDefinition) As Generic.SortedList(Of Integer, String)
            Dim colList As New Generic.SortedList(Of Integer, String)

            ' The formula is compared in lower case.
            Dim dfka As String = col.ForeignKeyColumnDisplay
            If dfka IsNot Nothing Then dfka = dfka.ToLower
            ' Returns Nothing, not an empty list, when the display formula is switched off.
            If Not col.ApplyDFKA Then Return Nothing

            If Not dfka Is Nothing Then
                ' A leading "=" marks an expression over columns of the foreign table. Otherwise
                ' the whole text names a single display column.
                If dfka.Trim.StartsWith("=") Then
                    Dim foreignTableName As String = col.ForeignKeyTable
                    Dim foriengTable As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(col.ForeignKeyTable)
                    ' A foreign table without columns gives an empty list.
                    If foriengTable.GetColumns Is Nothing Then Return colList
                    Dim tableDefLoader As New TableDefinitionLoader()
                    Dim foreignTableDef As BaseClasses.Data.TableDefinition = ApplicationFunctions.GetBaseClassTableDefinition(foriengTable.TableName, foriengTable.Connection)
                    Dim foreignTableCol As ColumnDefinition
                    Dim foreignColumnName As String
                    For Each foreignTableCol In foriengTable.GetColumns
                        foreignColumnName = ApplicationFunctions.GetColumnCodeName(foreignTableDef, foreignTableCol.DisplayName)

                        ' A column counts as used when its code name occurs in the formula, and it
                        ' is keyed by the position where its code name first occurs, so the
                        ' list comes out in formula order. SortedList.Add throws ArgumentException
                        ' if two columns get the same key.
                        If dfka.Contains(foreignColumnName.ToLower) Then
                            colList.Add(dfka.IndexOf(foreignColumnName.ToLower), foreignTableCol.DisplayName)
                        End If
                    Next
                ElseIf (col.ForeignKeyColumnDisplay <> "") Then
                    ' A plain column name is returned as written, keyed at 0, without looking at
                    ' the foreign table.
                    colList.Add(0, col.ForeignKeyColumnDisplay)
                End If
            End If
            Return colList

        End Function

        Friend Shared Function IsColumnSearchable(ByVal col As ColumnDefinition) As Boolean
            ' Searchable only when the type is a searchable string type and the column is indexed
            ' as well.
            If AppWizardUtils.isString(col.Type) AndAlso AppWizardUtils.isSearchable(col.Type) AndAlso col.Index Then
                Return True
            End If
            Return False
        End Function

        Friend Shared Function GetFirstColumnInDFKAFormula(ByVal col As ColumnDefinition) As ColumnDefinition
            If Not col.ApplyDFKA Then Return Nothing
            ' The first column by position in the formula. Nothing when the formula is off or
            ' names no column.
            Dim columns() As ColumnDefinition = GetAllColumnDefinitionsForDFKAColumns(GetAllColumnsFromDFKA(col), col.ForeignKeyTable)
            If columns.Count > 0 Then
                Return columns.ElementAt(0)
            End If
            Return Nothing
        End Function

        Friend Shared Function GetAllColumnDefinitionsForDFKAColumns(ByVal columns As Generic.SortedList(Of Integer, String), ByVal tableName As String) As ColumnDefinition()
            Dim colList As New List(Of ColumnDefinition)()
            Dim _xmlTableDef As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            For Each kvp As KeyValuePair(Of Integer, String) In columns
                ' One entry per formula column, in formula position order.
                colList.Add(_xmlTableDef.GetColumnByAnyName(kvp.Value.ToString))
            Next
            Return colList.ToArray()
        End Function

        ''' <summary>
        ''' Gets the ColumnDefinition objects which contains in DFKA formula
        ''' </summary>
        ''' <param name="colList">List of ColumnDefinition object</param>
        ''' <param name="dfka">DFKA formula</param>
        ''' <returns>List of ColumnDefinition object which contains in DFKA formula</returns>
        ''' <remarks></remarks>
        Public Shared Function GetColumnListForDFKAFormula(ByVal colList As List(Of ColumnDefinition), ByVal dfka As String) As ArrayList
            ' Matching works on the trimmed, lower-cased formula.
            dfka = dfka.Trim().ToLowerInvariant()
            Dim resultList As New ArrayList()

            ' No columns, or an empty formula, gives an empty list.
            If colList Is Nothing OrElse colList.Count = 0 OrElse String.IsNullOrEmpty(dfka) Then
                Return resultList
            End If

            Dim newList As New List(Of ColumnDefinition)

            ' Builds newList sorted by display name length, longest first. Each column is inserted
            ' before the first entry that is not longer than it, so among equal lengths the later
            ' column comes first.
            For Each columenDefinition As ColumnDefinition In colList
                If newList.Count = 0 Then
                    newList.Add(columenDefinition)
                Else
                    Dim found As Boolean = False
                    For i As Integer = 0 To newList.Count - 1
                        If newList(i).DisplayName.Length <= columenDefinition.DisplayName.Length Then
                            newList.Insert(i, columenDefinition)
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        newList.Add(columenDefinition)
                    End If
                End If
            Next

            ' Table prefixes are stripped only when they follow a space or "=". The code name
            ' comes from the first column's table, so colList must hold columns of one table.
            Dim tableCodeName As String = colList(0).TableDefinition.TableCodeName().ToLowerInvariant()
            dfka = dfka.Replace(" " + tableCodeName + ".", "").Replace("=" + tableCodeName + ".", "")

            ' Longer names are matched first and then cut out of the formula, so a short name
            ' contained in a longer one is not counted again. With table code name orders, columns
            ' customername and name, and the formula "=orders.customername", only customername is
            ' returned. The result follows name length order, not formula order.
            For Each columenDefinition As ColumnDefinition In newList
                If Not String.IsNullOrEmpty(columenDefinition.DisplayName) AndAlso dfka.Contains(columenDefinition.DisplayName.ToLowerInvariant()) Then
                    resultList.Add(columenDefinition)
                    dfka = dfka.Replace(columenDefinition.DisplayName.ToLowerInvariant(), "")
                End If
            Next

            Return resultList
        End Function

        ''' <summary>
        ''' This function will return the whole width obtained as a result of DFKA formula.
        ''' </summary>
        ''' <param name="col">Column object for which you want to get the width</param>
        ''' <returns>Gets the whole visible width when DFKA formula is present as an integer</returns>
        Friend Shared Function GetWidthWhenDFKAFormlaIsSpecified(ByVal col As ColumnDefinition) As Integer
            ' The width is the sum of the visible widths of the foreign columns named in the
            ' formula, plus one for every literal character left once names, the table name, "="
            ' and spaces are removed.
            Dim dfkaType As String = col.ForeignKeyColumnDisplay
            Dim foreignTableName As String = col.ForeignKeyTable
            Dim foriengTable As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(col.ForeignKeyTable)
            Dim width As Integer = 0

            If Not dfkaType Is Nothing Then
                If dfkaType.Trim.StartsWith("=") Then
                    If Not foriengTable.GetColumns Is Nothing Then
                        Dim foreignTableCol As ColumnDefinition
                        For Each foreignTableCol In foriengTable.GetColumns
                            ' A column counts when its lower-cased display name occurs in the
                            ' lower-cased formula. The name is cut
                            ' out so that it adds no literal characters later.
                            If dfkaType.ToLower.Contains(foreignTableCol.DisplayName.ToLower) Then
                                dfkaType = dfkaType.Replace(foreignTableCol.DisplayName, "")
                                width = CInt(width + CDbl(GetDefaultVisibleWidth(foriengTable.TableName, foreignTableCol.UniqueName)))
                            End If
                        Next
                    End If
                End If
            End If
            ' This runs for every formula, including a plain column name. For a plain name such as
            ' "CustomerName" the whole length, 12, becomes the width.
            dfkaType = dfkaType.Replace(col.ForeignKeyTable, "")
            dfkaType = dfkaType.Replace("=", "")
            dfkaType = dfkaType.Replace(" ", "")

            ' Example: with columns first (width 20) and last (width 30) of table Orders, the
            ' formula "=Orders.first + Orders.last" gives 50 for the columns. After removing the
            ' names, the table name, "=" and spaces, ".+." is left and adds 3, giving 53.
            width = width + dfkaType.Length
            Return width
        End Function
        ''' <summary>
        ''' A permanent column cannot be removed.  It is a CSF column and may not be in the Table Modifications portion of the Xml Definition file.  
        '''	</summary>
        Friend Property [Permanent]() As Boolean
            Get
                Return Me._Permanent
            End Get
            Set(ByVal Value As Boolean)
                Me._Permanent = Value
                Dim permanentYN As String = "N"
                If Value Then permanentYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.PERMANENT, permanentYN)
            End Set
        End Property

		''' <summary>
		''' Sets/unsets whether a column given value is computed in the database (a computed column)
		''' </summary>
        Friend Property ComputedInDataBase() As Boolean
            Get
                Return Me._ComputedInDataBase
            End Get
            Set(ByVal Value As Boolean)
                Me._ComputedInDataBase = Value
                Dim computedInDBYN As String = "N"
                If Value Then computedInDBYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.COMPUTED_IN_DB, computedInDBYN)
                Me.UpdateColumnTagDataSource(Definition.columnTags.COMPUTED_IN_DB)
            End Set
        End Property

		''' <summary>
		''' Sets/unsets whether a column given value can be auto-generated
		''' </summary>
        Friend Property Identity() As Boolean
            Get
                Return Me._Identity
            End Get
            Set(ByVal Value As Boolean)
                Me._Identity = Value
                Dim IdentityYN As String = "N"
                If Value Then IdentityYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.IDENTITY, IdentityYN)
                Me.UpdateColumnTagDataSource(Definition.columnTags.IDENTITY)
            End Set
        End Property

		''' <summary>
		''' Sets/unsets whether a column given value can be modified
		''' </summary>
        Friend Property ReadOnlyColumn() As Boolean
            Get
                Return Me._ReadOnly
            End Get
            Set(ByVal Value As Boolean)
                Me._ReadOnly = Value
                Dim ReadOnlyYN As String = "N"
                If Value Then ReadOnlyYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.READ_ONLY, ReadOnlyYN)
                Me.UpdateColumnTagDataSource(Definition.columnTags.READ_ONLY)
            End Set
        End Property

		''' <summary>
		''' Sets/unsets whether a column given value is required
		''' </summary>
		Friend Property Required() As Boolean
			Get
				Return Me._Required
			End Get
			Set(ByVal Value As Boolean)
				Me._Required = Value
				Dim requiredYN As String = "N"
				If Value Then requiredYN = "Y"
				Me.UpdateColumnDefinition(Definition.columnTags.REQUIRED, requiredYN)
			End Set
		End Property

		''' <summary>
		''' Sets/unsets whether a column given value is not null
		''' </summary>
		Friend Property NotNull() As Boolean
			Get
				Return Me._NotNull
			End Get
			Set(ByVal Value As Boolean)
				Me._NotNull = Value
				Dim notnullYN As String = "N"
				If Value Then notnullYN = "Y"
				Me.UpdateColumnDefinition(Definition.columnTags.NOT_NULL, notnullYN)
			End Set
		End Property

		''' <summary>
		''' Sets/unsets whether a column's given value is case sensitive
		''' </summary>
        Friend Property CaseSensitive() As Boolean
            Get
                Return Me._CaseSensitive
            End Get
            Set(ByVal Value As Boolean)
                Me._CaseSensitive = Value
                Dim caseSensitiveYN As String = "N"
                If Value Then caseSensitiveYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.CASE_SENSITIVE, caseSensitiveYN)
                Me.UpdateColumnTagDataSource(Definition.columnTags.CASE_SENSITIVE)
            End Set
        End Property

		''' <summary>
		''' A String that corresponds to a against a predifined list of Collations from MsSqlServer.
		''' </summary>
		Friend Property Collation() As String
			Get
				Return Me._Collation
			End Get
			Set(ByVal Value As String)
				Me._Collation = Value
				Me.UpdateColumnDefinition(Definition.columnTags.COLLATION, Value)
			End Set
		End Property

		''' <summary>
		''' Sets/unsets Full Text Search (CONTAINS)
		''' </summary>
        Friend Property FullText() As Boolean
            Get
                Return Me._FullText
            End Get
            Set(ByVal Value As Boolean)
                Me._FullText = Value
                Dim FullTextYN As String = "N"
                If Value Then FullTextYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.FULL_TEXT, FullTextYN)
                Me.UpdateColumnTagDataSource(Definition.columnTags.FULL_TEXT)
            End Set
        End Property


		''' <summary>
		''' Gets or sets the column's default visible width
		''' </summary>
        Friend Property VisibleWidth() As String
            Get
                Return Me._VisibleWidth
            End Get
            Set(ByVal Value As String)
                Me._VisibleWidth = Value
                Me.UpdateColumnDefinition(Definition.columnTags.VISIBLE_WIDTH, Value)
            End Set
        End Property

		''' <summary>
		''' Some Workspace tables access Galvavik Records as well as non-Galvavik records. This property allows
		''' an alias name to be assigned to the table so that it's record can be distiguished from other records.
		''' </summary>
		Friend Property TableAliasName() As String
			Get
				Return Me._TableAliasName
			End Get
			Set(ByVal Value As String)
				Me._TableAliasName = Value
				Me.UpdateColumnDefinition(Definition.columnTags.TABLE_ALIAS_NAME, Value)
			End Set
		End Property

		''' <summary>
		''' Some Workspace tables access Galvavik Records as well as non-Galvavik records. This property allows
		''' the name of the 3rd party class to be assigned to the table so that it's record can be distiguished 
		''' from other records.  This field is populated only if the table access is defined by a Python or 
		''' Perl RecordAccessor class. 
		''' </summary>
		Friend Property TableClassName() As String
			Get
				Return Me._TableClassName
			End Get
			Set(ByVal Value As String)
				Me._TableClassName = Value
				Me.UpdateColumnDefinition(Definition.columnTags.TABLE_CLASS_NAME, Value)
			End Set
		End Property

		''' <summary>
		''' Represents an Galvavik Primary Key's Value
		''' </summary>
		Friend ReadOnly Property VirtualPrimayKey() As Boolean
			Get
				Return Me._VirtualPrimayKey
			End Get
		End Property

		''' <summary>
		''' Write-only overload. The getter above reads the flag, and this setter also takes the
		''' source the change is stamped with.
		''' </summary>
		Friend WriteOnly Property VirtualPrimayKey(ByVal source As XmlDefinition.DataSources) As Boolean
			Set(ByVal Value As Boolean)
				' An unchanged value writes nothing, stamps nothing and does not mark the table as
				' modified.
				If _VirtualPrimayKey = Value Then Exit Property

				Me._VirtualPrimayKey = Value
				Dim VirtualPrimayKeyYn As String = "N"
				If Value Then VirtualPrimayKeyYn = "Y"

				' DataSource is switched to the caller's source only around the write, so the tag
				' is stamped with that source. It is then restored, so the column's own DataSource
				' is unchanged afterwards.
				Dim saved As XmlDefinition.DataSources = DataSource
				DataSource = source
				Me.UpdateColumnDefinition(Definition.columnTags.PK_VIRTUAL, VirtualPrimayKeyYn)
				Me.UpdateColumnTagDataSource(Definition.columnTags.PK_VIRTUAL)
				DataSource = saved
				If Not (Me.TableDefinition Is Nothing) Then
					' Only a change coming from the user marks the table as modified.
					If source = XmlDefinition.DataSources.User Then Me.TableDefinition.SetModifyInformation()
				End If
			End Set
		End Property

		''' <summary>
		''' Used to reference a column when ambiguity may exist between two 
		''' columns with the same DisplayName
		''' </summary>
		Friend ReadOnly Property UniqueName() As String
			Get
                ' A non-blank alias qualifies the name; alias "Ext" and display name "Id" give
                ' "Ext.Id".
                If TableAliasName IsNot Nothing AndAlso TableAliasName.Trim() <> "" Then
                    Return TableAliasName & "." & DisplayName
                Else
                    Return DisplayName
                End If
			End Get
		End Property

		''' <summary>
		''' Gets the column's parent XmlTableDefinition
		''' </summary>
		Friend ReadOnly Property TableDef() As XmlTableDefinition
			Get
				Return Me.TableDefinition
			End Get
		End Property

		''' <summary>
		''' Gets or sets the column's data source
		''' </summary>
		Friend Property DataSource() As XmlDefinition.DataSources
			Get
				Return Me._DataSource
			End Get
			Set(ByVal Value As XmlDefinition.DataSources)
				' Changing the source writes nothing. It only decides how later changes to tracked
				' tags are stamped.
				Me._DataSource = Value
			End Set
		End Property

		''' <summary>
		''' Gets wether to apply the variable initialize in reading record event
		''' </summary>
        Public Property ApplyInitializeReadingRecord() As Boolean
            Get
                Return Me._ApplyInitializeReadingRecord
            End Get
            Set(ByVal Value As Boolean)
                Me._ApplyInitializeReadingRecord = Value
                Dim initializeReadingRecordYn As String = "N"
                If Value Then initializeReadingRecordYn = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.APPLY_INITIALIZE_READING_RECORD, initializeReadingRecordYn)
            End Set
        End Property

		''' <summary>
		''' Gets wether to apply the variable initialize in inserting record event
		''' </summary>
        Public Property ApplyInitializeInsertingRecord() As Boolean
            Get
                Return Me._ApplyInitializeInsertingRecord
            End Get
            Set(ByVal Value As Boolean)
                Me._ApplyInitializeInsertingRecord = Value
                Dim initializeInsertingRecordYn As String = "N"
                If Value Then initializeInsertingRecordYn = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.APPLY_INITIALIZE_INSERTING_RECORD, initializeInsertingRecordYn)
            End Set
        End Property

		''' <summary>
		''' Gets wether to apply the variable initialize in updating record event
		''' </summary>
        Public Property ApplyInitializeUpdatingRecord() As Boolean
            Get
                Return Me._ApplyInitializeUpdatingRecord
            End Get
            Set(ByVal Value As Boolean)
                Me._ApplyInitializeUpdatingRecord = Value
                Dim initializeUpdatingRecordYn As String = "N"
                If Value Then initializeUpdatingRecordYn = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.APPLY_INITIALIZE_UPDATING_RECORD, initializeUpdatingRecordYn)
            End Set
        End Property

        Public Property ApplyValidateInsertingRecord() As Boolean
            Get
                Return Me._ApplyValidateInsertingRecord
            End Get
            Set(ByVal Value As Boolean)
                Me._ApplyValidateInsertingRecord = Value
                Dim validateInsertingRecordYN As String = "N"
                If Value Then validateInsertingRecordYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.APPLY_VALIDATE_INSERTING_RECORD, validateInsertingRecordYN)
            End Set
        End Property

        Public Property ApplyValidateUpdatingRecord() As Boolean
            Get
                Return Me._ApplyValidateUpdatingRecord
            End Get
            Set(ByVal Value As Boolean)
                Me._ApplyValidateUpdatingRecord = Value
                Dim validateUpdatingRecordYN As String = "N"
                If Value Then validateUpdatingRecordYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.APPLY_VALIDATE_UPDATING_RECORD, validateUpdatingRecordYN)
            End Set
        End Property

		Public Property ApplyLabelText() As Boolean
			Get
				Return Me._applyLableText
			End Get
			Set(ByVal Value As Boolean)
				Me._applyLableText = Value
				'Label Text
				Dim labeltextYN As String = "N"
				If Value Then labeltextYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.APPLY_LABELTEXT, labeltextYN)
			End Set
		End Property
		Public Property ApplyDefaultValue() As Boolean
			Get
				Return Me._applyDefaultValue
			End Get
			Set(ByVal Value As Boolean)
				Me._applyDefaultValue = Value
				Dim defaultValueYN As String = "N"
				If Value Then defaultValueYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.APPLY_DEFAULTVALUE, defaultValueYN)
			End Set
		End Property

		Public Property ApplyDFKA() As Boolean
			Get
				Return Me._applyDFKA
			End Get
			Set(ByVal Value As Boolean)
				Me._applyDFKA = Value
				Dim defaultValueYN As String = "N"
				If Value Then defaultValueYN = "Y"
                Me.UpdateColumnDefinition(Definition.columnTags.APPLY_DFKA, defaultValueYN)
			End Set
		End Property

		''' <summary>
		''' Gets or sets the column's reading record initialize formula
		''' </summary>
        Public Property InitializeReadingRecordFormula() As String
            Get
                Return Me._ReadingRecordFormula
            End Get
            Set(ByVal Value As String)
                Me._ReadingRecordFormula = Value

                Me.UpdateColumnDefinition(Definition.columnTags.READING_RECORD_FORMULA, Value)
            End Set
        End Property

		''' <summary>
		''' Gets or sets the column's inserting record initialize formula
		''' </summary>
        Public Property InitializeInsertingRecordFormula() As String
            Get
                Return Me._InsertingRecordFormula
            End Get
            Set(ByVal Value As String)
                Me._InsertingRecordFormula = Value

                Me.UpdateColumnDefinition(Definition.columnTags.INSERTING_RECORD_FORMULA, Value)
            End Set
        End Property

		''' <summary>
		''' Gets or sets the column's updating record initialize formula
		''' </summary>
        Public Property InitializeUpdatingRecordFormula() As String
            Get
                Return Me._UpdatingRecordFormula
            End Get
            Set(ByVal Value As String)
                Me._UpdatingRecordFormula = Value

                Me.UpdateColumnDefinition(Definition.columnTags.UPDATING_RECORD_FORMULA, Value)
            End Set
        End Property

		''' <summary>
		''' Gets or sets the column's inserting validation formula
		''' </summary>
        Public Property ValidateInsertingRecordFormula() As String
            Get
                Return Me._InsertingFormula
            End Get
            Set(ByVal Value As String)
                Me._InsertingFormula = Value

                Me.UpdateColumnDefinition(Definition.columnTags.INSERTING_FORMULA, Value)
            End Set
        End Property

		''' <summary>
		''' Gets or sets the column's Updating Value Formula
		''' </summary>
        Public Property ValidateUpdatingRecordFormula() As String
            Get
                Return Me._UpdatingFormula
            End Get
            Set(ByVal Value As String)
                Me._UpdatingFormula = Value

                Me.UpdateColumnDefinition(Definition.columnTags.UPDATING_FORMULA, Value)
            End Set
        End Property

        Public Property ExcludeFromPage() As String
            Get
                Return Me._ExcludeFromPage
            End Get
            Set(ByVal Value As String)
                Me._ExcludeFromPage = Value
                Dim excludeFromPageYn As String = ""
                ' Only "Yes" and "No" write a flag. Any other value, including "", removes the tag
                ' while the field still keeps the raw value.
                If Value = "Yes" Then
                    excludeFromPageYn = "Yes"
                ElseIf Value = "No" Then
                    excludeFromPageYn = "No"
                End If

                If excludeFromPageYn = "" Then
                    'In D3 code, the new table being imported into D3 has all columns
                    ' checked to be excluded from the BizMock page.  The design is such that only columns in
                    ' the Xml definition file but not in the Mock page file are added.  This bug check was needed
                    ' to put the yes/no into the Mock definition file.
                    RemoveColumnNode(Definition.columnTags.EXCLUDE_FROM_PAGE)
                Else
                    Me.UpdateColumnDefinition(Definition.columnTags.EXCLUDE_FROM_PAGE, excludeFromPageYn)
                End If
            End Set
        End Property


		Public Property Calculation() As SQLOperationType
			Get
				Return Me._calculation
			End Get
			Set(ByVal Value As SQLOperationType)
				' Not persisted, unlike the other setters.
				Me._calculation = Value
			End Set
		End Property

        Friend Function GetForeignKeys(Optional ByVal getByType As Boolean = False, Optional ByVal FKType As ForeignKey.ForeignKeyType = ForeignKey.ForeignKeyType.Explicit) As ArrayList
            If TableDefinition Is Nothing Then
                ' A detached column returns an empty list, so callers can loop without a null
                ' check.
                Return New ArrayList(1)
            Else
                Return TableDefinition.GetForeignKeys(Me, getByType, FKType)
            End If
        End Function


        ''' <summary>
        ''' Gets foreign keys that are in used as ArrayList
        ''' </summary>
        ''' <param name="schemaMgr"></param>
        ''' <param name="getByType"></param>
        ''' <param name="FKType"></param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Get ForeignKey objects in use
        ''' </remarks>
        Friend Function GetInUsedFKs(ByVal schemaMgr As SchemaManager, Optional ByVal getByType As Boolean = False, Optional ByVal FKType As ForeignKey.ForeignKeyType = ForeignKey.ForeignKeyType.Explicit) As ArrayList
            If TableDefinition Is Nothing Then
                Return New ArrayList(1)
            Else
                Return TableDefinition.GetInUsedFKs(schemaMgr, Me, getByType, FKType)
            End If
        End Function

		''' <summary>
		''' Given a foreign key name, gets the corresponding foreignKey, by default explicit foreign key.
		''' For more coustmization, use "foreignKey.GetForeignKey(ByVal fkName As String, ByVal getByType As Boolean, ByVal FKType As ForeignKeyType)".
		''' </summary>
		''' <param name="fkName"></param>
		''' <returns>The corresponding foreign key; nothing otherwise</returns>
        Friend Function GetForeignKey(ByVal fkName As String) As ForeignKey
            Dim fk As ForeignKey
            For Each fk In Me.GetForeignKeys()
                ' Names compare case-insensitively through invariant upper case; the first match
                ' wins.
                If fk.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(fkName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                    Return fk
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Given a foreign key name, gets the corresponding in used foreignKey, by default explicit foreign key.
        ''' For more coustmization, use "foreignKey.GetForeignKey(ByVal fkName As String, ByVal getByType As Boolean, ByVal FKType As ForeignKeyType)".
        ''' </summary>
        ''' <param name="fkName">foreking key name</param>
        ''' <param name="schemaMgr">schema manager</param>
        ''' <returns>The corresponding foreign key; nothing otherwise</returns>
        Friend Function GetInUsedFK(ByVal schemaMgr As SchemaManager, ByVal fkName As String) As ForeignKey
            Dim fk As ForeignKey
            For Each fk In Me.GetInUsedFKs(schemaMgr)
                ' Same comparison as GetForeignKey, over the in-use keys.
                If fk.Name.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(fkName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                    Return fk
                End If
            Next
            Return Nothing
        End Function


		''' <summary>
		''' Sets a foreign key to this column. Currently only one foreign key per column is supported,
		''' thus you cannot have two foreign key relationships on the same column at the same time.
		''' If there already is a foreign key on this column, it will be overwritten by the foreign 
		''' key to be added.
		''' </summary>
		''' <param name="fkName">foreign key name</param>
		''' <param name="parentTable">parent table name</param>
		''' <param name="parentTableOwner">parent table owner</param>
		''' <param name="fkType">Explicit or Implicit</param>
		''' <param name="parentColumnName">parent column name</param>
		''' <param name="displayAs">display column name</param>
		''' <remarks>
		''' Foreign key UI 
		''' foreign key revison
		''' imlementing foreign key notification mechanism
		''' </remarks>
        Friend Sub SetForeignKey(ByVal fkName As String, ByVal parentTable As String, ByVal parentTableOwner As String, ByVal fkType As ForeignKey.ForeignKeyType, ByVal parentColumnName As String, ByVal displayAs As String)
            ' Builds a single-column key from this column's internal and unique names.
            Dim fk As New ForeignKey(fkName, parentTable, parentTableOwner, fkType)
            Dim fkc As New ForeignKeyColumn(Me.InternalName, Me.UniqueName, parentColumnName, displayAs)
            fk.AddColumn(fkc)
            ' Needs an attached table; there is no check for Nothing here.
            TableDefinition.SetForeignKey(fk)
            ' Switching the display formula on after the key is in place persists APPLY_DFKA as
            ' "Y", so a newly set key always has its formula enabled.
            Me.ApplyDFKA = True
        End Sub

		''' <summary>
		''' Removes a foreign key from the column.
		''' </summary>
		''' <param name="fkName">foreign key name</param>
		''' <remarks>
		''' Foreign key UI 
		''' foreign key revison
		''' </remarks>
		Friend Sub RemoveForeignKey(ByVal fkName As String)
			' Updates definition file by removing Fk tag 
			' and updates memory by removing from ArrayList
			' and cross table references
			TableDefinition.RemoveColumnForeignKey(Me, fkName)
		End Sub

		''' <summary>
		''' Overrides hashCode based on UniqueName
		''' </summary>
		''' <remarks></remarks>
		Public Overrides Function GetHashCode() As Integer
            ' Hashes the same alias and display name pair that UniqueName uses, only with another
            ' separator. The hash changes when either of them changes, so do not rename a column
            ' while it is a key in a hashed collection.
            If TableAliasName IsNot Nothing AndAlso TableAliasName.Trim() <> "" Then
                Return (TableAliasName & "<>" & DisplayName).GetHashCode()
            Else
                Return DisplayName.GetHashCode()
            End If
		End Function

        'VISIBLE_WIDTH_DEFAULT
        Friend Shared Function GetDefaultVisibleWidth(ByVal tableName As String, ByVal fieldName As String) As String
            Dim colDef As ColumnDefinition
            colDef = SchemaMgr.GetCurrentlyLinkedColumnDefinition(tableName, fieldName)

            Dim defVisibleWidth As String
            ' This marker value means the width is calculated from the column instead of being
            ' stored.
            If colDef.VisibleWidth = "%LANRODEX_DEFAULT%" Then
                defVisibleWidth = CodeGenerator.ImlUtils.CalculateDefaultVisibleWidth(colDef)
            Else
                defVisibleWidth = colDef.VisibleWidth
            End If

            ' Non-numeric, zero or negative widths give Nothing, for example "0" or "abc".
            If IsNumeric(defVisibleWidth) AndAlso CDbl(defVisibleWidth) > 0 Then
                Return defVisibleWidth
            Else
                Return Nothing
            End If
        End Function

        'MAX_LENGTH_DEFAULT
        Friend Shared Function GetDefaultMaxLength(ByVal tableName As String, ByVal fieldName As String) As String
            Dim colDef As ColumnDefinition
            colDef = SchemaMgr.GetCurrentlyLinkedColumnDefinition(tableName, fieldName)

            Dim defMaxLength As String = CodeGenerator.ImlUtils.CalculateDefaultMaxLength(colDef)

            ' Same rule as the visible width: only a positive number is returned.
            If IsNumeric(defMaxLength) AndAlso CDbl(defMaxLength) > 0 Then
                Return defMaxLength
            Else
                Return Nothing
            End If
        End Function


#End Region ' End ColumnDefinition Properties

#Region " TAG Data Source Property"

		Friend ReadOnly Property IsDefaultUINameUserDefined() As Boolean
			Get
                ' An UnSpecified source counts as user defined, as it also does for Format and
                ' Constraint. The other user-defined checks accept only an explicit User source.
                Return (GetColumnTagDataSource(Definition.columnTags.DEFAULT_UI_NAME) = XmlDefinition.DataSources.User) _
                        Or (GetColumnTagDataSource(Definition.columnTags.DEFAULT_UI_NAME) = XmlDefinition.DataSources.UnSpecified)
			End Get
		End Property

		Friend ReadOnly Property GetDefaultUINameDataSource() As XmlDefinition.DataSources
			Get
				Return GetColumnTagDataSource(Definition.columnTags.DEFAULT_UI_NAME)
			End Get
		End Property

		Friend ReadOnly Property IsFormatUserDefined() As Boolean
			Get
                Return (GetColumnTagDataSource(Definition.columnTags.FORMAT) = XmlDefinition.DataSources.User) _
                        Or (GetColumnTagDataSource(Definition.columnTags.FORMAT) = XmlDefinition.DataSources.UnSpecified)
			End Get
		End Property

		Friend ReadOnly Property GetFormatDataSource() As XmlDefinition.DataSources
			Get
				Return GetColumnTagDataSource(Definition.columnTags.FORMAT)
			End Get
		End Property

		Friend ReadOnly Property IsConstraintUserDefined() As Boolean
			Get
                Return (GetColumnTagDataSource(Definition.columnTags.CONSTRAINT) = XmlDefinition.DataSources.User) _
                        Or (GetColumnTagDataSource(Definition.columnTags.CONSTRAINT) = XmlDefinition.DataSources.UnSpecified)
			End Get
		End Property

		Friend ReadOnly Property GetConstraintDataSource() As XmlDefinition.DataSources
			Get
				Return GetColumnTagDataSource(Definition.columnTags.CONSTRAINT)
			End Get
		End Property

		Friend ReadOnly Property IsVirtualPrimayKeyUserDefined() As Boolean
			Get
				' Only an explicit User source counts.
				Return (GetColumnTagDataSource(Definition.columnTags.PK_VIRTUAL) = XmlDefinition.DataSources.User)
			End Get
		End Property

		Friend ReadOnly Property GetVirtualPrimaryKeyDataSource() As XmlDefinition.DataSources
			Get
				Return GetColumnTagDataSource(Definition.columnTags.PK_VIRTUAL)
			End Get
		End Property

		Friend ReadOnly Property IsDBDefaultUserDefined() As Boolean
			Get
				Return (GetColumnTagDataSource(Definition.columnTags.DB_DEFAULT) = XmlDefinition.DataSources.User)
			End Get
		End Property

		Friend ReadOnly Property GetDBDefaultDataSource() As XmlDefinition.DataSources
			Get
				Return GetColumnTagDataSource(Definition.columnTags.DB_DEFAULT)
			End Get
		End Property

		Friend ReadOnly Property IsComputedInDatabaseUserDefined() As Boolean
			Get
				Return (GetColumnTagDataSource(Definition.columnTags.COMPUTED_IN_DB) = XmlDefinition.DataSources.User)
			End Get
		End Property

		Friend ReadOnly Property GetComputedInDatabaseDataSource() As XmlDefinition.DataSources
			Get
				Return GetColumnTagDataSource(Definition.columnTags.COMPUTED_IN_DB)
			End Get
		End Property

		Friend ReadOnly Property IsIdentityUserDefined() As Boolean
			Get
				Return (GetColumnTagDataSource(Definition.columnTags.IDENTITY) = XmlDefinition.DataSources.User)
			End Get
		End Property

		Friend ReadOnly Property GetIdentityDataSource() As XmlDefinition.DataSources
			Get
				Return GetColumnTagDataSource(Definition.columnTags.IDENTITY)
			End Get
		End Property

		Friend ReadOnly Property IsReadOnlyUserDefined() As Boolean
			Get
				Return (GetColumnTagDataSource(Definition.columnTags.READ_ONLY) = XmlDefinition.DataSources.User)
			End Get
		End Property

		Friend ReadOnly Property GetReadOnlyDataSource() As XmlDefinition.DataSources
			Get
				Return GetColumnTagDataSource(Definition.columnTags.READ_ONLY)
			End Get
		End Property

		Friend ReadOnly Property IsCaseSensitiveDBDefined() As Boolean
			Get
				' Only an explicit Database source counts.
				Return (GetColumnTagDataSource(Definition.columnTags.CASE_SENSITIVE) = XmlDefinition.DataSources.Database)
			End Get
		End Property

		Friend ReadOnly Property IsFullTextDBDefined() As Boolean
			Get
				' Anything other than User, including UnSpecified, counts as database defined.
				Return (GetColumnTagDataSource(Definition.columnTags.FULL_TEXT) <> XmlDefinition.DataSources.User)
			End Get
		End Property

#End Region

#Region " Database Data Type "

		Friend ReadOnly Property IsDatabaseTypeBinary() As Boolean
			Get
				' The type mapping depends on the server type of the table's connection, so this
				' needs an attached table. The Guid and Time checks do not use the connection.
				Return DataTypes.IsTypeCodeBinary(DataTypes.DbTypeToSystemTypeCode(DatabaseType, TableDef.Connection.TypeOfServer))
			End Get
		End Property

		Friend ReadOnly Property IsDatabaseTypeDateTime() As Boolean
			Get
				Return DataTypes.IsTypeCodeDateTime(DataTypes.DbTypeToSystemTypeCode(DatabaseType, TableDef.Connection.TypeOfServer))
			End Get
		End Property

		Friend ReadOnly Property IsDatabaseTypeGuid() As Boolean
			Get
				Return DataTypes.IsDbTypeGuid(DatabaseType)
			End Get
		End Property

		Friend ReadOnly Property IsDatabaseTypeNumeric() As Boolean
			Get
				Return DataTypes.IsTypeCodeNumeric(DataTypes.DbTypeToSystemTypeCode(DatabaseType, TableDef.Connection.TypeOfServer))
			End Get
		End Property

		Friend ReadOnly Property IsDatabaseTypeString() As Boolean
			Get
				Return DataTypes.IsTypeCodeString(DataTypes.DbTypeToSystemTypeCode(DatabaseType, TableDef.Connection.TypeOfServer))
			End Get
		End Property

		Friend ReadOnly Property IsDatabaseTypeTime() As Boolean
			Get
				Return DataTypes.IsDbTypeTime(DatabaseType)
			End Get
		End Property

#End Region

#Region "Private Update Column Table Definition XML file "

		''' <summary>
		''' Update definition file (memory update and file update)
		''' </summary>
		''' <param name="columnTag"></param>
		''' <param name="value"></param>
		''' <remarks></remarks>
        Private Sub UpdateColumnDefinition(ByVal columnTag As Definition.columnTags, ByVal value As String)

            ' A column with no table, as during construction or after Dispose, keeps its changes
            ' in memory only.
            If TableDefinition Is Nothing Then Exit Sub

            ' A Nothing value is written as an empty string.
            Dim vl As String = ""
            If Not (value Is Nothing) Then vl = value

            ' Foreign key table, name and column are always derived from the table's foreign-key
            ' list, so these tags are never written per column. The matching property setters
            ' therefore change nothing, and a relationship is changed only through SetForeignKey
            ' or RemoveForeignKey.
            If columnTag = Definition.columnTags.FKCOLUMN Then
                Exit Sub
            ElseIf columnTag = Definition.columnTags.FKNAME Then
                Exit Sub

            ElseIf columnTag = Definition.columnTags.FKTABLE Then
                Exit Sub

            ElseIf (columnTag = Definition.columnTags.FKTABLE) Then
                Exit Sub

            End If

            Dim cdfDefinition As Definition = TableDefinition.cdf()

            ' The display formula is stored under the first foreign key only. With no foreign key
            ' on the column, nothing is written.
            If columnTag = Definition.columnTags.FKCOLUMN_DISPLAY Then
                Dim fk As ForeignKey = Nothing
                For Each fk In Me.GetForeignKeys()
                    ' The loop exits at once, leaving fk as the first key, or Nothing when the
                    ' column has none.
                    Exit For 'Only one foerignkey is accepted in D3
                Next
                If fk IsNot Nothing Then cdfDefinition.CreateOrUpdateColumnFK(columnTag, Integer.Parse(Me.InternalName), fk.Name, vl)
            ElseIf columnTag = Definition.columnTags.FKOWNER Then
                ' The owner is written under every foreign key of the column and then once more as
                ' a plain column tag.
                Dim fk As ForeignKey = Nothing
                For Each fk In Me.GetForeignKeys()
                    cdfDefinition.CreateOrUpdateColumnFK(columnTag, Integer.Parse(Me.InternalName), fk.Name, vl)
                Next
                cdfDefinition.CreateOrUpdateColumn(columnTag, Integer.Parse(Me.InternalName), vl)
            ElseIf columnTag = Definition.columnTags.REQUIRED Then
                ' Required is also written as the column element's attribute, where IsRequired reads it.
                cdfDefinition.SetColumnRequired(cdfDefinition.CreateOrUpdateColumn(columnTag, Integer.Parse(Me.InternalName), vl), vl = "Y")
            Else
                ' Integer.Parse requires InternalName to be integer text such as "7". Anything
                ' else throws FormatException before the file is touched.
                cdfDefinition.CreateOrUpdateColumn(columnTag, Integer.Parse(Me.InternalName), vl)
            End If

        End Sub


        Private Sub UpdateColumnTagDataSource(ByVal columnTag As Definition.columnTags)
            If TableDefinition Is Nothing Then Exit Sub
            ' Tags are stamped only when the column has a known source. While DataSource is
            ' UnSpecified, the tag keeps whatever source it had.
            If Me.DataSource = XmlDefinition.DataSources.UnSpecified Then Exit Sub

            Dim cdfDefinition As Definition = TableDefinition.cdf()

            ' The id is parsed and turned back into text, so here too InternalName must be integer
            ' text.
            cdfDefinition.UpdateColumnTagDataSource(columnTag, CStr(Integer.Parse(Me.InternalName)), Me.DataSource)
        End Sub


		Private Sub RemoveColumnNode(ByVal key As Definition.columnTags)
			If TableDefinition Is Nothing Then Exit Sub
			Dim cdfDefinition As Definition = TableDefinition.cdf()
			' Detached columns change nothing here either.
			cdfDefinition.RemoveColumnNode(Integer.Parse(Me.InternalName), key)
		End Sub


		Private Function GetColumnTagDataSource(ByVal columnTag As Definition.columnTags) As XmlDefinition.DataSources
			' There is no check for a missing table here, unlike the update helpers, so the column
			' must be attached before any data-source query.
			Dim cdfDefinition As Definition = TableDefinition.cdf()
			Return cdfDefinition.GetColumnTagDataSource(columnTag, CStr(Integer.Parse(Me.InternalName)))
		End Function

		Friend Sub Dispose() Implements IDisposable.Dispose
			' Only detaches the table. Afterwards setters change memory only and the foreign-key
			' getters return empty values.
			TableDefinition = Nothing ' Say that this column no longer points at a table
		End Sub

#End Region

	End Class

End Namespace
