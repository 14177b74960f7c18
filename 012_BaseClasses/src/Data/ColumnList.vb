Namespace Data

    ''' <summary>
    ''' ArrayList that accepts only BaseColumn instances through Add and Insert, and rejects an
    ''' element already present as judged by Contains. The checks live only in Add and Insert, so
    ''' elements that arrive any other way are not checked.
    ''' </summary>
    <System.SerializableAttribute> _
    Public Class ColumnList : Inherits ArrayList

#Region "Constructors"
        ''' <summary>
        ''' Constructs a <c>ColumnList</c> with the default initial size.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Constructs a <c>ColumnList</c> with the specified capacity.
        ''' </summary>
        ''' <param name="capacity">The <see cref="System.Int32">Integer </see> specifying the capacity of the new <c>ColumnList</c>.</param>
        Public Sub New(ByVal capacity As Integer)
            MyBase.New(capacity)
        End Sub

        ''' <summary>
        ''' Constructs a <c>ColumnList</c> with the same elements as the collection.
        ''' </summary>
        ''' <param name="c">The <see cref="System.Collections.ICollection">ICollection </see> whose elements will be <see cref="System.Collections.ICollection.CopyTo(System.Array, Integer)">copied</see> to the new <c>ColumnList</c>.</param>
        Public Sub New(ByVal c As ICollection)
            MyBase.New(c)
        End Sub
#End Region

#Region "Methods that wrap methods in the parent class"

        ''' <summary>
        ''' Adds an object to the end of the <c>ColumnList</c>.
        ''' </summary>
        ''' <param name="value">The object to be added to the end of the <c>ColumnList</c>. The value can not be empty.</param>
        ''' <param name="ignoreException">Don't throw exceptions, just return -1.</param>
        ''' <returns>The index at which the value has been added.</returns>
        Public Overloads Function Add(ByVal value As Object, ByVal ignoreException As Boolean) As Integer
            ' Both checks run before anything is stored, so a rejected value leaves the list
            ' unchanged. With ignoreException, -1 signals rejection, which is never a valid index.
            If Not (TypeOf value Is BaseColumn) Then
                If ignoreException Then Return -1
                Throw New ArgumentOutOfRangeException("value", value, "Object is not a BaseColumn")
            End If
            ' Contains scans the whole list. Each Add therefore costs O(n), and building a list of
            ' n columns costs O(n²).
            If Contains(value) Then
                If ignoreException Then Return -1
                Throw New InvalidOperationException("The list already contains the specified object")
            End If
            Return MyBase.Add(value)
        End Function

        ''' <summary>
        ''' Same checks as the overload above, but this one always throws on rejection.
        ''' </summary>
        Public Overrides Function Add(ByVal value As Object) As Integer
            If Not (TypeOf value Is BaseColumn) Then
                Throw New ArgumentOutOfRangeException("value", value, "Object is not a BaseColumn")
            End If
            If Contains(value) Then
                Throw New InvalidOperationException("The list already contains the specified object")
            End If
            Return MyBase.Add(value)
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            If Not (TypeOf value Is BaseColumn) Then
                Throw New ArgumentOutOfRangeException("value", value, "Object is not a BaseColumn")
            End If
            If Contains(value) Then
                Throw New InvalidOperationException("The list already contains the specified object")
            End If
            MyBase.Insert(index, value)
        End Sub


        ''' <summary>
        ''' Inserts the value into this <c>ColumnList</c> at the specified index.
        ''' </summary>
        ''' <param name="index">The zero-based index where the value should be inserted.</param>
        ''' <param name="value">The value to insert into the <c>ColumnList</c>.  The value can not be empty.</param>
        ''' <param name="ignoreException">Don't throw exceptions, just don't add the value</param>
        Public Overloads Sub Insert(ByVal index As Integer, ByVal value As Object, ByVal ignoreException As Boolean)
            ' With ignoreException a rejected value is dropped silently, and the caller gets no
            ' signal whether it was inserted.
            If Not (TypeOf value Is BaseColumn) Then
                If ignoreException Then Return
                Throw New ArgumentOutOfRangeException("value", value, "Object is not a BaseColumn")
            End If
            If Contains(value) Then
                If ignoreException Then Return
                Throw New InvalidOperationException("The list already contains the specified object")
            End If
            MyBase.Insert(index, value)
        End Sub

        Public Overloads Shared Function FixedSize(ByVal al As ColumnList) As ColumnList
            If al.IsFixedSize Then
                Return al
            End If
            Return al
        End Function

        Public Overloads Shared Function [ReadOnly](ByVal al As ColumnList) As ColumnList
            If al.IsReadOnly Then
                Return al
            End If
            Return al
        End Function

        Public Overloads Shared Function Synchronized(ByVal al As ColumnList) As ColumnList
            If al.IsSynchronized Then
                Return al
            End If
            Return al
        End Function
