' Bundles a foreign key with the parent context it links a record panel to, and works out which
' key name to use. Each constructor fills one form of parent context: a parent RecordInfo with an
' alias, a parent ComponentAttributeGroup, or a parent control name with an alias.
' FinalForeignKeyName then derives the name from TableAliasName and FK.
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Definition
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Class RecordPanelForeignKey
    Friend ReadOnly Property FinalForeignKeyName() As String
        Get
            ' Whitespace-only aliases count as blank because of Trim. An alias on a VIRTUAL child
            ' table is ignored. FK must be set before this is read, since FK.ChildTable is
            ' dereferenced whenever the alias is non-blank.
            If TableAliasName IsNot Nothing AndAlso TableAliasName.Trim() <> "" AndAlso _
                Me.FK.ChildTable.Type <> TABLETYPES.VIRTUAL Then
                ' Only this branch builds a new name, from the alias and FK.Name together; the
                ' Else branch returns the key's own name unchanged.
                Return XmlTableDefinition.GenerateNamedQueryFkName(TableAliasName, Me.FK.Name)

            Else
                Return Me.FK.Name
            End If
        End Get
    End Property

    Private _TableAliasName As String

    Friend Property TableAliasName() As String
        Get
            Return _TableAliasName
        End Get
        Set(ByVal value As String)
            _TableAliasName = value
        End Set
    End Property

    Private _fk As GalvaVik.Designer.SchemaManagement.ForeignKey
    Friend ReadOnly Property FK() As GalvaVik.Designer.SchemaManagement.ForeignKey
        Get
            Return _fk
        End Get
    End Property
    Friend Sub SetFK(ByVal fk As GalvaVik.Designer.SchemaManagement.ForeignKey, ByVal isParentCHildRelationship As Boolean)

    End Sub
    Private _isParentChildRelationship As Boolean
    ''' <summary>
    ''' Fixed by the constructor and never changed afterwards.
    ''' </summary>
    Friend ReadOnly Property IsParentChildRelationship() As Boolean
        Get
            Return _isParentChildRelationship
        End Get
    End Property

    Private _parentPanelRecordInfo As RecordInfo
    Friend Property ParentPanelRecordInfo() As RecordInfo
        Get
            Return _parentPanelRecordInfo
        End Get
        Set(ByVal value As RecordInfo)
            _parentPanelRecordInfo = value
        End Set
    End Property

    Private _parentRecordControl As ComponentAttributeGroup
    Friend Property ParentRecordControl() As ComponentAttributeGroup
        Get
            Return _parentRecordControl
        End Get
        Set(ByVal value As ComponentAttributeGroup)
            _parentRecordControl = value
        End Set
    End Property

    Private _parentControlName As String
    Friend ReadOnly Property ParentControlName() As String
        Get
            Return _parentControlName
        End Get
    End Property

    ''' <summary>
    ''' Sets the alias and parent RecordInfo; ParentRecordControl and ParentControlName stay
    ''' Nothing.
    ''' </summary>
    Friend Sub New(ByVal tableAliasName As String, ByVal parentPanelRI As RecordInfo, ByVal fk As GalvaVik.Designer.SchemaManagement.ForeignKey, ByVal isParentChildRelationship As Boolean)
        Me.TableAliasName = tableAliasName
        Me.ParentPanelRecordInfo = parentPanelRI
        _fk = fk
        _isParentChildRelationship = isParentChildRelationship
    End Sub
    ''' <summary>
    ''' No alias is set here, so FinalForeignKeyName always returns FK.Name for objects built this
    ''' way.
    ''' </summary>
    Friend Sub New(ByVal parentRC As ComponentAttributeGroup, ByVal fk As GalvaVik.Designer.SchemaManagement.ForeignKey, _
        ByVal isParentChildRelationship As Boolean)
        Me.ParentRecordControl = parentRC
        _fk = fk
        _isParentChildRelationship = isParentChildRelationship
    End Sub
    ''' <summary>
    ''' Sets the alias and parent control name; ParentPanelRecordInfo and ParentRecordControl stay
    ''' Nothing.
    ''' </summary>
    Friend Sub New(ByVal tableAliasName As String, ByVal fk As GalvaVik.Designer.SchemaManagement.ForeignKey, ByVal isParentChildRelationship As Boolean, ByVal parentControlName As String)
        Me.TableAliasName = tableAliasName
        _parentControlName = parentControlName
        _fk = fk
        _isParentChildRelationship = isParentChildRelationship
    End Sub

End Class
End Namespace
