#Region "BaseColumn"

Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Imports System
Imports System.Globalization
Imports System.ComponentModel


Namespace Data
    
    ''' <summary>
    ''' Abstract, serializable base for all column kinds. It holds the metadata, and its guarded
    ''' setters stop accepting changes once the column is read-only. Subclasses supply the type,
    ''' validation, parsing, formatting and database value.
    ''' </summary>
    <Serializable()> _
    Public MustInherit Class BaseColumn
        
        Public Const DEFAULT_FORMAT As String = ""

        Private _IsReadOnly As Boolean = False
        Private _DataType As Type
        Private _DbDataType As String
        Private _DbDataSystemType As TypeCode
        Private _ColumnValueType As TypeCode
        Private _InternalName As String
        Private _Number As Short
        Private _Name As String
        Private _CodeName As String
        Private _TableDefinition As TableDefinition
        Private _InnerColumn As BaseColumn
        Private _PhysicalTableAlias As String
        Private _DefaultValue As String
        Private _InitializeWhenInsertingRecordFormula As String
        Private _InitializeWhenUpdatingRecordFormula As String
        Private _InitializeWhenReadingRecordFormula As String
        Private _ValidateWhenInsertingRecordFormula As String
        Private _ValidateWhenUpdatingRecordFormula As String
        Private _DbDefaultValue As String
        Private _DisplayFormat As String
        Private _ToDisplayStringFormat As String
        Private _DbFormat As String
        Private _IsIdentity As Boolean
        Private _IsIndexed As Boolean
        Private _IsRequired As Boolean
        Private _IsUnique As Boolean
        Private _IsAllowsValueModification As Boolean
        Private _IsValuesComputed As Boolean
        Private _IsValuesCaseSensitive As Boolean
        Private _Collation As String
        Private _IsFullTextSearchable As Boolean
        Private _IsApplyDefaultValue As Boolean
        Private _IsApplyInitializeWhenInsertingRecordFormula As Boolean
        Private _IsApplyInitializeWhenUpdatingRecordFormula As Boolean
        Private _IsApplyValidateWhenInsertingRecordFormula As Boolean
        Private _IsApplyValidateWhenUpdatingRecordFormula As Boolean
        Private _IsApplyInitializeWhenReadingRecordFormula As Boolean
        Private _IsApplyLabelText As Boolean
        Private _IsApplyDisplayAs As Boolean

        #Region "Overrides"


        Public MustOverride ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
        Public MustOverride Function IsValidValue(ByVal value As ColumnValue) As Boolean
        Public MustOverride Function Clone() As Object
        Public MustOverride Overloads Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
        Public MustOverride Overloads Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
        Public MustOverride Function ToDatabaseValue(ByVal value As ColumnValue) As Object
#End Region ' Overrides

        ' -- This field is not serialized because it is cached based on a deserialized value.
        <NonSerialized()> _
        Private _UniqueName_Cached As String = Nothing

        Private _SetDistinct As Boolean = False

        ''' <summary>
        ''' Converts a column type name into ColumnTypes. Throws ArgumentException for text that
        ''' names no member.
        ''' </summary>
        Public Shared Function ToColumnType(ByVal s As String) As BaseColumn.ColumnTypes

            Try

                ' "*" is accepted with surrounding blanks and maps to Star.
                If s.Trim = "*" Then
                    Return ColumnTypes.Star
                Else
                    ' Other names are matched case-insensitively after spaces become underscores,
                    ' so "usa zip code" gives USA_Zip_Code. Enum.Parse also accepts a number
                    ' string such as "9" (String).
                    Return DirectCast([Enum].Parse(GetType(BaseColumn.ColumnTypes), s.Replace(" ", "_"), True), BaseColumn.ColumnTypes)
                End If
            Catch ex As Exception
                ' Any parse failure, including a Nothing argument, is reported as
                ' ArgumentException with the original exception as its inner exception.
                Throw New ArgumentException(RU.GetErrMsg_InvalidEnumValueString(GetType(BaseColumn.ColumnTypes)), "s", ex)
            End Try
        End Function


        #Region "Properties"


        ' If a column is ReadOnly then its properties cannot be modified.
        Public ReadOnly Property IsReadOnly() As Boolean
            Get
                Return _IsReadOnly
            End Get
        End Property
        ''' <summary>
        ''' Used by the factory as its final step. After it is set to True, all guarded setters
        ''' throw.
        ''' </summary>
        Protected Friend Sub SetReadOnly(ByVal b As Boolean)
            Me._IsReadOnly = b
        End Sub


        ' -- OVERRIDDEN -- This property identifies the database type of this column according to the 
        '  DbDataTypes enumeration. When specifying this value by setting this property, you must
        '  use a string that is consistent with the provider into which you are reading data for the 
        '  column to behave properly. Also, when setting this value you should use a string value from
        '  the DbDataTypes enum corresponding to the column's database provider. Read-only after
        '  initialization.
        Public Property DbDataType() As String
            Get
                Return Me._DbDataType
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._DbDataType = value
            End Set
        End Property


        ' -- This property identifies the .NET type for this column's value in the database according to the 
        '  TypeCode enumeration. When specifying this value by setting this property, you must
        '  use a System.TypeCode value that is consistent with the column's database type. Read-only after
        '  initialization.
        Public Property DbDataSystemType() As TypeCode
            Get
                ' Lazy resolution: while the type code is unset (TypeCode.Empty), it is derived
                ' from DbDataType and the adapter type and cached in the field. The field is
                ' written directly, so this also works after the column has been made read-only.
                ' TableDefinition must be set. Without AdapterMetaData the result stays Empty and
                ' is retried on the next read.
                If IsNothing(_DbDataSystemType) OrElse _DbDataSystemType = TypeCode.Empty Then
                    If Not IsNothing(Me.TableDefinition.AdapterMetaData) Then
                        _DbDataSystemType = DataTypes.DbTypeToSystemTypeCode(Me.DbDataType, Me.TableDefinition.AdapterMetaData.AdapterType)
                    End If

                End If
                Return Me._DbDataSystemType
            End Get

            Set(ByVal value As TypeCode)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._DbDataSystemType = value
            End Set
        End Property


        ' -- This property identifies the type used to store values of this column in a ColumnValue
        '  structure. When specifying this value by setting this property, you must use a 
        '  System.TypeCode value that is consistent with ColumnValue. Read-only after initialization.
        Public Property ColumnValueType() As TypeCode
            Get
                Return Me._ColumnValueType
            End Get

            Set(ByVal value As TypeCode)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._ColumnValueType = value
            End Set
        End Property


        ''' <summary>
        ''' SetDistinct has no read-only guard, so it can still be changed after the column is
        ''' locked.
        ''' </summary>
        Public Property SetDistinct() As Boolean
            Get
                Return Me._SetDistinct
            End Get
            Set(ByVal Value As Boolean)
                Me._SetDistinct = Value
            End Set
        End Property


        ' -- This property identifies the "internal name" of this column. The internal name
        '  is the name used for the Listing Columns feature. This name should be unique
        '  within a physical table.
        Public Property InternalName() As String
            Get
                Return Me._InternalName
            End Get
            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._InternalName = value
                ' The internal name is part of UniqueName, so the cached value is dropped.
                Me._UniqueName_Cached = Nothing
            End Set
        End Property


        ' -- Identifies a unique name for this column that can be used to identify this column within
        '  a page or other window. This unique name is based on the UniqueName of the underlying
        '  Physical column. Read-only.
        Public ReadOnly Property UniqueName() As String
            Get
                ' A Unique Name is a PhysicalTableAlias.InternalName pair
                If IsNothing(_UniqueName_Cached) Then
                    ' The UniqueName is built once and cached, for example alias "Orders" and
                    ' internal name "OrderID" give "Orders.OrderID". Every setter that changes
                    ' either part must reset the cache. The cache field is not serialized, so it
                    ' is rebuilt after deserialization.
                    _UniqueName_Cached = Me.PhysicalTableAlias & "." & Me.InternalName
                End If
                Return _UniqueName_Cached
            End Get
        End Property


        ' -- Identifies the physical column number in the database table. Read-only after
        '  initialization.
        Public Property Number() As Short
            Get
                Return Me._Number
            End Get

            Set(ByVal value As Short)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                ' Column numbers must be zero or greater. The error message is built from the
                ' resource template with its {Parameter} and {Value} placeholders filled in.
                If value < 0 Then
                    Throw New ArgumentOutOfRangeException(Nothing, RU.GetErrMsg(RU.ErrRes.MustBeNonNegative).Replace("{Parameter}", "Number").Replace("{Value}", value.ToString()))
                End If
                Me._Number = value
            End Set
        End Property


        ' -- Identifies the name of the column in the database. Read-only after initialization.
        Public Property Name() As String
            Get
                Return Me._Name
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._Name = value
            End Set
        End Property


        ' -- OVERRIDDEN -- This property identifies the code name of the column. This name is used
        '  in almost all generated code to access the column. It is an alias for the field. This
        '  name is generated by the Runner based on the database column name used in the data
        '  model. If the name contains spaces, those spaces are removed and the name is title-
        '  cased, etc. Read-only after initialization.
        Public Property CodeName() As String
            Get
                Return Me._CodeName
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._CodeName = value
            End Set
        End Property


        ' -- Identifies the parent TableDefinition. Read-only after initialization.
        Public Property TableDefinition() As TableDefinition
            Get
                Return Me._TableDefinition
            End Get

            Set(ByVal value As TableDefinition)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._TableDefinition = value
            End Set
        End Property


        ' -- This property identifies the parent TableDefinition of the column's PhysicalColumn. Read-only.
        Public ReadOnly Property PhysicalTableDefinition() As TableDefinition
            Get
                Return Me.PhysicalColumn.TableDefinition
            End Get
        End Property


        ' -- This property manages the current, per request, alias for the PhysicalTableDefinition.
        Public Property PhysicalTableAlias() As String
            Get
                ' With no alias set, the alias of the physical column's table is used. Reading
                ' this requires TableDefinition on the innermost column.
                If IsNothing(Me._PhysicalTableAlias) Then
                    Return Me.PhysicalTableDefinition.TableAliasName
                End If
                Return Me._PhysicalTableAlias
            End Get
            Set(ByVal Value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._PhysicalTableAlias = Value
                ' The alias is part of UniqueName, so the cached value is dropped.
                Me._UniqueName_Cached = Nothing
            End Set
        End Property


        ' -- For dbFKA columns. Identifies the inner column. Read-only after initialization.
        Public Property InnerColumn() As BaseColumn
            Get
                Return Me._InnerColumn
            End Get
            Set(ByVal value As BaseColumn)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._InnerColumn = value
                ' The inner column decides the physical table and therefore the default alias, so
                ' the cached UniqueName is dropped.
                Me._UniqueName_Cached = Nothing
            End Set
        End Property


        ' -- Identifies the final PhysicalColumn after any number of layers of dbFKA columns.
        Public ReadOnly Property PhysicalColumn() As BaseColumn
            Get
                ' Follows InnerColumn links until a column has none. A column with no inner column
                ' is its own physical column. The chain must end, because the loop has no depth
                ' limit.
                Dim column As BaseColumn
                column = Me
                While Not IsNothing(column.InnerColumn)
                    column = column.InnerColumn
                End While
                Return column
            End Get
        End Property


        ' -- For dbFKA columns. Identifies the TableDefinition of the inner column.
        Public ReadOnly Property InnerTableDefinition() As TableDefinition
            Get
                ' Returns Nothing for a column that has no inner column.
                Dim c As BaseColumn = Me.InnerColumn
                If IsNothing(c) Then
                    Return Nothing
                Else
                    Return c.TableDefinition
                End If
            End Get
        End Property


        ' -- OVERRIDDEN -- Default values are formatted in the display format of the column. This means a native
        '  value that represents the default value of the column as a string in the display format of the column.
        Public Property DefaultValue() As String
            Get
                Return Me._DefaultValue
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._DefaultValue = value
            End Set
        End Property


        ' -- Identifies the formula to be used to initialize a value at column level, when inserting a record, 
        '  if the user hasn't explicitly set a value for the column. Read-only after initialization.
        Public Property InitializeWhenInsertingRecordFormula() As String
            Get
                Return Me._InitializeWhenInsertingRecordFormula
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._InitializeWhenInsertingRecordFormula = value
            End Set
        End Property

        'Property InitializeWhenUpdatingRecordFormula
        Public Property InitializeWhenUpdatingRecordFormula() As String
            Get
                Return Me._InitializeWhenUpdatingRecordFormula
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._InitializeWhenUpdatingRecordFormula = value
            End Set
        End Property


        ' -- Identifies the formula to be used to initialize a value at column level, when reading the record, 
        '  if the user hasn't explicitly set a value for the column. Read-only after initialization.
        Public Property InitializeWhenReadingRecordFormula() As String
            Get
                Return Me._InitializeWhenReadingRecordFormula
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._InitializeWhenReadingRecordFormula = value
            End Set
        End Property

        ' -- Identifies the formula to be used to validate the record upon insertion. This value will
        '  be evaluated as an object expression. If the expression is entirely a literal, it will be
        '  evaluated as a single value. Can be used to initialize another column's value, or to
        '  validate the record. Read-only after initialization.
        Public Property ValidateWhenInsertingRecordFormula() As String
            Get
                Return Me._ValidateWhenInsertingRecordFormula
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._ValidateWhenInsertingRecordFormula = value
            End Set
        End Property


        ' -- Identifies the formula to be used to validate the record upon update. This value will
        '  be evaluated as an object expression. If the expression is entirely a literal, it will be
        '  evaluated as a single value. Can be used to initialize another column's value, or to
        '  validate the record. Read-only after initialization.
        Public Property ValidateWhenUpdatingRecordFormula() As String
            Get
                Return Me._ValidateWhenUpdatingRecordFormula
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._ValidateWhenUpdatingRecordFormula = value
            End Set
        End Property


        ' -- Identifies the default value of the column in the database. This is used to write data
        '  model information. Read-only after initialization. 
        Public Property DatabaseDefaultValue() As String
            Get
                Return Me._DbDefaultValue
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._DbDefaultValue = value
            End Set
        End Property


        ' -- OVERRIDDEN -- This property identifies the default format for use with the DataValueField class or 
        '  any other use of the ColumnValue structure.
        Public Overridable Property DisplayFormat() As String
            Get
                Return Me._DisplayFormat
            End Get
            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                ' The check runs the overridable validator, so each subclass decides which formats
                ' are accepted.
                If Not Me.IsValidDisplayFormat(value) Then
                    Throw New ArgumentOutOfRangeException("DisplayFormat", value, Nothing)
                End If
                Me._DisplayFormat = value
            End Set
        End Property

        ' -- OVERRIDDEN -- This property identifies the default format for converting native values to strings.
        Public Overridable Property ToDisplayStringFormat() As String
            Get
                Return Me._ToDisplayStringFormat
            End Get
            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                If Not Me.IsValidToDisplayStringFormat(value) Then
                    Throw New ArgumentOutOfRangeException("ToDisplayStringFormat", value, Nothing)
                End If
                Me._ToDisplayStringFormat = value
            End Set
        End Property


        ' -- OVERRIDDEN -- This property defines the specific format of the data in the database for this
        '  column. This determines in what format data is to be read and written to the database
        '  table. Read-only after initialization.
        Public Overridable Property DbFormat() As String
            Get
                Return Me._DbFormat
            End Get
            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                If Not Me.IsValidDbFormat(value) Then
                    Throw New ArgumentOutOfRangeException("DbFormat", value, Nothing)
                End If
                Me._DbFormat = value
            End Set
        End Property


        ' -- Overridden.  Identifies whether the value of this column is generated by the database, generally 
        '  via sequence or identity constraint. Read-only after initialization.
        Public Property IsIdentity() As Boolean
            Get
                Return Me._IsIdentity
            End Get

            Set(ByVal value As Boolean)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._IsIdentity = value
            End Set
        End Property

        ' -- OVERRIDDEN -- Identifies whether the database has an index on this column. Read-only after initialization.
        Public Property IsIndexed() As Boolean
            Get
                Return Me._IsIndexed
            End Get

            Set(ByVal value As Boolean)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._IsIndexed = value
            End Set
        End Property


        ' -- Identifies whether the database expects this column to always have a non-null value.
        ' Read-only after initialization.
        Public Property IsRequired() As Boolean
            Get
                Return Me._IsRequired
            End Get

            Set(ByVal value As Boolean)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._IsRequired = value
            End Set
        End Property


        ' -- Identifies whether this column has a unique (to the column level) constraint
        '  on it in the database. Read-only after initialization.
        Public Property IsUnique() As Boolean
            Get
                Return Me._IsUnique
            End Get

            Set(ByVal value As Boolean)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._IsUnique = value
            End Set
        End Property

        ' -- Identifies whether this column is computed. Read-only after initialization.
        Public Property IsValuesComputed() As Boolean
            Get
                Return Me._IsValuesComputed
            End Get

            Set(ByVal value As Boolean)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._IsValuesComputed = value
            End Set
        End Property


        ' -- Identifies whether user is allowed to modify values in this column.
        Public Property IsValuesReadOnly() As Boolean
            Get
                ' This property reads and writes the _IsAllowsValueModification field.
                Return Me._IsAllowsValueModification
            End Get

            Set(ByVal value As Boolean)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._IsAllowsValueModification = value
            End Set
        End Property


        Public Overridable Function IsValuesSortable( _
                ByVal adapterData As SqlProvider.AdapterMetaData) As Boolean
            ' adapterData must not be Nothing. Sortability depends on the database type for the
            ' given adapter.
            Return DataTypes.IsValuesSortable(Me.DbDataType, adapterData.AdapterType)
        End Function


        Public Overridable ReadOnly Property IsValuesSummable() As Boolean
            Get
                ' Only numeric value types can be summed.
                Return Me.IsColumnValueTypeNumeric
            End Get
        End Property

        Public Overridable Function IsValuesExportable( _
            ByVal adapterData As SqlProvider.AdapterMetaData) As Boolean
            ' The column-type rules are applied first, then the database-type rules for the
            ' adapter.
            Return IsColumnValuesExportable(Me.ColumnType, Me.DbDataType, adapterData.AdapterType)
        End Function
        ' -- OVERRIDDEN -- Identifies whether the column values are compared in a case-sensitive way
        '  when sorted or compared.
        Public Overridable Property IsDbValuesCaseSensitive() As Boolean
            Get
                Dim result As Boolean = False
                ' hierarchyid is never case-sensitive. String types report the stored flag,
                ' variant database types are always case-sensitive, and every other type is always
                ' case-insensitive. The flag the setter stores only matters for string types.
                If String.Equals(Me.DbDataType, "hierarchyid", StringComparison.InvariantCultureIgnoreCase) Then
                    result = False
                Else
                    If DataTypes.IsTypeCodeString(Me.DbDataSystemType) Then
                        result = Me._IsValuesCaseSensitive
                    Else
                        If DataTypes.IsDbTypeVariant(Me.DbDataType) Then
                            result = True
                        End If
                    End If
                End If
                Return result
            End Get
            Set(ByVal value As Boolean)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._IsValuesCaseSensitive = value
            End Set
        End Property

        ' -- The collation used in case sensitivity comparisons. Ignored if IsValuesCaseSensitive is false. Read-only after initialization.
        Public Property Collation() As String
            Get
                Return Me._Collation
            End Get

            Set(ByVal value As String)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._Collation = value
            End Set
        End Property

        ' -- Identifies whether a full text index is present on the column in the database.
        '  Read-only after initialization.
        Public Property IsFullTextSearchable() As Boolean
            Get
                Return Me._IsFullTextSearchable
            End Get

            Set(ByVal value As Boolean)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                Me._IsFullTextSearchable = value
            End Set
        End Property

        ''' <summary>
        ''' The IsApply flags have no read-only guard, so they can still be changed after the column
        ''' is locked.
        ''' </summary>
        Public Property IsApplyInitializeWhenInsertingRecordFormula() As Boolean
            Get
                Return Me._IsApplyInitializeWhenInsertingRecordFormula
            End Get

            Set(ByVal value As Boolean)
                Me._IsApplyInitializeWhenInsertingRecordFormula = value
            End Set
        End Property

        Public Property IsApplyInitializeWhenUpdatingRecordFormula() As Boolean
            Get
                Return Me._IsApplyInitializeWhenUpdatingRecordFormula

            End Get
            Set(ByVal value As Boolean)
                Me._IsApplyInitializeWhenUpdatingRecordFormula = value
            End Set
        End Property

        Public Property IsApplyValidateWhenInsertingRecordFormula() As Boolean
            Get
                Return Me._IsApplyValidateWhenInsertingRecordFormula
            End Get
            Set(ByVal value As Boolean)
                Me._IsApplyValidateWhenInsertingRecordFormula = value
            End Set
        End Property

        Public Property IsApplyInitializeWhenReadingRecodFormula() As Boolean
            Get
                Return Me._IsApplyInitializeWhenReadingRecordFormula
            End Get
            Set(ByVal value As Boolean)
                Me._IsApplyInitializeWhenReadingRecordFormula = value
            End Set
        End Property

        Public Property IsApplyValidateWhenUpdatingRecordFormula() As Boolean
            Get
                Return Me._IsApplyValidateWhenUpdatingRecordFormula
            End Get
            Set(ByVal value As Boolean)
                Me._IsApplyValidateWhenUpdatingRecordFormula = value
            End Set
        End Property

        Public Property IsApplyDefaultValue() As Boolean
            Get
                Return Me._IsApplyDefaultValue
            End Get
            Set(ByVal value As Boolean)
                Me._IsApplyDefaultValue = value
            End Set
        End Property

        Public Property IsApplyLabeltext() As Boolean
            Get
                Return Me._IsApplyLabelText
            End Get
            Set(ByVal Value As Boolean)
                Me._IsApplyLabelText = Value
            End Set
        End Property

        Public Property IsApplyDisplayAs() As Boolean
            Get
                Return Me._IsApplyDisplayAs
            End Get
            Set(ByVal Value As Boolean)
                Me._IsApplyDisplayAs = Value
            End Set
        End Property


        ' -- Identifies if the current format is valid for the Display format
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Overridable Function IsValidDisplayFormat(ByVal format As String) As Boolean
            ' The base class accepts every format. The other two validators defer to this one, so
            ' overriding only this method tightens all three.
            Return True
        End Function


        ' -- Identifies if the current format is valid for the conversion to string or Display integration
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Overridable Function IsValidToDisplayStringFormat(ByVal format As String) As Boolean
            ' The display-string format follows the display-format rules unless it is overridden.
            Return Me.IsValidDisplayFormat(format)
        End Function


        ' -- Identifies if the current format is valid for the DB representation
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)> _
        Public Overridable Function IsValidDbFormat(ByVal format As String) As Boolean
            ' The database format follows the display-format rules unless it is overridden.
            Return Me.IsValidDisplayFormat(format)
        End Function


        ' -- Identifies whether this is a primary key element in the current Scope.
        Public Function IsPrimaryKeyElement() As Boolean
            ' Needs TableDefinition to be set. The answer comes from the table's key definitions.
            Return Me.TableDefinition.IsPrimaryKeyElement(Me)
        End Function


        ' -- Identifies whether this is a foreign key element in the current Scope.
        Public Function IsForeignKeyElement() As Boolean
            Return Me.TableDefinition.IsForeignKeyElement(Me)
        End Function


        ' -- Identifies whether this column is an element in a Composite Foreign Key.
        Public Function IsCompositeForeignKeyElement() As Boolean
            Return Me.TableDefinition.IsCompositeForeignKeyElement(Me)
        End Function


        ' -- Identifies whether this column is a non-Composite foreign key column.
        Public Function IsNonCompositeForeignKeyElement() As Boolean
            Return Me.TableDefinition.IsNonCompositeForeignKeyElement(Me)
        End Function


        ' -- Identifies whether this column can receive binary data.
        Public Function IsColumnValueTypeBinary() As Boolean
            Return DataTypes.IsTypeCodeBinary(Me.ColumnValueType)
        End Function


        ' -- Identifies whether this column can receive boolean data.
        Public Function IsColumnValueTypeBoolean() As Boolean
            Return DataTypes.IsTypeCodeBoolean(Me.ColumnValueType)
        End Function


        ' -- Identifies whether this column can receive datetime data.
        Public Function IsColumnValueTypeDateTime() As Boolean
            Return DataTypes.IsTypeCodeDateTime(Me.ColumnValueType)
        End Function


        ' -- Identifies whether this column can receive numeric data.
        Public Function IsColumnValueTypeNumeric() As Boolean
            Return DataTypes.IsTypeCodeNumeric(Me.ColumnValueType)
        End Function


        ' -- Identifies whether this column can receive string data.
        Public Function IsColumnValueTypeString() As Boolean
            Return DataTypes.IsTypeCodeString(Me.ColumnValueType)
        End Function


        ' -- Identifies if the value is already in the columns native format
        Public Overridable Function IsColumnValueNativeFormat(ByVal value As ColumnValue) As Boolean
            If IsNothing(value) Then
                Return False
            End If

            ' A null value counts as native for every column type.
            If value.IsNull Then
                Return True
            End If

            ' A value counts as native when its stored type matches ColumnValueType.
            Return value.ValueType = Me.ColumnValueType
        End Function


        #End Region


        ' -- Base constructor for columns that takes a number, InternalName, Name and TableDefinition.
        Protected Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal labelText As String)

            ' These assignments go through the public setters while the column is still writable,
            ' so a negative column number throws here.
            Me.Number = columnNumber
            Me.InternalName = internalName
            Me.Name = columnName
            Me.TableDefinition = tableDef
        End Sub

        ' -- Performs an equality check between two object instances.
        Public Overloads Shared Function Equals(ByVal obj1 As BaseColumn, ByVal obj2 As BaseColumn) As Boolean
            ' Two Nothing references are equal. Nothing and a column are not equal.
            If IsNothing(obj1) AndAlso IsNothing(obj2) Then
                Return True
            End If

            If IsNothing(obj1) Then
                Return False
            End If

            Return obj1.Equals(obj2)
        End Function


        ' -- Performs an equality check between two BaseColumn references.
        Public Overrides Function Equals(ByVal obj As Object) As Boolean

            Try

                ' Two columns are equal when column type, number, name, internal name and
                ' UniqueName all match. Strings are compared ordinally and case-sensitively.
                If IsNothing(obj) Then
                    Return False
                End If

                If Me Is obj Then
                    Return True
                End If

                If Not GetType(BaseColumn).IsInstanceOfType(obj) Then
                    Return False
                End If

                Dim col As BaseColumn = DirectCast(obj, BaseColumn)

                'Check if the Column type is same
                If Me.ColumnType <> col.ColumnType Then
                    Return False
                End If

                If Me.Number <> col.Number Then
                    Return False
                End If

                If Not String.Equals(Me.Name, col.Name) Then
                    Return False
                End If

                If Not String.Equals(Me.InternalName, col.InternalName) Then
                    Return False
                End If

                ' UniqueName can need the physical table's alias. If it cannot be resolved, the
                ' exception below turns the comparison into False.
                If Not String.Equals(Me.UniqueName, col.UniqueName) Then
                    Return False
                End If

                Return True
            Catch
                Return False
            End Try
        End Function


        ' -- Gets a hash code based on the InternalName, Name and Number members of this object.
        Public Overrides Function GetHashCode() As Int32

            Try
                ' The hash uses a subset of the fields Equals compares, so equal columns always
                ' hash alike. For example "Id", "ID" and 3 hash the string "IdID3". A failure
                ' gives -1.
                Return String.Concat(Me.InternalName, Me.Name, Me.Number).GetHashCode()
            Catch
                Return -1
            End Try
        End Function


        '*****************************************************************************
        ' -- Defines any naming restrictions for publicly exposed individual elements of one
        ' type of clean code.
        '*****************************************************************************
        Public Shared Function GetVbName(ByVal suggestedIdentifier As String) As String

            ' Nothing or an empty string is rejected with ArgumentNullException.
            If Len(suggestedIdentifier) < 1 Then _
            Throw New ArgumentNullException("suggestedIdentifier")

            Dim result As String = suggestedIdentifier
            ' Every character that is not a letter or digit becomes an underscore.
            result = SubstituteNonAlphaNumeric(result, "_"c)
            ' A leading digit or underscore gets the prefix "Field", for example " 2nd Total "
            ' gives "Field2nd_Total".
            If Char.IsDigit(result(0)) OrElse result(0) = "_"c Then
                result = "Field" & result
            End If

            ' These five names are matched case-insensitively and given fixed casing.
            Select Case StringUtils.InvariantLCase(result)
                Case "userid"
                    result = "UserId"
                Case "username"
                    result = "UserName"
                Case "useremail"
                    result = "UserEmail"
                Case "userpassword"
                    result = "UserPassword"
                Case "userrole"
                    result = "UserRole"
            End Select

            Return result
        End Function


        '*****************************************************************************************
        'Replaces the non alphanumeric characters in a column name with the substitute character
        'Applying the name mapping
        '*****************************************************************************************
        Public Shared Function SubstituteNonAlphaNumeric(ByVal name As String, ByVal substituteChar As Char) As String

            ' The name is trimmed first, so outer blanks are dropped instead of substituted.
            ' Underscores are replaced as well, and letters and digits from any script are kept.
            ' For example "Unit Price($)" gives "Unit_Price___".
            Dim chars() As Char = name.Trim.ToCharArray()

            For i As Integer = 0 To chars.Length - 1
                If Not Char.IsLetterOrDigit(chars(i)) Then
                    chars(i) = substituteChar
                End If
            Next

            Return New String(chars)

        End Function

        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Binary form.
        Public Overridable Function ConvertToBinary(ByVal value As ColumnValue) As Byte()
            Dim b As Byte
            Dim s As String

            ' Numeric values become a single byte through ConvertToByte, so values outside 0 to
            ' 255 throw OverflowException.
            If Me.IsColumnValueTypeNumeric Then
                b = Me.ConvertToByte(value)
                Dim r(0) As Byte
                r(0) = b
                Return r
            End If

            If Me.IsColumnValueTypeBinary Then
                value = ConvertToNativeFormat(value)
                Return DirectCast(value.Value, Byte())
            End If

            ' Booleans become one byte, 1 or 0.
            If Me.IsColumnValueTypeBoolean Then
                Dim r(0) As Byte
                r(0) = Me.ConvertToByte(value)
                Return r
            End If

            s = ConvertToString(value)

            ' An empty string, or one starting with "0x", is parsed as hexadecimal text.
            If Len(s) = 0 OrElse s.StartsWith("0x", StringComparison.InvariantCulture) Then
                Return BinaryColumn.ParseHexString(s)
            End If

            ' Other text is stored as its UTF-8 bytes, for example "AB" gives {65, 66}.
            Dim e As System.Text.Encoding = System.Text.Encoding.UTF8

            Return e.GetBytes(s)
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Boolean form.
        Public Overridable Function ConvertToBoolean(ByVal value As ColumnValue) As Boolean

            ' Assume that it is already in a compatible datatype. Try to convert
            ' if it is not.
            If Me.IsColumnValueTypeNumeric Then
                ' The value is normalized first so that the runtime type checks below see the
                ' column's native payload.
                value = ConvertToNativeFormat(value)
                If TypeOf value.Value Is Long Then
                    Return Convert.ToBoolean(ConvertToInt64(value))
                ElseIf TypeOf value.Value Is Decimal Then
                    Return Convert.ToBoolean(ConvertToDecimal(value))
                ElseIf TypeOf value.Value Is Double Then
                    Return Convert.ToBoolean(ConvertToDouble(value))
                Else
                    ' Convert.ToBoolean on a string accepts only "True" or "False", in any letter
                    ' case. Other text throws FormatException.
                    Return Convert.ToBoolean(ConvertToString(value))
                End If
            End If

            If Me.IsColumnValueTypeBinary Then
                Dim b As Byte() = ConvertToBinary(value)

                ' An empty or Nothing byte array counts as False. A single byte counts as True
                ' when it is non-zero.
                If IsNothing(b) OrElse b.Length < 1 Then
                    Return False
                ElseIf b.Length = 1 Then
                    Return Convert.ToBoolean(b(0))
                Else
                    Return Convert.ToBoolean(CObj(b))
                End If

            End If

            If Me.IsColumnValueTypeBoolean Then
                value = ConvertToNativeFormat(value)
                Return CType(value.Value, Boolean)
            End If


            If Me.IsColumnValueTypeDateTime Then
                Return Convert.ToBoolean(ConvertToDateTime(value))
            End If

            If Me.IsColumnValueTypeString Then
                Return Convert.ToBoolean(ConvertToString(value))
            End If

            Return Convert.ToBoolean(value.Value)
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Byte form.
        Public Overridable Function ConvertToByte(ByVal value As ColumnValue) As Byte

            ' Assume that it is already in a compatible datatype. Try to convert
            ' if it is not.
            If Me.IsColumnValueTypeNumeric Then
                value = ConvertToNativeFormat(value)
                If TypeOf value.Value Is Long Then
                    ' Convert.ToByte throws OverflowException outside 0 to 255. Fractional values
                    ' round to the nearest even integer, so 2.5 gives 2 and 3.5 gives 4.
                    Return Convert.ToByte(ConvertToInt64(value))
                ElseIf TypeOf value.Value Is Decimal Then
                    Return Convert.ToByte(ConvertToDecimal(value))
                ElseIf TypeOf value.Value Is Double Then
                    Return Convert.ToByte(ConvertToDouble(value))
                Else
                    Return Convert.ToByte(ConvertToString(value))
                End If
            End If

            If Me.IsColumnValueTypeBinary Then
                Dim b As Byte() = ConvertToBinary(value)

                ' An empty byte array gives 0. A single byte is returned as it is.
                If IsNothing(b) OrElse b.Length < 1 Then
                    Return 0
                ElseIf b.Length = 1 Then
                    Return b(0)
                Else
                    Return Convert.ToByte(CObj(b))
                End If

            End If

            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToByte(Me.ConvertToBoolean(value))
            End If


            If Me.IsColumnValueTypeDateTime Then
                Return Convert.ToByte(Me.ConvertToDateTime(value))
            End If

            If Me.IsColumnValueTypeString Then
                Return Convert.ToByte(Me.ConvertToString(value))
            End If

            Return Convert.ToByte(value.Value)

        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Char form.
        Public Overridable Function ConvertToChar(ByVal value As ColumnValue) As Char

            ' Assume that it is already in a compatible datatype. Try to convert
            ' if it is not.
            If Me.IsColumnValueTypeNumeric Then
                value = ConvertToNativeFormat(value)
                If TypeOf value.Value Is Long Then
                    Return Convert.ToChar(ConvertToInt64(value))
                ElseIf TypeOf value.Value Is Decimal Then
                    Return Convert.ToChar(ConvertToDecimal(value))
                ElseIf TypeOf value.Value Is Double Then
                    Return Convert.ToChar(ConvertToDouble(value))
                Else
                    Return Convert.ToChar(ConvertToString(value))
                End If
            End If

            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToChar(Me.ConvertToBoolean(value))
            End If


            If Me.IsColumnValueTypeDateTime Then
                Return Convert.ToChar(Me.ConvertToDateTime(value))
            End If

            ' For string and other types, an empty string gives the null character, one character
            ' is returned as it is, and longer text throws ArgumentOutOfRangeException.
            Dim s As String = ConvertToString(value)
            If Len(s) < 1 Then
                Return Nothing
            ElseIf Len(s) = 1 Then
                Return Convert.ToChar(s)
            End If

            Throw New ArgumentOutOfRangeException("value", value, Nothing)

        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  DateTime form.
        Public Overridable Function ConvertToDateTime(ByVal value As ColumnValue) As DateTime
            ' Assume that it is already in a compatible datatype. Try to convert
            ' if it is not.
            If Me.IsColumnValueTypeNumeric Then
                value = ConvertToNativeFormat(value)
                If TypeOf value.Value Is Long Then
                    Return Convert.ToDateTime(ConvertToInt64(value))
                ElseIf TypeOf value.Value Is Decimal Then
                    Return Convert.ToDateTime(ConvertToDecimal(value))
                ElseIf TypeOf value.Value Is Double Then
                    Return Convert.ToDateTime(ConvertToDouble(value))
                Else
                    Return Convert.ToDateTime(ConvertToString(value))
                End If
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToDateTime(Me.ConvertToBoolean(value))
            End If
            If Me.IsColumnValueTypeDateTime Then
                value = ConvertToNativeFormat(value)
                Return CType(value.Value, Date)
            End If

            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToDateTime(Me.ConvertToBoolean(value))
            End If

            ' An empty string gives Nothing, which is DateTime.MinValue. Other text is parsed with
            ' the current culture.
            Dim s As String = ConvertToString(value)
            If Len(s) < 1 Then
                Return Nothing
            Else
                Return Convert.ToDateTime(s)
            End If

        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Decimal form.
        Public Overridable Function ConvertToDecimal(ByVal value As ColumnValue) As Decimal

            ' Assume that it is already in a compatible datatype. Try to convert
            ' if it is not.
            If Me.IsColumnValueTypeNumeric Then
                value = ConvertToNativeFormat(value)
                If TypeOf value.Value Is Long Then
                    Return Convert.ToDecimal(CType(value.Value, Long))
                ElseIf TypeOf value.Value Is Decimal Then
                    Return CType(value.Value, Decimal)
                ElseIf TypeOf value.Value Is Double Then
                    Return Convert.ToDecimal(CType(value.Value, Double))
                ElseIf TypeOf value.Value Is String Then
                    Return Convert.ToDecimal(CType(value.Value, String))
                Else
                    Return Convert.ToDecimal(value.Value)
                End If
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToDecimal(Me.ConvertToBoolean(value))
            End If
            If Me.IsColumnValueTypeDateTime Then
                Return Convert.ToDecimal(Me.ConvertToDateTime(value))
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToDecimal(Me.ConvertToBoolean(value))
            End If

            ' An empty string gives 0. Other text is parsed with the current culture.
            Dim s As String = ConvertToString(value)
            If Len(s) < 1 Then
                Return Nothing
            Else
                Return Convert.ToDecimal(s)
            End If

        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Double form.
        Public Overridable Function ConvertToDouble(ByVal value As ColumnValue) As Double

            ' Assume that it is already in a compatible datatype. Try to convert
            ' if it is not.
            If Me.IsColumnValueTypeNumeric Then
                value = ConvertToNativeFormat(value)
                If TypeOf value.Value Is Long Then
                    Return Convert.ToDouble(CType(value.Value, Long))
                ElseIf TypeOf value.Value Is Decimal Then
                    Return Convert.ToDouble(CType(value.Value, Decimal))
                ElseIf TypeOf value.Value Is Double Then
                    Return CType(value.Value, Double)
                ElseIf TypeOf value.Value Is String Then
                    Return Convert.ToDouble(CType(value.Value, String))
                Else
                    Return Convert.ToDouble(value.Value)
                End If
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToDouble(Me.ConvertToBoolean(value))
            End If
            If Me.IsColumnValueTypeDateTime Then
                Return Convert.ToDouble(Me.ConvertToDecimal(value))
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToDouble(Me.ConvertToBoolean(value))
            End If

            ' An empty string gives 0. Other text is parsed with the current culture.
            Dim s As String = ConvertToString(value)
            If Len(s) < 1 Then
                Return Nothing
            Else
                Return Convert.ToDouble(s)
            End If

        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Int16 form.
        Public Overridable Function ConvertToInt16(ByVal value As ColumnValue) As Int16
            ' The value goes through Int64 first, so a value outside the Int16 range throws
            ' OverflowException here instead of wrapping.
            Return Convert.ToInt16(ConvertToInt64(value))
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Int32 form.
        Public Overridable Function ConvertToInt32(ByVal value As ColumnValue) As Int32
            ' The value goes through Int64 first, so a value outside the Int32 range throws
            ' OverflowException.
            Return Convert.ToInt32(ConvertToInt64(value))
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Int64 form.
        Public Overridable Function ConvertToInt64(ByVal value As ColumnValue) As Int64

            ' Assume that it is already in a compatible datatype. Try to convert
            ' if it is not.
            If Me.IsColumnValueTypeNumeric Then
                value = ConvertToNativeFormat(value)
                If TypeOf value.Value Is Long Then
                    Return CType(value.Value, Long)
                ElseIf TypeOf value.Value Is Decimal Then
                    ' Fractional values round to the nearest even integer, for example 2.5 gives 2
                    ' and 3.5 gives 4.
                    Return Convert.ToInt64(CType(value.Value, Decimal))
                ElseIf TypeOf value.Value Is Double Then
                    Return Convert.ToInt64(CType(value.Value, Double))
                ElseIf TypeOf value.Value Is String Then
                    Return Convert.ToInt64(CType(value.Value, String))
                Else
                    Return Convert.ToInt64(value.Value)
                End If
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToInt64(Me.ConvertToBoolean(value))
            End If
            If Me.IsColumnValueTypeDateTime Then
                Return Convert.ToInt64(Me.ConvertToDecimal(value))
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToInt64(Me.ConvertToBoolean(value))
            End If

            ' An empty string gives 0. Other text must be an integer, otherwise FormatException is
            ' thrown.
            Dim s As String = ConvertToString(value)
            If Len(s) < 1 Then
                Return Nothing
            Else
                Return Convert.ToInt64(s)
            End If


        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  SByte form.
        <CLSCompliantAttribute(False)> _
        Public Overridable Function ConvertToSByte(ByVal value As ColumnValue) As SByte
            ' The value goes through Int16, so anything outside -128 to 127 throws
            ' OverflowException.
            Return Convert.ToSByte(ConvertToInt16(value))
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  Single form.
        Public Overridable Function ConvertToSingle(ByVal value As ColumnValue) As Single
            ' The value goes through Double, so precision beyond Single is rounded away.
            Return Convert.ToSingle(ConvertToDouble(value))
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  String form.
        Public Overridable Function ConvertToString(ByVal value As ColumnValue) As String
            ' Every string-based conversion relies on the subclass's FormatValue with a Nothing
            ' format.
            Return FormatValue(value)
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  UInt16 form.
        <CLSCompliantAttribute(False)> _
        Public Overridable Function ConvertToUInt16(ByVal value As ColumnValue) As UInt16
            ' The value goes through UInt64, so negative values throw OverflowException.
            Return Convert.ToUInt16(ConvertToUInt64(value))
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  UInt32 form.
        <CLSCompliantAttribute(False)> _
        Public Overridable Function ConvertToUInt32(ByVal value As ColumnValue) As UInt32
            Return Convert.ToUInt32(ConvertToUInt64(value))
        End Function


        ' -- Converts a ColumnValue containing compatible data for this column into its native
        '  UInt64 form.
        <CLSCompliantAttribute(False)> _
        Public Overridable Function ConvertToUInt64(ByVal value As ColumnValue) As UInt64

            ' Assume that it is already in a compatible datatype. Try to convert
            ' if it is not.
            If Me.IsColumnValueTypeNumeric Then
                value = ConvertToNativeFormat(value)
                If TypeOf value.Value Is Long Then
                    ' Negative values throw OverflowException. Fractions round to the nearest even
                    ' integer.
                    Return Convert.ToUInt64(CType(value.Value, Long))
                ElseIf TypeOf value.Value Is Decimal Then
                    Return Convert.ToUInt64(CType(value.Value, Decimal))
                ElseIf TypeOf value.Value Is Double Then
                    Return Convert.ToUInt64(CType(value.Value, Double))
                ElseIf TypeOf value.Value Is String Then
                    Return Convert.ToUInt64(CType(value.Value, String))
                Else
                    Return Convert.ToUInt64(value.Value)
                End If
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToUInt64(Me.ConvertToBoolean(value))
            End If
            If Me.IsColumnValueTypeDateTime Then
                Return Convert.ToUInt64(Me.ConvertToDecimal(value))
            End If
            If Me.IsColumnValueTypeBoolean Then
                Return Convert.ToUInt64(Me.ConvertToBoolean(value))
            End If

            ' An empty string gives 0. Other text must be a non-negative integer.
            Dim s As String = ConvertToString(value)
            If Len(s) < 1 Then
                Return Nothing
            Else
                Return Convert.ToUInt64(s)
            End If
        End Function


        ' -- Converts a ColumnValue to a native format and checks if it is necessary to convert it to
        '  foreign key format
        Public Overridable Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
            ' The base class returns the value unchanged. Subclasses override this, and every
            ' conversion above calls it before inspecting value.Value.
            Return value
        End Function

        ' -- Converts a ColumnValue containing compatible data for this column into
        '  ForeignKeyValue form.
        Protected Overridable Function ConvertToForeignKeyValue( _
            ByVal fk As ForeignKey, ByVal value As ColumnValue) As KeyValue

            ' Preconditions: the foreign key and value must be given, the key must be
            ' non-composite, and this column must be one of its columns.
            If IsNothing(fk) Then _
            Throw New ArgumentNullException("fk")

            If IsNothing(value) Then _
                        Throw New ArgumentNullException("value")

            If fk.IsCompositeKey Then _
                        Throw New InvalidOperationException("The specified ForeignKey is a composite key.")

            If Not fk.Columns.Contains(Me) Then _
                        Throw New InvalidOperationException("This column is not a member of the specified ForeignKey.")

            ' A null value produces no key and returns Nothing.
            If value.IsNull Then
                Return Nothing
            End If

            Dim result As KeyValue
            Dim parentColumn As BaseColumn

            ' The key value is built against the parent column that this column references, not
            ' against this column.
            parentColumn = fk.GetParentColumn(Me)

            result = New KeyValue()
            result.AddElement(parentColumn, value)

            ' A key whose only element is null is returned as Nothing as well.
            If result.IsNull Then
                Return Nothing
            End If

            Return result

        End Function

        'Function ParseValue. Parses the textual value and populates a ColumnValue object.
        Overloads Function ParseValue( _
            ByVal s As String _
        ) As ColumnValue

            ' Text is parsed with the column's DisplayFormat.
            Return ParseValue(s, Me.DisplayFormat)
        End Function

        'Function FormatValue. Formats a ColumnValue object
        Overloads Function FormatValue( _
            ByVal value As ColumnValue _
        ) As String

            ' Formats with a Nothing format, which leaves the choice of format to the subclass.
            Return Me.FormatValue(value, Nothing)
        End Function


        ' -- Formats a native value to a DDL string ready to be sent to a database for this column.
        Public Overridable Function ToDatabaseString(ByVal value As ColumnValue, ByVal generationArgs As SqlGenerationArgs) As String

            ' Both the adapter and the encoder are required, because every branch below encodes
            ' through them.
            If generationArgs Is Nothing Then
                Throw New ArgumentNullException("generationArgs")
            End If

            Dim adapter As IRelationalDataAdapter = generationArgs.Adapter
            If adapter Is Nothing Then
                Throw New ArgumentNullException("The adapter is nothing.")
            End If

            Dim encoder As IAdapterSqlFragmentEncoder = generationArgs.Encoder
            If encoder Is Nothing Then
                Throw New ArgumentNullException("The encoder is nothing.")
            End If

            Dim nativeValue As ColumnValue
            Dim objectValue As Object
            Dim databaseValue As Object

            nativeValue = ConvertToNativeFormat(value)
            objectValue = nativeValue.Value

            ' A Nothing native value is always written as the encoder's null literal, whatever the
            ' column type.
            If IsNothing(objectValue) Then
                Return encoder.Encode(CType(Nothing, String), DataTypes.IsDbTypeUnicodeString(Me.DbDataType), adapter)
            End If

            ' String columns are encoded from ToDatabaseValue, so a subclass's database
            ' representation applies. Unicode database types get the Unicode literal form.
            If Me.IsColumnValueTypeString() Then
                Return encoder.Encode(CType(ToDatabaseValue(nativeValue), String), DataTypes.IsDbTypeUnicodeString(Me.DbDataType), adapter)
            End If

            ' Numeric values are encoded by their boxed runtime type: Long, Decimal or Double. Any
            ' other numeric payload must be a String, because the DirectCast fails otherwise.
            If Me.IsColumnValueTypeNumeric Then
                If TypeOf objectValue Is Long Then
                    Return encoder.Encode(DirectCast(objectValue, Long), adapter)
                ElseIf TypeOf objectValue Is Decimal Then
                    Return encoder.Encode(DirectCast(objectValue, Decimal), adapter)
                ElseIf TypeOf objectValue Is Double Then
                    Return encoder.Encode(DirectCast(objectValue, Double), adapter)
                Else
                    Return encoder.Encode(DirectCast(objectValue, String), DataTypes.IsDbTypeUnicodeString(Me.DbDataType), adapter)
                End If
            End If

            If Me.IsColumnValueTypeDateTime Then
                ' For time-only database types the encoder gets True, so only the time part is
                ' written.
                If DataTypes.IsDbTypeTime(Me.DbDataType) Then
                    Return encoder.Encode(CType(objectValue, DateTime), adapter, True)
                Else
                    Return encoder.Encode(CType(objectValue, DateTime), adapter, False)
                End If
            End If

            ' Binary values are written as binary literals, except hierarchyid columns, which fall
            ' through to ToDatabaseValue's string form.
            If Me.IsColumnValueTypeBinary And Not (Me.DbDataType = "hierarchyid") Then
                Return encoder.Encode(DirectCast(objectValue, Byte()), adapter)
            End If

            ' Fallback for every other type: ToDatabaseValue's result as a string literal, or the
            ' null literal when it is Nothing.
            databaseValue = ToDatabaseValue(nativeValue)
            If IsNothing(databaseValue) Then
                Return encoder.Encode(CType(Nothing, String), DataTypes.IsDbTypeUnicodeString(Me.DbDataType), adapter)
            Else
                Return encoder.Encode(databaseValue.ToString(), DataTypes.IsDbTypeUnicodeString(Me.DbDataType), adapter)
            End If

        End Function


        ' -- Converts an object generated by an adapter to a ColumnValue.
        Public Overridable Function ParseDatabaseValue(ByVal value As Object) As ColumnValue
            Dim columnValue As ColumnValue
            Dim nativeValue As ColumnValue

            ' Wraps the raw adapter object and normalizes it. Any conversion failure returns
            ' Nothing instead of throwing.
            Try
                columnValue = New ColumnValue(value)
                nativeValue = ConvertToNativeFormat(columnValue)
                Return nativeValue
            Catch
                Return Nothing
            End Try
        End Function


        ' -- Formats a native value to a string according to the ToDisplayStringFormat property.
        '  The method's behavior changes if the column is an expandable dbFKA, in which case
        '  the value is converted to a DFKA string.
        Public Function ToDisplayString(ByVal value As ColumnValue) As String
            Return ToDisplayString(value, Nothing)
        End Function

        ' -- Formats a string value of this column according to the ToDisplayStringFormat property.
        Public Function Format(ByVal value As String) As String
            ' The string is wrapped as a ColumnValue of this column's value type before
            ' formatting.
            Return Me.ToDisplayString(New ColumnValue(value, Me.ColumnValueType))
        End Function


        ' -- Formats a string value of this column according to the specified format pattern.
        Public Function Format(ByVal value As String, ByVal formatPattern As String) As String
            Return Me.ToDisplayString(New ColumnValue(value, Me.ColumnValueType), formatPattern)
        End Function


        ' -- Formats a native value to a string according to the ToDisplayStringFormat property.
        '  The method's behavior changes if the column is an expandable dbFKA, in which case
        '  the value is converted to a DFKA string.
        Public Overridable Function ToDisplayString(ByVal value As ColumnValue, ByVal format As String) As String
            Dim nativeValue As ColumnValue

            nativeValue = Me.ConvertToNativeFormat(value)
            If Not IsNothing(nativeValue) Then
                ' The parent-table lookup runs only when the value is neither null nor an empty
                ' string and no explicit format was given. Passing any format, even "", skips the
                ' lookup and formats the raw key value.
                If Not nativeValue.IsNull AndAlso Not nativeValue.IsEmptyString AndAlso IsNothing(format) Then
                    ' The lookup also needs the column to be an expandable non-composite foreign
                    ' key with IsApplyDisplayAs set.
                    If Me.TableDefinition.IsExpandableNonCompositeForeignKey(Me) AndAlso IsApplyDisplayAs Then
                        Return ConvertToDfkaString(nativeValue, format)
                    End If
                End If
            End If

            ' A Nothing format falls back to ToDisplayStringFormat, which may itself be empty.
            If IsNothing(format) Then
                format = Me.ToDisplayStringFormat
            End If

            Return ConvertToDisplayString(nativeValue, format)

        End Function


        ' -- This method handles conversion of the column to a string in the case where 
        '  the column is an expandable dbFKA and we wish to access the primary key table
        '  to convert the value to a string in the primary display expression format of the
        '  parent table.
        Protected Friend Overridable Function ConvertToDfkaString( _
                ByVal nativeValue As ColumnValue, _
                ByVal format As String) As String
            Dim oneResult As String

            ' Getting the foreign key happens outside the Try, so a column that is not an
            ' expandable non-composite foreign key throws InvalidOperationException to the caller.
            Dim fk As ForeignKey = Me.TableDefinition.GetExpandableNonCompositeForeignKey(Me)

            If IsNothing(fk) Then
                Throw New InvalidOperationException("The column is not an expandable noncomposite ForeignKey.")
            End If

            Dim t As BaseTable = fk.PrimaryKeyTableDefinition.CreateBaseTable()

            ' Any failure while building the key or reading the parent record gives "" instead of
            ' an exception, so display code never fails on a missing or unreadable parent row.
            Try
                Dim fkv As KeyValue = Me.ConvertToForeignKeyValue(fk, nativeValue)

                Dim advFilter As BaseFilter = Nothing
                Dim aMatchingRecord As BaseFilter = Nothing

                Dim oneRecord As System.Collections.ArrayList = t.GetRecordList(fkv, advFilter, aMatchingRecord, CType(Nothing, GroupBy), CType(Nothing, OrderBy), 0, 1)

                ' Only the first returned record is used. No match gives "".
                If oneRecord.Count >= 1 Then
                    Dim rec As IPrimaryKeyRecord = DirectCast(oneRecord(0), IPrimaryKeyRecord)
                    oneResult = fk.ToDisplayString(rec)
                Else
                    Return ""
                End If
            Catch ex As Exception
                Dim exx As Exception = ex
                Return ""
            End Try

            Return oneResult
        End Function


        ' -- OVERRIDDEN -- This method does the actual conversion to the specified format.
        Protected Overridable Function ConvertToDisplayString( _
                ByVal nativeValue As ColumnValue, _
                ByVal format As String) As String

            Return Me.FormatValue(nativeValue, format)
        End Function


        ' -- This virtual method provides a sort of a hook, allowing columns to provide a list
        '  of allowed constraints. This is used to verify user input in some Stack controls,
        '  and may be used for other purposes as well. If the column has no constraint values
        '  then it returns Nothing/null.
        Public Overridable Function GetConstraintValues() As ArrayList
            ' Nothing means the column has no constraint list.
            Return Nothing
        End Function


        ' -- A framework method which inheritors can use to copy columns but want next
        ' column to be unassigned
        ' -- If a column properties is added then that needs to be added here.
        Public Sub InitializePropertiesFromColumn(ByVal col As BaseColumn)

            ' The target must still be writable, because every guarded setter throws once it is
            ' read-only. IsReadOnly itself is not copied.
            Me.CodeName = col.CodeName
            Me.ColumnValueType = col.ColumnValueType
            Me.DatabaseDefaultValue = col.DatabaseDefaultValue
            ' Reading the source's type code may first resolve it from the source's own table
            ' adapter.
            Me.DbDataSystemType = col.DbDataSystemType
            Me.DbDataType = col.DbDataType
            ' The formats are checked by the target's own validators, so copying from a column
            ' type with different format rules can throw ArgumentOutOfRangeException.
            Me.DbFormat = col.DbFormat
            Me.DefaultValue = col.DefaultValue
            Me.DisplayFormat = col.DisplayFormat
            Me.InitializeWhenInsertingRecordFormula = col.InitializeWhenInsertingRecordFormula
            Me.InitializeWhenReadingRecordFormula = col.InitializeWhenReadingRecordFormula
            Me.InitializeWhenUpdatingRecordFormula = col.InitializeWhenUpdatingRecordFormula
            ' The inner column is shared by reference, not cloned.
            Me.InnerColumn = col.InnerColumn
            Me.InternalName = col.InternalName
            Me.IsApplyDisplayAs = col.IsApplyDisplayAs
            Me.IsApplyDefaultValue = col.IsApplyDefaultValue
            Me.IsApplyInitializeWhenInsertingRecordFormula = col.IsApplyInitializeWhenInsertingRecordFormula
            Me.IsApplyInitializeWhenReadingRecodFormula = col.IsApplyInitializeWhenReadingRecodFormula
            Me.IsApplyInitializeWhenUpdatingRecordFormula = col.IsApplyInitializeWhenUpdatingRecordFormula
            Me.IsApplyLabeltext = col.IsApplyLabeltext
            Me.IsApplyValidateWhenInsertingRecordFormula = col.IsApplyValidateWhenInsertingRecordFormula
            Me.IsApplyValidateWhenUpdatingRecordFormula = col.IsApplyValidateWhenUpdatingRecordFormula
            Me.IsDbValuesCaseSensitive = col.IsDbValuesCaseSensitive
            Me.Collation = col.Collation
            Me.IsFullTextSearchable = col.IsFullTextSearchable
            Me.IsIdentity = col.IsIdentity
            Me.IsIndexed = col.IsIndexed
            Me.IsRequired = col.IsRequired
            Me.IsUnique = col.IsUnique
            Me.IsValuesComputed = col.IsValuesComputed
            Me.IsValuesReadOnly = col.IsValuesReadOnly
            Me.Name = col.Name
            Me.Number = col.Number
            Me.PhysicalTableAlias = col.PhysicalTableAlias
            Me.TableDefinition = col.TableDefinition
            Me.ToDisplayStringFormat = col.ToDisplayStringFormat
            Me.ValidateWhenInsertingRecordFormula = col.ValidateWhenInsertingRecordFormula
            Me.ValidateWhenUpdatingRecordFormula = col.ValidateWhenUpdatingRecordFormula
            Me.SetDistinct = col.SetDistinct


        End Sub


        ' -- Factory method that creates a specific instance of a BaseColumn
        Public Shared Function CreateInstance( _
            ByVal columnType As BaseColumn.ColumnTypes, _
            ByVal number As Short, _
            ByVal dbDataType As String, _
            ByVal internalName As String, _
            ByVal name As String, _
            ByVal tableDef As TableDefinition, _
            ByVal isRequired As Boolean, _
            ByVal isIdentity As Boolean, _
            ByVal isIndexed As Boolean, _
            ByVal isUnique As Boolean, _
            ByVal isValuesReadOnly As Boolean, _
            ByVal isComputed As Boolean, _
            ByVal isCaseSensitive As Boolean, _
            ByVal collation As String, _
            ByVal isFullTextSearchable As Boolean, _
            ByVal maxLength As String, _
            ByVal constraints As String, _
            ByVal columnDefault As String, _
            ByVal columnDbDefault As String, _
            ByVal columnFormat As String, _
            ByVal columnDbFormat As String, _
            ByVal functions As String, _
            ByVal isReadOnly As Boolean, _
            ByVal applyDefaultValue As Boolean, _
            ByVal applyLabelText As Boolean, _
            ByVal applyDFKA As Boolean, _
            ByVal applyInitializeWhenInsertingRecordFormula As Boolean, _
            ByVal applyInitializeWhenUpdatingRecordFormula As Boolean, _
            ByVal applyValidateWhenInsertingRecordFormula As Boolean, _
            ByVal applyValidateWhenUpdatingRecordFormula As Boolean, _
            ByVal applyInitializeWhenReadingRecordFormula As Boolean, _
            ByVal colInitializeWhenInsertingRecordFormula As String, _
            ByVal colInitializeWhenUpdatingRecordFormula As String, _
            ByVal colValidateWhenInsertingRecordFormula As String, _
            ByVal colValidateWhenUpdatingRecordFormula As String, _
            ByVal colInitializeWhenReadingRecordFormula As String, _
            ByVal labelText As String _
            ) As BaseColumn

            ' The display-string format starts empty and is filled only by the format routing
            ' below.
            Const ToDisplayStringFormat As String = ""
            Dim result As BaseColumn
            Dim toDispStrFormat As String = ToDisplayStringFormat

            ' Routing of the column format. For Number, Currency, Percentage, Latitude, Longitude,
            ' Date and Credit_Card_Number, the supplied format becomes the ToDisplayStringFormat
            ' only, and DisplayFormat keeps the constructor's value. For example, a Currency
            ' column with format "C" gets ToDisplayStringFormat "C" and no DisplayFormat.
            If Len(columnFormat) > 0 Then
                Select Case columnType
                    Case ColumnTypes.Number, ColumnTypes.Currency, ColumnTypes.Percentage, ColumnTypes.Latitude, ColumnTypes.Longitude, ColumnTypes.Date, ColumnTypes.Credit_Card_Number
                        toDispStrFormat = columnFormat
                        columnFormat = Nothing
                End Select
            End If

            ' For every other type a non-empty format is used both as DisplayFormat and as
            ' ToDisplayStringFormat. The first step cleared columnFormat for the listed types, so
            ' this branch never fires for them.
            If Len(columnFormat) > 0 AndAlso Len(toDispStrFormat) < 1 Then
                toDispStrFormat = columnFormat
            End If


            Select Case columnType

                Case ColumnTypes.Date
                    result = New DateColumn(number, internalName, name, tableDef, labelText)

                Case ColumnTypes.Credit_Card_Date
                    result = New CreditCardDateColumn(number, internalName, name, tableDef, labelText)

                Case ColumnTypes.Currency
                    result = New CurrencyColumn(number, internalName, name, tableDef, maxLength, constraints, labelText)

                Case ColumnTypes.Percentage
                    result = New PercentageColumn(number, internalName, name, tableDef, maxLength, constraints, labelText)

                Case ColumnTypes.Number, ColumnTypes.Latitude, ColumnTypes.Longitude
                    result = New NumberColumn(number, internalName, name, tableDef, maxLength, constraints, labelText)

                Case ColumnTypes.String
                    ' Only String columns default an empty maxLength, to StringColumn.MAX_SIZE
                    ' written with the invariant culture. The other string-based types below pass
                    ' maxLength straight to CInt, so for them it must hold an integer.
                    If Len(maxLength) = 0 Then maxLength = StringColumn.MAX_SIZE.ToString(CultureInfo.InvariantCulture)
                    result = New StringColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.Password
                    result = New PasswordColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.USA_Zip_Code
                    result = New UsaZipCodeColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.Credit_Card_Number
                    result = New CreditCardNumberColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.Email
                    result = New EmailColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.Web_Url
                    result = New UrlColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.File
                    result = New FileColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.USA_State
                    ' An empty constraint list is filled with the state abbreviations. The
                    ' constraint string is built as Unicode or non-Unicode to match the column's
                    ' database type.
                    If Len(constraints) < 1 Then
                        Dim usastate As New UsaStates
                        Dim stateList() As String = usastate.GetStateList(UsaStates.usstate_return_type.abbreviation)
                        constraints = StringColumn.CreateConstraintString(DataTypes.IsDbTypeUnicodeString(dbDataType), stateList)
                    End If
                    result = New UsaStateColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.Country

                    ' An empty constraint list is filled with the full country list, in the
                    ' Unicode or non-Unicode form that matches dbDataType.
                    If Len(constraints) < 1 Then
                        Dim country As New Countries
                        Dim countryList() As String = country.GetCountryList()
                        constraints = StringColumn.CreateConstraintString(DataTypes.IsDbTypeUnicodeString(dbDataType), countryList)
                    End If
                    result = New CountryColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.USA_Phone_Number
                    result = New UsaPhoneNumberColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.Boolean
                    ' An empty constraint list becomes the two literals "True" and "False".
                    If Len(constraints) < 1 Then
                        Dim boolList() As String = {"True", "False"}
                        constraints = StringColumn.CreateConstraintString(DataTypes.IsDbTypeUnicodeString(dbDataType), boolList)
                    End If
                    ' Boolean columns always get a maximum length of 10, whatever maxLength was
                    ' passed in.
                    maxLength = "10"
                    result = New BooleanColumn(number, internalName, name, tableDef, CInt(maxLength), constraints, StringColumn.ParseStringColumnOperators(functions), labelText)

                Case ColumnTypes.Unique_Identifier
                    result = New UniqueIdentifierColumn(number, internalName, name, tableDef, labelText)

                Case ColumnTypes.Very_Large_String
                    result = New ClobColumn(number, internalName, name, tableDef, labelText)


                Case ColumnTypes.Binary
                    result = New BinaryColumn(number, internalName, name, tableDef, labelText)

                Case ColumnTypes.Image
                    result = New ImageColumn(number, internalName, name, tableDef, labelText)

                Case Else
                    ' Star and any value not listed above cannot be built as a column.
                    Throw New ArgumentOutOfRangeException("columnType", columnType, Nothing)

            End Select

            ' These assignments go through the guarded setters. They succeed only because the new
            ' column is still writable at this point.
            result.IsIdentity = isIdentity
            result.DbDataType = dbDataType
            result.DefaultValue = columnDefault
            result.DatabaseDefaultValue = columnDbDefault
            result.IsApplyDefaultValue = applyDefaultValue
            result.IsApplyDisplayAs = applyDFKA
            result.InitializeWhenInsertingRecordFormula = colInitializeWhenInsertingRecordFormula
            result.InitializeWhenUpdatingRecordFormula = colInitializeWhenUpdatingRecordFormula
            result.InitializeWhenReadingRecordFormula = colInitializeWhenReadingRecordFormula
            result.ValidateWhenInsertingRecordFormula = colValidateWhenInsertingRecordFormula
            result.ValidateWhenUpdatingRecordFormula = colValidateWhenUpdatingRecordFormula
            result.IsApplyInitializeWhenInsertingRecordFormula = applyInitializeWhenInsertingRecordFormula
            result.IsApplyInitializeWhenUpdatingRecordFormula = applyInitializeWhenUpdatingRecordFormula
            result.IsApplyValidateWhenInsertingRecordFormula = applyValidateWhenInsertingRecordFormula
            result.IsApplyValidateWhenUpdatingRecordFormula = applyValidateWhenUpdatingRecordFormula
            result.IsApplyInitializeWhenReadingRecodFormula = applyInitializeWhenReadingRecordFormula
            result.IsApplyLabeltext = applyLabelText
            ' Each subclass decides through IsValidDisplayFormat which formats it accepts, and the
            ' setter throws ArgumentOutOfRangeException on a rejected one. The exception is
            ' swallowed, so an unacceptable format leaves the property as the constructor set it
            ' instead of failing creation of the column.
            If Len(columnFormat) > 0 Then
                Try
                    result.DisplayFormat = columnFormat
                Catch ex As Exception
                    Dim exx As Exception = ex
                End Try
            End If
            ' Same handling as DisplayFormat: a rejected display-string format is ignored and the
            ' column keeps its constructor default.
            If Len(toDispStrFormat) > 0 Then
                Try
                    result.ToDisplayStringFormat = toDispStrFormat
                Catch ex As Exception
                    Dim exx As Exception = ex
                End Try
            End If
            ' Same handling for the database format: a rejected DbFormat is ignored.
            If Len(columnDbFormat) > 0 Then
                Try
                    result.DbFormat = columnDbFormat
                Catch ex As Exception
                    Dim exx As Exception = ex
                End Try
            End If
            result.IsRequired = isRequired
            result.IsIndexed = isIndexed
            result.IsUnique = isUnique
            result.IsValuesReadOnly = isValuesReadOnly
            result.IsValuesComputed = isComputed
            result.IsDbValuesCaseSensitive = isCaseSensitive
            result.Collation = collation
            result.IsFullTextSearchable = isFullTextSearchable


            ' Read-only is switched on last on purpose: every guarded setter above throws
            ' InvalidOperationException once IsReadOnly is True, so moving this call up would make
            ' the factory fail for any column created with isReadOnly = True.
            result.SetReadOnly(isReadOnly)

            Return result
        End Function
        ' -- This function converts SQL Identifier to SQL NVarChar.
        Public Overridable Function SQLIdentifierToSQLNVarchar( _
            ByVal aliasInfo As IdentifierAliasInfo, _
            ByVal generationArgs As SqlProvider.SqlGenerationArgs) As String
            Dim result As String = ""
            ' Without generation arguments the result is "". Otherwise the identifier is cast
            ' explicitly to LongVarChar.
            If Not IsNothing(generationArgs) Then
                result = Me.ToSQLIdentifier(aliasInfo, generationArgs)
                result = generationArgs.Encoder.ExplicitlyCastExpression(result, System.Data.OleDb.OleDbType.LongVarChar, generationArgs.Adapter)
            End If
            Return result
        End Function
        ' -- Converts a SQL Identifier with the appropriate isnull or uniqueident() check based on
        '  the context in which it will be used.
        Public Overridable Function ToSQLIdentifier( _
                ByVal aliasInfo As IdentifierAliasInfo, _
                ByVal generationArgs As SqlProvider.SqlGenerationArgs) As String

            Dim result As String = ""

            ' Without generation arguments the result is "". Otherwise the identifier is encoded
            ' with no column operation applied.
            If Not IsNothing(generationArgs) Then
                Dim encoder As IAdapterSqlFragmentEncoder

                Dim adapter As IRelationalDataAdapter = generationArgs.Adapter
                encoder = generationArgs.Encoder

                'Default Operator Type is None
                result = encoder.Encode(Me, aliasInfo, SqlBuilderColumnOperation.OperationType.None, adapter)
            End If

            Return result
        End Function

		<Serializable()> _
        Public Enum ColumnTypes
            Star = 0
            [Number] = 1
            Currency = 2
            Percentage = 3
            Latitude = 4
            Longitude = 5
            [Date] = 6
            Credit_Card_Date = 7
            Very_Large_String = 8
            [String] = 9
            Email = 10
            Credit_Card_Number = 11
            Web_Url = 12
            USA_Zip_Code = 13
            USA_State = 14
            USA_Phone_Number = 15
            Country = 16
            [Boolean] = 17
            File = 18
            Password = 19
            Binary = 20
            Image = 21
            Unique_Identifier = 22
        End Enum

        ' -- Identifies whether values of a column of the given type can be exported.
        Public Shared Function IsColumnValuesExportable( _
                            ByVal columnType As BaseColumn.ColumnTypes, _
                            ByVal databaseType As String, _
                            ByVal adapterType As SqlProvider.AdapterMetaData.SQLAdapterType) As Boolean
            ' Very_Large_String, Password, Binary and Image are never exportable, whatever the
            ' database type.
            Select Case columnType
                Case ColumnTypes.Very_Large_String, ColumnTypes.Password, ColumnTypes.Binary, ColumnTypes.Image
                    Return False
            End Select
            If Not (DataTypes.IsValuesExportable(databaseType, adapterType)) Then
                Return False
            End If
            Return True
        End Function

    End Class 'End of BaseColumn

End Namespace

#End Region
