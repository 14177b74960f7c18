' Holds helper types and a cache used by MigrationUtils. A Hashtable, built on first use, maps
' each currently linked table's code name to its table name, taken from the schema manager.
' WebConfigTags stores tag descriptions as parallel lists that are read back by index.
' PositionInfo records a start position, an end position and a region flag, and its comparer
' orders these from the highest start position down.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports GalvaVik.Designer

Namespace Designer
    Partial Friend Class MigrationUtils


#Region "Public Methods"

        ''' <summary>
        ''' Fills DataAccessClassNames only once, mapping each linked table's code name to its table
        ''' name. Later calls return at once because the table is already non-null. Hashtable.Add
        ''' throws ArgumentException if two linked definitions share a code name.
        ''' </summary>
        Private Sub BuildDataAccessClassNamesHashtable()
            If Not IsNothing(DataAccessClassNames) Then
                Return
            End If
            DataAccessClassNames = New Hashtable()

            ' The False argument is passed unchanged to GetCurrentlyLinkedTableDefinitions. An
            ' empty list leaves an empty but non-null table, so the table is not rebuilt on later
            ' calls.
            Dim linkedTableDefinitions As List(Of SchemaManagement.XmlTableDefinition) = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            For Each linkedTableDefinition As SchemaManagement.XmlTableDefinition In linkedTableDefinitions
                DataAccessClassNames.Add(linkedTableDefinition.TableCodeName, linkedTableDefinition.TableName)
            Next
        End Sub
        ''' <summary>
        ''' Four parallel lists are indexed together: Add appends one entry to each, so index i in
        ''' every property refers to the same tag, and Count is read from the tag-name list.
        ''' </summary>
        Private Class WebConfigTags
            Private _tagNames As List(Of String)
            Private _nameAttributes As List(Of String)
            Private _insertAfterTag As List(Of String)
            Private _insertBeforeTag As List(Of String)
            Public Sub New()
                _tagNames = New List(Of String)
                _nameAttributes = New List(Of String)
                _insertAfterTag = New List(Of String)
                _insertBeforeTag = New List(Of String)
            End Sub
            Public Sub Add(ByVal tagName As String, ByVal nameAttribute As String, ByVal beforeTag As String, ByVal afterTag As String)
                _tagNames.Add(tagName)
                _nameAttributes.Add(nameAttribute)
                _insertAfterTag.Add(afterTag)
                _insertBeforeTag.Add(beforeTag)
            End Sub
            Default Public ReadOnly Property TagName(ByVal index As Integer) As String
                Get
                    Return _tagNames.Item(index)
                End Get
            End Property
            Public ReadOnly Property NameAttribute(ByVal index As Integer) As String
                Get
                    Return _nameAttributes.Item(index)
                End Get
            End Property
            Public ReadOnly Property Count() As Integer
                Get
                    Return _tagNames.Count
                End Get
            End Property
            Public ReadOnly Property InsertBeforeTag(ByVal index As Integer) As String
                Get
                    Return _insertBeforeTag.Item(index)
                End Get
            End Property
            Public ReadOnly Property InsertAfterTag(ByVal index As Integer) As String
                Get
                    Return _insertAfterTag.Item(index)
                End Get
            End Property
        End Class
        Friend Class PositionInfo
            Friend StartPos As Integer
            Friend EndPos As Integer
            Friend IsRegion As Boolean
        End Class
        ''' <summary>
        ''' Sorts PositionInfo entries by descending StartPos: for x at 10 and y at 30 it returns
        ''' 20, which places x after y. Both arguments must be PositionInfo, otherwise CType throws.
        ''' </summary>
        Friend Class PositionInfoComparer
            Implements System.Collections.IComparer
            Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim f1 As PositionInfo = CType(x, PositionInfo)
                Dim f2 As PositionInfo = CType(y, PositionInfo)
                Return f2.StartPos - f1.StartPos
            End Function
        End Class

#End Region

    End Class
End Namespace
