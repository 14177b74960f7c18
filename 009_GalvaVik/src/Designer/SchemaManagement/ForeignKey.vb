' Describes a foreign key by its name, parent table and owner, kind, and a list of
' ForeignKeyColumn entries. The child table is either linked as an XmlTableDefinition or, when
' none is linked, kept only by name. ColumnsEqual compares two keys' column lists without regard
' to their order.
Namespace Designer.SchemaManagement
Friend Class ForeignKey

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
    Public Enum ForeignKeyType
        Explicit = 0
        Implicit = 1
    End Enum


    ''' <summary>
    ''' Leaves ChildTable unset, so ChildTableName returns whatever name is assigned to it later.
    ''' </summary>
    Sub New(ByVal name As String, ByVal parentTable As String, ByVal parentTableOwner As String, ByVal type As ForeignKeyType)
        Me.Name = name
        Me.ChildTable = Nothing
        Me.ParentTable = parentTable
        Me.ParentTableOwner = parentTableOwner
        Me.Type = type
    End Sub
    Sub New(ByVal name As String, ByVal childTable As XmlTableDefinition, ByVal parentTable As String, ByVal parentTableOwner As String, ByVal type As ForeignKeyType)
        Me.Name = name
        Me.ChildTable = childTable
        Me.ParentTable = parentTable
        Me.ParentTableOwner = parentTableOwner
        Me.Type = type
    End Sub


    Friend Property Name() As String
    Friend Property ChildTable() As XmlTableDefinition

    ''' <summary>
    ''' While a child table is linked, reads return its TableName and writes are silently dropped.
    ''' Only an unlinked key stores a name of its own.
    ''' </summary>
    Friend Property ChildTableName() As String
        Get
            If Me.ChildTable IsNot Nothing Then
                Return Me.ChildTable.TableName
            End If
            Return _ChildTableName
        End Get
        Set(ByVal value As String)
            If Me.ChildTable Is Nothing Then
                _ChildTableName = value
            End If
        End Set
    End Property
    Private _ChildTableName As String

    Friend Property ParentTableOwner() As String
    Friend Property ParentTable() As String
    Friend Property Type() As ForeignKeyType
    ''' <summary>
    ''' Starts empty with room for four items, and is filled through AddColumn.
    ''' </summary>
    Friend Property Columns() As ArrayList = New ArrayList(4)


    Friend Sub AddColumn(ByVal fkCol As ForeignKeyColumn)
        Columns.Add(fkCol)
    End Sub


    ''' <summary>
    ''' A null argument or differing column counts gives False at once. Otherwise each column must
    ''' find an Equals match in the other key, checked in both directions.
    ''' </summary>
    Friend Function ColumnsEqual(ByVal compareTo As ForeignKey) As Boolean
        If compareTo Is Nothing OrElse Me.Columns.Count <> compareTo.Columns.Count Then Return False

        Dim foundMatch As Boolean
        ' 2 loops because not guaranteed same order
        For Each fkColA As ForeignKeyColumn In Me.Columns
            foundMatch = False
            For Each fkColB As ForeignKeyColumn In compareTo.Columns
                If fkColB.Equals(fkColA) Then
                    foundMatch = True
                    Exit For
                End If
            Next
            If foundMatch = False Then Return False
        Next
        ' Second pass: every column of compareTo must also appear in this key.
        For Each fkColB As ForeignKeyColumn In compareTo.Columns
            foundMatch = False
            For Each fkColA As ForeignKeyColumn In Me.Columns
                If fkColB.Equals(fkColA) Then
                    foundMatch = True
                    Exit For
                End If
            Next
            If foundMatch = False Then Return False
        Next
        Return True
    End Function

End Class
End Namespace
