' Pairs a foreign key column with the parent column it refers to, together with optional key
' information. The constructor sets only the two columns, and FKInfo stays Nothing until it is
' assigned through its property. Each member is a plain read/write property over one field, so the
' pair enforces no rule between its columns.
Imports GalvaVik.DesignerUI.TableProperties.LookupPropertiesUtils
Imports GalvaVik.DesignerUI.TableProperties.TabUtils
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
    Friend Class VFKtoPKPair
#Region "Members"
        Private _vfk As ColumnDefinition
        Private _pk As ColumnDefinition
        Private _keyInfo As FKInfo
#End Region

#Region "Constructor"
        Friend Sub New(ByVal ForeignKey As ColumnDefinition, ByVal PrimaryKey As ColumnDefinition)
            _vfk = ForeignKey
            _pk = PrimaryKey
        End Sub
#End Region

#Region "Public Properties"
        Friend Property ForeignKeyColumn() As ColumnDefinition
            Get
                Return _vfk
            End Get
            Set(ByVal Value As ColumnDefinition)
                _vfk = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the same column that was passed to the constructor as PrimaryKey.
        ''' </summary>
        Friend Property ParentFieldColumn() As ColumnDefinition
            Get
                Return _pk
            End Get
            Set(ByVal Value As ColumnDefinition)
                _pk = Value
            End Set
        End Property

        Friend Property FKInfo() As FKInfo
            Get
                Return _keyInfo
            End Get
            Set(ByVal Value As FKInfo)
                _keyInfo = Value
            End Set
        End Property
#End Region

    End Class
End Namespace
