' Holds the pending schema changes for one database column: its name, a migration action, a rename
' flag and one SchemaChange slot per column attribute, formula or apply setting. A slot left as
' Nothing means that aspect did not change. ChangeHappend reports True when the action is anything
' but None or when at least one slot is filled. Callers fill slots through the Friend properties
' and then query ChangeHappend, and Dispose sets the listed slot properties back to Nothing. The
' nested MigrationAction enum supplies the action values, with None as the resting state that the
' constructor sets.
#Region "Imports"

Imports Microsoft.VisualBasic
Imports GalvaVik.Designer

#End Region

Namespace Designer.SchemaManagement


    ''' <summary>
    ''' All Column Schema Changes, for each change it will have NewValue and OldValue. At a later time we can add additional field about the risk level.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class ColumnSchemaChanges
        Implements IDisposable

#Region "Private Fields"
        ''' <summary>
        ''' Set once by the constructor and exposed read-only; GetHashCode is derived from it, so it
        ''' must not be Nothing when the object is hashed.
        ''' </summary>
        Private _ColumnName As String
        ''' <summary>
        ''' Any value other than None makes ChangeHappend return True, even when every slot is
        ''' empty.
        ''' </summary>
        Private _ColumnMigrationAction As MigrationAction
        ''' <summary>
        ''' Only stored here; ChangeHappend does not read it, so setting it alone does not count as
        ''' a change.
        ''' </summary>
        Private _IsColumnRenamed As Boolean = False

        ''' <summary>
        ''' Each SchemaChange field from here on is one attribute slot; Nothing means no change is
        ''' recorded for it, and ChangeHappend tests each of them through its property.
        ''' </summary>
        Private _InternalName As SchemaChange
        Private _DisplayName As SchemaChange
        Private _DefaultUIName As SchemaChange
        Private _DesignerType As SchemaChange
        Private _DatabaseType As SchemaChange
        Private _Length As SchemaChange
        Private _PrimaryKey As SchemaChange
        Private _Index As SchemaChange
        Private _Unique As SchemaChange
        Private _NotNull As SchemaChange
        Private _Format As SchemaChange
        Private _DatabaseFormat As SchemaChange
        Private _DefaultValue As SchemaChange
        Private _DatabaseDefaultValue As SchemaChange
        Private _Constraint As SchemaChange
        Private _FunctionValue As SchemaChange
        Private _ComputedInDB As SchemaChange
        Private _CaseSensitive As SchemaChange
        Private _Collation As SchemaChange
        Private _FullText As SchemaChange
        Private _DisplayForeignKeyAs As SchemaChange
        Private _ForeignKeyTableOwner As SchemaChange
        Private _ForeignKeyTable As SchemaChange
        Private _ForeignKeyColumn As SchemaChange
        Private _ForeignKeyName As SchemaChange
        Private _Identity As SchemaChange
        Private _ReadOnlyValue As SchemaChange
        Private _Required As SchemaChange
        Private _Permanent As SchemaChange
        Private _VisibleWidth As SchemaChange
        ''' <summary>
        ''' Spelled _VirtualPrimayKey here but exposed as VirtualPrimaryKey; search for both
        ''' spellings when tracing it.
        ''' </summary>
        Private _VirtualPrimayKey As SchemaChange
        'Formula and Conditions
        Private _ReadingRecordFormula As SchemaChange
        ''' <summary>
        ''' Field names differ from property names here: _UpdatingRecordFormula backs
        ''' InitializeUpdatingRecordFormula, _InsertingRecordFormula backs
        ''' InitializeInsertingRecordFormula and _ReadingRecordFormula backs
        ''' InitializeReadingRecordFormula.
        ''' </summary>
        Private _UpdatingRecordFormula As SchemaChange
        Private _InsertingRecordFormula As SchemaChange
        ''' <summary>
        ''' _UpdatingFormula and _InsertingFormula back ValidateUpdatingRecordFormula and
        ''' ValidateInsertingRecordFormula, not the Initialize properties.
        ''' </summary>
        Private _UpdatingFormula As SchemaChange
        ''' <summary>
        ''' Sits among the formula fields but is exposed through its own ExcludeFromPage property.
        ''' </summary>
        Private _ExcludeFromPage As SchemaChange
        Private _InsertingFormula As SchemaChange
        ''' <summary>
        ''' Each Apply field maps onto the property of the same name without the underscore.
        ''' </summary>
        Private _ApplyInitializeReadingRecord As SchemaChange
        Private _ApplyInitializeUpdatingRecord As SchemaChange
        Private _ApplyInitializeInsertingRecord As SchemaChange
        Private _ApplyValidateInsertingRecord As SchemaChange
        Private _ApplyValidateUpdatingRecord As SchemaChange
        Private _ApplyLabelText As SchemaChange
        Private _ApplyDefaultValue As SchemaChange
        Private _ApplyDFKA As SchemaChange

