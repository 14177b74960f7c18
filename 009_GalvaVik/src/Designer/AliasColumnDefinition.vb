' Extends the schema column definition with a free-form alias name and offers two ways to build
' one: from an internal name and its table definition, or by copying every setting of an existing
' column definition. Neither path sets the alias, so it stays Nothing until a caller assigns it
' after construction.
Namespace Designer

Friend Class AliasColumnDefinition
    Inherits SchemaManagement.ColumnDefinition

    ''' <summary>
    ''' Plain read/write wrapper over the backing field, with no validation or change notification.
    ''' </summary>
    Friend Property AliasName() As String
        Get
            Return _aliasName
        End Get
        Set(ByVal Value As String)
            _aliasName = Value
        End Set
    End Property
    Private _aliasName As String

    ''' <summary>
    ''' Delegates entirely to the base constructor, which receives only the name and owning table.
    ''' </summary>
    Friend Sub New(ByVal InternalName As String, ByVal tableDefinition As SchemaManagement.XmlTableDefinition)
        MyBase.New(InternalName, tableDefinition)
    End Sub

    ''' <summary>
    ''' The existingColDef argument must not be Nothing, since its members are read while building
    ''' the base call.
    ''' </summary>
    Friend Sub New(ByVal existingColDef As SchemaManagement.ColumnDefinition)
        ' Arguments are matched by position, so this order must track the base constructor's
        ' parameter list exactly; neighbouring arguments of the same type would be swapped
        ' silently rather than rejected.
        MyBase.New( _
            existingColDef.InternalName, _
            existingColDef.DisplayName, _
            existingColDef.DefaultUiName, _
            existingColDef.Type, _
            existingColDef.DatabaseType, _
            existingColDef.LengthSet, _
            existingColDef.DefaultValue, _
            existingColDef.DBDefaultValue, _
            existingColDef.Constraint, _
            existingColDef.Index, _
            existingColDef.Unique, _
            existingColDef.ColumnFunction, _
            existingColDef.Format, _
            existingColDef.DBFormat, _
            existingColDef.PrimaryKey, _
            existingColDef.Permanent, _
            existingColDef.ComputedInDataBase, _
            existingColDef.Identity, _
            existingColDef.ReadOnlyColumn, _
            existingColDef.Required, _
            existingColDef.NotNull, _
            existingColDef.CaseSensitive, _
            existingColDef.Collation, _
            existingColDef.FullText, _
            existingColDef.VisibleWidth, _
            existingColDef.TableAliasName, _
            existingColDef.TableClassName, _
            existingColDef.VirtualPrimayKey, _
            existingColDef.TableDef, _
            existingColDef.ApplyInitializeReadingRecord, _
            existingColDef.ApplyInitializeInsertingRecord, _
            existingColDef.ApplyInitializeUpdatingRecord, _
            existingColDef.ApplyValidateInsertingRecord, _
            existingColDef.ApplyValidateUpdatingRecord, _
            existingColDef.InitializeReadingRecordFormula, _
            existingColDef.InitializeInsertingRecordFormula, _
            existingColDef.InitializeUpdatingRecordFormula, _
            existingColDef.ValidateInsertingRecordFormula, _
            existingColDef.ValidateUpdatingRecordFormula, _
            existingColDef.ExcludeFromPage, _
            existingColDef.ApplyLabelText, _
            existingColDef.ApplyDefaultValue, _
            existingColDef.ApplyDFKA _
           )
    End Sub

End Class

End Namespace
