Namespace Data

''' <summary>
''' Abstract base class for a table's primary key or a foreign key.
''' </summary>
<Serializable()> _
Public MustInherit Class BaseKey
#Region "Member Variables, State and Enums"

    Private _IsReadOnly As Boolean = False
    Private _Name As String
    Private _DisplayName As String
    Private _TableDefinition As TableDefinition
    Private _Columns As ColumnList

    ''' <summary>
    ''' The different types of keys.
    ''' </summary>
    <Serializable()> _
    Public Enum KeyTypes
        PrimaryKey
        ForeignKey
    End Enum

#End Region ' Member Variables, State and Enums

#Region "Properties"

    ' IsReadOnly

    ''' <summary>
    ''' Specifies whether this object has been placed in a read-only state. If true,
    ''' the object's properties cannot be modified. This is initially False.
    ''' </summary>
    Public Property IsReadOnly() As Boolean
        Get
            Return _IsReadOnly
        End Get
        Set(ByVal value As Boolean)
            _IsReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the IsReadOnly state. This method is
    ''' protected and should only be called from public methods which
    ''' do other argument checking.
    ''' </summary>
    Protected Sub SetReadOnly(ByVal b As Boolean)
        _IsReadOnly = b
    End Sub

    ''' <summary>
    ''' The key's (or foreign key's) name.
    ''' </summary>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            If (Me.IsReadOnly = True) Then
                Throw New System.InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
            End If
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' The key's (or foreign key's) display name. This is generated from
    ''' the column names if it is not provided.
    ''' </summary>
    Public Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
        Set(ByVal value As String)
            _DisplayName = value
        End Set
    End Property
    
    ''' <summary>
    ''' The TableDefinition that this key belongs to.
    ''' </summary>
    Public Property TableDefinition() As TableDefinition
        Get
            Return _TableDefinition
        End Get
        Set(ByVal value As TableDefinition)
            If (Me.IsReadOnly = True) Then
                Throw New System.InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
            End If
            _TableDefinition = value
        End Set
    End Property

    ''' <summary>
    ''' The ColumnList that consists of this key.
    ''' </summary>
    Public ReadOnly Property Columns() As ColumnList
        Get
            Return _Columns
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this key is a composite key.
    ''' </summary>
    Public Overridable ReadOnly Property IsCompositeKey() As Boolean
        Get
            ' A key with zero or one column is not composite.
            Return Columns.Count > 1
        End Get
    End Property

#End Region ' Properties

#Region "Constructors"

    Protected Sub New(ByVal name As String, ByVal tableDef As TableDefinition)
        _Name = name
        _TableDefinition = tableDef
        ' Every key starts with an empty list, so Columns is never Nothing.
        _Columns = New ColumnList
    End Sub

#End Region ' Constructors

#Region "Public Methods"

    ''' <summary>
    ''' Returns true if this object contains the specified column.
    ''' </summary>
    Public Function Contains(ByVal columnName As String) As Boolean
        For Each col As BaseColumn In Columns
             ' A column matches on either its Name or its InternalName.
             If col.Name = columnName Or col.InternalName = columnName Then
                Return True
             End If
         Next

         Return False
    End Function

    ''' <summary>
    ''' Compares two BaseKey objects for equality. Objects are considered
    ''' equal if their are both null or their Names match.
    ''' </summary>
    Public Overloads Shared Function Equals(ByVal obj1 As BaseKey, ByVal obj2 As BaseKey) As Boolean
        If IsNothing(obj1) AndAlso IsNothing(obj2) Then
            Return True
        End If

        ' Only obj1 is Nothing here. The instance Equals below returns False when obj2 is Nothing.
        If (IsNothing(obj1) = True) Then
            Return False
        End If

        Return obj1.Equals(obj2)
    End Function

    ''' <summary>
    ''' Implements value equality for Keys. Objects are considered
    ''' equal if their are the same type and their Names match.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Try
            If IsNothing(obj) Then
                Return False
            End If

            ' obj must be this instance's type or derived from it, so a base key can match a
            ' derived key but not the reverse.
            If (Me.GetType().IsInstanceOfType(obj)) = False Then
                Return False
            End If

            Dim key As BaseKey = CType(obj, BaseKey)

            If (String.Equals(Me.Name, key.Name) = False) Then
                Return False
            End If
            ' Both Name and table must match. The hash uses Name alone, which still gives equal
            ' keys equal hashes.
            If (TableDefinition.Equals(Me.TableDefinition, key.TableDefinition) = False) Then
                Return False
            End If

            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a unique hash code based on the Name.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Try
            ' A Nothing Name throws here and is caught, so every such key hashes to -1.
            Return Me.Name.GetHashCode
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Subclasses can override this to convert values of this key to string
    ''' for transport/debugging. Default implementation uses KeyValue.ToDisplayString().
    ''' </summary>
    ''' <param name="val"></param>
    Public Overridable Function ToDisplayString(ByVal val As KeyValue) As String
        Return val.ToDisplayString()
    End Function

    ''' <summary>
    ''' Returns true if val is a valid for this key
    ''' </summary>
    Public MustOverride Function IsValidValue(ByVal val As KeyValue) As Boolean

#End Region ' Public Methods

#Region "Protected Methods"

    Protected Sub AddColumn(ByVal column As BaseColumn)
        _Columns.Add(column)

        ' The display name is rebuilt on every added column, so a DisplayName set before the last
        ' AddColumn is overwritten.
        UpdateDisplayName()
    End Sub

#End Region ' Protected Methods

#Region "Private Methods"

    ''' <summary>
    ''' This generates a default display name based on the column's names.
    ''' </summary>
    Private Sub UpdateDisplayName()
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim col As BaseColumn = Nothing
                      
        ' col is declared outside the loop so that it still holds the last column afterwards, for
        ' use in the prefix.
        For Each col In _Columns
            If (sb.Length > 0) Then
                sb.Append(",")
            End If

            sb.Append(col.InternalName)
        Next

        ' Inserting the space first and then the prefix at position 0 puts the prefix before the
        ' space, giving "prefix columns".
        sb.Insert(0, " ")
        ' Uses the last column's alias with its final character dropped as the prefix. For
        ' example, an alias "OrdX" with columns "Id" and "Code" gives "Ord Id,Code".
        sb.Insert(0, col.PhysicalTableAlias.Substring(0, col.PhysicalTableAlias.Length - 1))

        DisplayName = sb.ToString()
    End Sub

#End Region ' Private Methods

End Class

End Namespace