#End Region

#Region "Construction"

        ''' <summary>
        ''' Create a new instance of column change.
        ''' </summary>
        ''' <param name="columnName"></param>
        ''' <remarks></remarks>
        Friend Sub New(ByVal columnName As String)
            _ColumnName = columnName
            ' Set explicitly because None is the last enum member, with value 4; the field's
            ' default of 0 would be Add, and ChangeHappend would then report a change for a
            ' freshly created object.
            ColumnMigrationAction = MigrationAction.None
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Read-only after construction, so an object stays tied to one column name even when
        ''' IsColumnRenamed is set.
        ''' </summary>
        Friend ReadOnly Property ColumnName() As String
            Get
                Return _ColumnName
            End Get
        End Property

        ''' <summary>
        ''' Plain setter with no validation; the value feeds ChangeHappend directly.
        ''' </summary>
        Friend Property ColumnMigrationAction() As MigrationAction
            Get
                Return _ColumnMigrationAction
            End Get
            Set(ByVal value As MigrationAction)
                _ColumnMigrationAction = value
            End Set
        End Property

        Friend Property IsColumnRenamed() As Boolean
            Get
                Return _IsColumnRenamed
            End Get
            Set(ByVal value As Boolean)
                _IsColumnRenamed = value
            End Set
        End Property

        ''' <summary>
        ''' Each SchemaChange property is a plain get/set over its slot; assigning Nothing withdraws
        ''' the recorded change for that attribute.
        ''' </summary>
        Friend Property InternalName() As SchemaChange
            Get
                Return _InternalName
            End Get
            Set(ByVal value As SchemaChange)
                _InternalName = value
            End Set
        End Property

        Friend Property DisplayName() As SchemaChange
            Get
                Return _DisplayName
            End Get
            Set(ByVal value As SchemaChange)
                _DisplayName = value
            End Set
        End Property

        Friend Property DefaultUIName() As SchemaChange
            Get
                Return _DefaultUIName
            End Get
            Set(ByVal value As SchemaChange)
                _DefaultUIName = value
            End Set
        End Property

        Friend Property DesignerType() As SchemaChange
            Get
                Return _DesignerType
            End Get
            Set(ByVal value As SchemaChange)
                _DesignerType = value
            End Set
        End Property

        Friend Property DatabaseType() As SchemaChange
            Get
                Return _DatabaseType
            End Get
            Set(ByVal value As SchemaChange)
                _DatabaseType = value
            End Set
        End Property

        Friend Property Length() As SchemaChange
            Get
                Return _Length
            End Get
            Set(ByVal value As SchemaChange)
                _Length = value
            End Set
        End Property

        Friend Property PrimaryKey() As SchemaChange
            Get
                Return _PrimaryKey
            End Get
            Set(ByVal value As SchemaChange)
                _PrimaryKey = value
            End Set
        End Property

        Friend Property Index() As SchemaChange
            Get
                Return _Index
            End Get
            Set(ByVal value As SchemaChange)
                _Index = value
            End Set
        End Property

        Friend Property Unique() As SchemaChange
            Get
                Return _Unique
            End Get
            Set(ByVal value As SchemaChange)
                _Unique = value
            End Set
        End Property

        Friend Property NotNull() As SchemaChange
            Get
                Return _NotNull
            End Get
            Set(ByVal value As SchemaChange)
                _NotNull = value
            End Set
        End Property

        Friend Property Format() As SchemaChange
            Get
                Return _Format
            End Get
            Set(ByVal value As SchemaChange)
                _Format = value
            End Set
        End Property

        Friend Property DatabaseFormat() As SchemaChange
            Get
                Return _DatabaseFormat
            End Get
            Set(ByVal value As SchemaChange)
                _DatabaseFormat = value
            End Set
        End Property

        Friend Property DefaultValue() As SchemaChange
            Get
                Return _DefaultValue
            End Get
            Set(ByVal value As SchemaChange)
                _DefaultValue = value
            End Set
        End Property

        Friend Property DatabaseDefaultValue() As SchemaChange
            Get
                Return _DatabaseDefaultValue
            End Get
            Set(ByVal value As SchemaChange)
                _DatabaseDefaultValue = value
            End Set
        End Property

        Friend Property Constraint() As SchemaChange
            Get
                Return _Constraint
            End Get
            Set(ByVal value As SchemaChange)
                _Constraint = value
            End Set
        End Property

        Friend Property FunctionValue() As SchemaChange
            Get
                Return _FunctionValue
            End Get
            Set(ByVal value As SchemaChange)
                _FunctionValue = value
            End Set
        End Property

        Friend Property ComputedInDB() As SchemaChange
            Get
                Return _ComputedInDB
            End Get
            Set(ByVal value As SchemaChange)
                _ComputedInDB = value
            End Set
        End Property

        Friend Property CaseSensitive() As SchemaChange
            Get
                Return _CaseSensitive
            End Get
            Set(ByVal value As SchemaChange)
                _CaseSensitive = value
            End Set
        End Property

        Friend Property Collation() As SchemaChange
            Get
                Return _Collation
            End Get
            Set(ByVal value As SchemaChange)
                _Collation = value
            End Set
        End Property

        Friend Property FullText() As SchemaChange
            Get
                Return _FullText
            End Get
            Set(ByVal value As SchemaChange)
                _FullText = value
            End Set
        End Property

        Friend Property DisplayForeignKeyAs() As SchemaChange
            Get
                Return _DisplayForeignKeyAs
            End Get
            Set(ByVal value As SchemaChange)
                _DisplayForeignKeyAs = value
            End Set
        End Property

        Friend Property ForeignKeyTableOwner() As SchemaChange
            Get
                Return _ForeignKeyTableOwner
            End Get
            Set(ByVal value As SchemaChange)
                _ForeignKeyTableOwner = value
            End Set
        End Property

        Friend Property ForeignKeyTable() As SchemaChange
            Get
                Return _ForeignKeyTable
            End Get
            Set(ByVal value As SchemaChange)
                _ForeignKeyTable = value
            End Set
        End Property

        Friend Property ForeignKeyColumn() As SchemaChange
            Get
                Return _ForeignKeyColumn
            End Get
            Set(ByVal value As SchemaChange)
                _ForeignKeyColumn = value
            End Set
        End Property

        Friend Property ForeignKeyName() As SchemaChange
            Get
                Return _ForeignKeyName
            End Get
            Set(ByVal value As SchemaChange)
                _ForeignKeyName = value
            End Set
        End Property

        Friend Property Identity() As SchemaChange
            Get
                Return _Identity
            End Get
            Set(ByVal value As SchemaChange)
                _Identity = value
            End Set
        End Property

        Friend Property ReadOnlyValue() As SchemaChange
            Get
                Return _ReadOnlyValue
            End Get
            Set(ByVal value As SchemaChange)
                _ReadOnlyValue = value
            End Set
        End Property

        Friend Property Required() As SchemaChange
            Get
                Return _Required
            End Get
            Set(ByVal value As SchemaChange)
                _Required = value
            End Set
        End Property

        Friend Property Permanent() As SchemaChange
            Get
                Return _Permanent
            End Get
            Set(ByVal value As SchemaChange)
                _Permanent = value
            End Set
        End Property

        Friend Property VisibleWidth() As SchemaChange
            Get
                Return _VisibleWidth
            End Get
            Set(ByVal value As SchemaChange)
                _VisibleWidth = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes _VirtualPrimayKey.
        ''' </summary>
        Friend Property VirtualPrimaryKey() As SchemaChange
            Get
                Return _VirtualPrimayKey
            End Get
            Set(ByVal value As SchemaChange)
                _VirtualPrimayKey = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _ReadingRecordFormula.
        ''' </summary>
        Friend Property InitializeReadingRecordFormula() As SchemaChange
            Get
                Return _ReadingRecordFormula
            End Get
            Set(ByVal value As SchemaChange)
                _ReadingRecordFormula = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _InsertingRecordFormula; the field order differs from the property order, so
        ''' check the backing field when editing these.
        ''' </summary>
        Friend Property InitializeInsertingRecordFormula() As SchemaChange
            Get
                Return _InsertingRecordFormula
            End Get
            Set(ByVal value As SchemaChange)
                _InsertingRecordFormula = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _UpdatingRecordFormula.
        ''' </summary>
        Friend Property InitializeUpdatingRecordFormula() As SchemaChange
            Get
                Return _UpdatingRecordFormula
            End Get
            Set(ByVal value As SchemaChange)
                _UpdatingRecordFormula = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _InsertingFormula, which sits among the formula fields rather than in a
        ''' Validate group.
        ''' </summary>
        Friend Property ValidateInsertingRecordFormula() As SchemaChange
            Get
                Return _InsertingFormula
            End Get
            Set(ByVal value As SchemaChange)
                _InsertingFormula = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _UpdatingFormula.
        ''' </summary>
        Friend Property ValidateUpdatingRecordFormula() As SchemaChange
            Get
                Return _UpdatingFormula
            End Get
            Set(ByVal value As SchemaChange)
                _UpdatingFormula = value
            End Set
        End Property

        Friend Property ExcludeFromPage() As SchemaChange
            Get
                Return _ExcludeFromPage
            End Get
            Set(ByVal value As SchemaChange)
                _ExcludeFromPage = value
            End Set
        End Property

        ''' <summary>
        ''' Each Apply property reads and writes the field of the same name with an underscore
        ''' prefix.
        ''' </summary>
        Friend Property ApplyInitializeReadingRecord() As SchemaChange
            Get
                Return _ApplyInitializeReadingRecord
            End Get
            Set(ByVal value As SchemaChange)
                _ApplyInitializeReadingRecord = value
            End Set
        End Property

        Friend Property ApplyInitializeInsertingRecord() As SchemaChange
            Get
                Return _ApplyInitializeInsertingRecord
            End Get
            Set(ByVal value As SchemaChange)
                _ApplyInitializeInsertingRecord = value
            End Set
        End Property

        Friend Property ApplyInitializeUpdatingRecord() As SchemaChange
            Get
                Return _ApplyInitializeUpdatingRecord
            End Get
            Set(ByVal value As SchemaChange)
                _ApplyInitializeUpdatingRecord = value
            End Set
        End Property

        Friend Property ApplyValidateInsertingRecord() As SchemaChange
            Get
                Return _ApplyValidateInsertingRecord
            End Get
            Set(ByVal value As SchemaChange)
                _ApplyValidateInsertingRecord = value
            End Set
        End Property

        Friend Property ApplyValidateUpdatingRecord() As SchemaChange
            Get
                Return _ApplyValidateUpdatingRecord
            End Get
            Set(ByVal value As SchemaChange)
                _ApplyValidateUpdatingRecord = value
            End Set
        End Property

        Friend Property ApplyLabelText() As SchemaChange
            Get
                Return _ApplyLabelText
            End Get
            Set(ByVal value As SchemaChange)
                _ApplyLabelText = value
            End Set
        End Property

        Friend Property ApplyDefaultValue() As SchemaChange
            Get
                Return _ApplyDefaultValue
            End Get
            Set(ByVal value As SchemaChange)
                _ApplyDefaultValue = value
            End Set
        End Property

        ''' <summary>
        ''' Backed by _ApplyDFKA; both ChangeHappend and Dispose include it.
        ''' </summary>
        Friend Property ApplyDFKA() As SchemaChange
            Get
                Return _ApplyDFKA
            End Get
            Set(ByVal value As SchemaChange)
                _ApplyDFKA = value
            End Set
        End Property
#End Region

#Region "Internal Methods"
        ''' <summary>
        ''' Returns True as soon as the action differs from None, without inspecting the slots;
        ''' otherwise it returns False only when every SchemaChange property is Nothing. Example:
        ''' action None with only Length set gives True, and action None with no slots set gives
        ''' False.
        ''' </summary>
        Friend Function ChangeHappend() As Boolean
            'Check if there is any action needed for the table or for the columns

            If ColumnMigrationAction <> MigrationAction.None Then
                Return True
            End If

            ' AndAlso stops at the first filled slot, so a set InternalName ends the test after
            ' one check; a new slot field must be added to this condition, or changes to it go
            ' unreported.
            If (Me.InternalName Is Nothing AndAlso _
                Me.DisplayName Is Nothing AndAlso _
                Me.DefaultUIName Is Nothing AndAlso _
                Me.DesignerType Is Nothing AndAlso _
                Me.DatabaseType Is Nothing AndAlso _
                Me.Length Is Nothing AndAlso _
                Me.PrimaryKey Is Nothing AndAlso _
                Me.Index Is Nothing AndAlso _
                Me.Unique Is Nothing AndAlso _
                Me.NotNull Is Nothing AndAlso _
                Me.Format Is Nothing AndAlso _
                Me.DatabaseFormat Is Nothing AndAlso _
                Me.DefaultValue Is Nothing AndAlso _
                Me.DatabaseDefaultValue Is Nothing AndAlso _
                Me.Constraint Is Nothing AndAlso _
                Me.FunctionValue Is Nothing AndAlso _
                Me.ComputedInDB Is Nothing AndAlso _
                Me.CaseSensitive Is Nothing AndAlso _
                Me.Collation Is Nothing AndAlso _
                Me.FullText Is Nothing AndAlso _
                Me.DisplayForeignKeyAs Is Nothing AndAlso _
                Me.ForeignKeyTableOwner Is Nothing AndAlso _
                Me.ForeignKeyTable Is Nothing AndAlso _
                Me.ForeignKeyColumn Is Nothing AndAlso _
                Me.ForeignKeyName Is Nothing AndAlso _
                Me.Identity Is Nothing AndAlso _
                Me.ReadOnlyValue Is Nothing AndAlso _
                Me.Required Is Nothing AndAlso _
                Me.Permanent Is Nothing AndAlso _
                Me.VisibleWidth Is Nothing AndAlso _
                Me.VirtualPrimaryKey Is Nothing AndAlso _
                Me.ExcludeFromPage Is Nothing AndAlso _
                Me.ApplyInitializeInsertingRecord Is Nothing AndAlso _
                Me.ApplyInitializeReadingRecord Is Nothing AndAlso _
                Me.ApplyInitializeUpdatingRecord Is Nothing AndAlso _
                Me.ApplyValidateInsertingRecord Is Nothing AndAlso _
                Me.ApplyDFKA Is Nothing AndAlso _
                Me.ApplyValidateUpdatingRecord Is Nothing AndAlso _
                Me.InitializeInsertingRecordFormula Is Nothing AndAlso _
                Me.InitializeReadingRecordFormula Is Nothing AndAlso _
                Me.InitializeUpdatingRecordFormula Is Nothing AndAlso _
                Me.ValidateInsertingRecordFormula Is Nothing AndAlso _
                Me.ValidateUpdatingRecordFormula Is Nothing AndAlso _
                Me.ApplyLabelText Is Nothing AndAlso _
                Me.ApplyDefaultValue Is Nothing) Then
                Return False
            End If
            Return True
        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The hash depends only on the column name, so two objects for the same column hash alike
        ''' whatever changes they hold; a Nothing name throws here because GetHashCode is called on
        ''' it.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _ColumnName.GetHashCode()
        End Function

        ''' <summary>
        ''' Assigns Nothing through each listed property; ColumnName, ColumnMigrationAction and
        ''' IsColumnRenamed are left as they are, so ChangeHappend can still return True afterwards
        ''' when the action is not None.
        ''' </summary>
        Friend Sub Dispose() Implements IDisposable.Dispose

            Me.InternalName = Nothing
            Me.DisplayName = Nothing
            Me.DefaultUIName = Nothing
            Me.DesignerType = Nothing
            Me.DatabaseType = Nothing
            Me.Length = Nothing
            Me.PrimaryKey = Nothing
            Me.Index = Nothing
            Me.Unique = Nothing
            Me.NotNull = Nothing
            Me.Format = Nothing
            Me.DatabaseFormat = Nothing
            Me.DefaultValue = Nothing
            Me.DatabaseDefaultValue = Nothing
            Me.Constraint = Nothing
            Me.FunctionValue = Nothing
            Me.ComputedInDB = Nothing
            Me.CaseSensitive = Nothing
            Me.Collation = Nothing
            Me.FullText = Nothing
            Me.DisplayForeignKeyAs = Nothing
            Me.ForeignKeyTable = Nothing
            Me.ForeignKeyColumn = Nothing
            Me.ForeignKeyName = Nothing
            Me.Identity = Nothing
            Me.ReadOnlyValue = Nothing
            Me.Required = Nothing
            Me.Permanent = Nothing
            Me.VisibleWidth = Nothing
            Me.VirtualPrimaryKey = Nothing
            Me.ExcludeFromPage = Nothing
            Me.ApplyInitializeInsertingRecord = Nothing
            Me.ApplyInitializeReadingRecord = Nothing
            Me.ApplyInitializeUpdatingRecord = Nothing
            Me.ApplyValidateInsertingRecord = Nothing
            Me.ApplyValidateUpdatingRecord = Nothing
            Me.ApplyDFKA = Nothing
            Me.InitializeInsertingRecordFormula = Nothing
            Me.InitializeReadingRecordFormula = Nothing
            Me.InitializeUpdatingRecordFormula = Nothing
            Me.ValidateInsertingRecordFormula = Nothing
            Me.ValidateUpdatingRecordFormula = Nothing
            Me.ApplyLabelText = Nothing
            Me.ApplyDefaultValue = Nothing
        End Sub

#End Region

#Region "MigrationAction"
        ''' <summary>
        ''' The schema migration actions.
        ''' </summary>
        ''' <remarks></remarks>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum MigrationAction
            ''' <summary>
            ''' Add is the first member and therefore 0, the default value of an uninitialised
            ''' MigrationAction.
            ''' </summary>
            Add
            Delete
            Rename
            Change
            ''' <summary>
            ''' None is 4; ChangeHappend treats every other value as a change.
            ''' </summary>
            None
        End Enum
#End Region


    End Class


End Namespace