#End Region

        
        ''' <summary>
        ''' Gets the BaseColumn with the specified name.
        ''' </summary>
        ''' <param name="name">The name of the column. Will try to match to the CodeName first.</param>
        Public Function GetByCodeName(ByVal name As String) As BaseColumn
            ' Len treats Nothing as length 0, so a Nothing or empty name returns Nothing without
            ' scanning. The first column whose CodeName matches, ignoring case, wins.
            If Len(name) < 1 Then Return Nothing
            Dim var As BaseColumn
            For Each var In Me
                If Utils.StringUtils.InvariantLCase(var.CodeName) = Utils.StringUtils.InvariantLCase(name) Then Return CType(var, BaseColumn)
            Next var
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the first BaseColumn with the specified name.
        ''' </summary>
        ''' <param name="name">The name of the column. Will try to match the following, in order:  CodeName, UniqueName, InternalName, Name </param>
        ''' <returns>Returns a column, or Nothing</returns>
        Public Function GetByAnyName(ByVal name As String) As BaseColumn
            If Len(name) < 1 Then Return Nothing
            Dim var As BaseColumn = Nothing
            'Trap invalid bracketed names.  
            If IsNothing(var) AndAlso name.Length > 2 Then
                If (name.StartsWith("'", StringComparison.InvariantCulture) AndAlso name.EndsWith("'", StringComparison.InvariantCulture)) OrElse _
                (name.StartsWith("""", StringComparison.InvariantCulture) AndAlso name.EndsWith("""", StringComparison.InvariantCulture)) Then

                    Dim newName As String = name.Substring(1, name.Length - 2)
                    var = GetByName(newName)
                End If

            End If
            ' UniqueName is tried before InternalName and Name. So when one column's UniqueName
            ' equals another column's Name, the first column wins.
            If IsNothing(var) Then
                var = GetByUniqueName(name)
            End If
            If IsNothing(var) Then
                var = GetByInternalName(name)
            End If
            If IsNothing(var) Then
                var = GetByName(name)
            End If
            ' The column number is the last resort: a column whose name is "3" is returned ahead
            ' of the column numbered 3. Negative numbers are never looked up.
            Dim number As Short
            If IsNothing(var) AndAlso IsNumeric(name) AndAlso Short.TryParse(name, number) AndAlso number >= 0 Then
                var = GetByNumber(number)
            End If
            Return var
        End Function

        ''' <summary>
        ''' Gets the BaseColumn with the specified name.
        ''' </summary>
        ''' <param name="name">The name of the column. Will match to the Name.</param>
        Public Function GetByName(ByVal name As String) As BaseColumn
            ' Lower-casing the argument once keeps that work out of the loop. Only Name is
            ' compared here, not CodeName or the other names.
            name = Utils.StringUtils.InvariantLCase(name)
            Dim var As BaseColumn
            For Each var In Me
                If Utils.StringUtils.InvariantLCase(var.Name) = name Then Return CType(var, BaseColumn)
            Next var
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the BaseColumn with the specified name.
        ''' </summary>
        ''' <param name="internalName">The internalName of the column. Ignores case.</param>
        Public Function GetByInternalName(ByVal internalName As String) As BaseColumn
            Dim var As BaseColumn
            For Each var In Me
                ' Invariant culture keeps matching the same under every server locale. The first
                ' match is returned.
                If String.Compare(var.InternalName, internalName, StringComparison.InvariantCultureIgnoreCase) = 0 Then Return CType(var, BaseColumn)
            Next var
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the BaseColumn with the specified name.
        ''' </summary>
        ''' <param name="uniqueName">The unique name of the column. Ignores case.</param>
        Public Function GetByUniqueName(ByVal uniqueName As String) As BaseColumn
            Dim var As BaseColumn
            For Each var In Me
                If String.Compare(var.UniqueName, uniqueName, StringComparison.InvariantCultureIgnoreCase) = 0 Then Return CType(var, BaseColumn)
            Next var
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the BaseColumn with the specified number.
        ''' </summary>
        ''' <param name="number">The number of the column.</param>
        Public Function GetByNumber(ByVal number As Short) As BaseColumn
            Dim var As BaseColumn
            For Each var In Me
                ' Returns the first column with that number. Numbers are not checked for
                ' uniqueness in this list.
                If var.Number = number Then Return CType(var, BaseColumn)
            Next var
            Return Nothing
        End Function


        ''' <summary>
        ''' Gets the BaseColumns of the specified <see cref="BaseColumn.ColumnTypes">ColumnType</see>.
        ''' </summary>
        ''' <param name="columnType">The <see cref="BaseColumn.ColumnTypes">ColumnType</see>.</param>
        Public Function GetByColumnType(ByVal columnType As BaseColumn.ColumnTypes) As ColumnList

            ' Always returns a new list, which is empty when nothing matches.
            Dim v As New ColumnList
            Dim bh As BaseColumn

            For Each bh In Me
                If bh.ColumnType = columnType Then v.Add(bh)
            Next
            Return v


        End Function


        Public Function GetByType(ByVal theType As Type) As ColumnList
            Dim v As New ColumnList
            Dim bh As BaseColumn

            For Each bh In Me
                ' Exact runtime type only: a column whose type derives from theType is not
                ' included.
                If bh.GetType().Equals(theType) Then v.Add(bh)
            Next
            Return v

        End Function

        ''' <summary>
        ''' Within a group, columns keep this list's order. The order of the groups comes from
        ''' Hashtable enumeration and is not defined, so check each group's ColumnType rather than
        ''' relying on its index.
        ''' </summary>
        Public Function SplitByColumnType() As ColumnList()
            Dim htByColumnType As New Hashtable()
            Dim varBase As BaseColumn
            For Each varBase In Me
                Dim columnType As BaseClasses.Data.BaseColumn.ColumnTypes = varBase.ColumnType
                Dim al As ColumnList = CType(htByColumnType(columnType), ColumnList)
                If IsNothing(al) Then
                    al = New ColumnList
                    htByColumnType(columnType) = al
                End If
                al.Add(varBase)
            Next varBase

            ' Count - 1 sizes the array exactly. For three distinct kinds the bounds are 0 to 2,
            ' and for an empty list the bound is -1, giving a zero-length array.
            Dim colAl(htByColumnType.Count - 1) As ColumnList
            htByColumnType.Values.CopyTo(colAl, 0)
            Return colAl
        End Function

        Public Function SplitByColumnValueType() As ColumnList()
            Dim htByColumnValueType As New Hashtable()
            Dim varBase As BaseColumn
            For Each varBase In Me
                Dim dataType As TypeCode = varBase.ColumnValueType
                Dim al As ColumnList = CType(htByColumnValueType(dataType), ColumnList)
                If IsNothing(al) Then
                    al = New ColumnList
                    htByColumnValueType(dataType) = al
                End If
                al.Add(varBase)
            Next varBase

            Dim colAl(htByColumnValueType.Count - 1) As ColumnList
            htByColumnValueType.Values.CopyTo(colAl, 0)
            Return colAl
        End Function

        Public Function SplitByDbDataType() As ColumnList()
            Dim htByDbDataTypes As New Hashtable()
            Dim varBase As BaseColumn
            For Each varBase In Me
                Dim dataType As System.Data.DbType = varBase.DbDataType
                Dim al As ColumnList = CType(htByDbDataTypes(dataType), ColumnList)
                If IsNothing(al) Then
                    al = New ColumnList
                    htByDbDataTypes(dataType) = al
                End If
                al.Add(varBase)
            Next varBase

            Dim colAl(htByDbDataTypes.Count - 1) As ColumnList
            htByDbDataTypes.Values.CopyTo(colAl, 0)
            Return colAl
        End Function

        ''' <summary>
        ''' Every column needs a PhysicalTableAlias that is not Nothing, since Hashtable rejects a
        ''' Nothing key. Keys compare case-sensitively, so "T1" and "t1" form separate groups.
        ''' </summary>
        Public Function SplitByPhysicalTableAlias() As ColumnList()
            Dim htByPhysicalTableNames As New Hashtable()
            Dim varBase As BaseColumn
            For Each varBase In Me
                Dim tableName As String = varBase.PhysicalTableAlias
                Dim al As ColumnList = CType(htByPhysicalTableNames(tableName), ColumnList)
                If IsNothing(al) Then
                    al = New ColumnList
                    htByPhysicalTableNames(tableName) = al
                End If
                al.Add(varBase)
            Next varBase

            Dim colAl(htByPhysicalTableNames.Count - 1) As ColumnList
            htByPhysicalTableNames.Values.CopyTo(colAl, 0)
            Return colAl
        End Function
        ''' <summary>
        ''' Returns this list as an array of BaseColumns.
        ''' </summary>
        Public Function ToColumnArray() As BaseColumn()
            ' ToArray with GetType(BaseColumn) builds a typed array, so this cast holds only while
            ' every element is a BaseColumn.
            Return CType(MyBase.ToArray(GetType(BaseColumn)), BaseColumn())
        End Function


        ''' <summary>
        ''' False for an empty list. The scan stops at the first primary key column.
        ''' </summary>
        Public Function HasPrimaryKey() As Boolean
  
            Dim ebr As BaseColumn
            For Each ebr In Me
                If ebr.IsPrimaryKeyElement Then
                    Return True
                End If

            Next

            Return False
        End Function


     
    End Class

End Namespace
