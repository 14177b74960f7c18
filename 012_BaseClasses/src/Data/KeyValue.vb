Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Collections
Imports System.Xml
Imports System.IO
Imports System.Text

Namespace Data

    ''' <summary>
    '''  The KeyValue represents a single key.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <Serializable()> Public Class KeyValue

        ' Constants for the XmlString the KeyValue can be represented as
        Private Const ColumnValueElementName As String = "cv"
        Private Const ColumnElementName As String = "c"
        Private Const ValueElementName As String = "v"

        Public Const COLUMN_ID_NAME As String = "id"

        Public Sub New()
            MyBase.New()
        End Sub

        <Obsolete("This member will be removed from future versions. Use the default constructor and the AddElements methods instead.")> _
        Public Sub New(ByVal pk As Data.PrimaryKey, ByVal r As IRecord)
            Me.New()
            AddElements(pk, r)

            ' Both obsolete constructors reject a key whose values are all null, or that has no
            ' elements at all, instead of returning an empty key.
            If Me.IsNull Then
                Throw New ArgumentException(Nothing, "r")
            End If
        End Sub

        <Obsolete("This member will be removed from future versions. Use the default constructor and the AddElements methods instead.")> _
        Public Sub New(ByVal fk As ForeignKey, ByVal r As IRecord)
            Me.New()
            AddElements(fk, r)

            If Me.IsNull Then
                Throw New ArgumentException(Nothing, "r")
            End If
        End Sub

        ''' <summary>
        ''' Given a child FK and a parent record, generates the parent PK for that relationship.
        ''' </summary>
        ''' <param name="childKey"></param>
        ''' <param name="parentRecord"></param>
        ''' <returns>KeyValue</returns>
        ''' <remarks></remarks>
        Public Shared Function CreateParentKeyValueFromChildKey(ByVal childKey As ForeignKey, ByVal parentRecord As IRecord) As KeyValue
            ' Returns Nothing rather than throwing when the parent is missing or not yet created,
            ' or gives only null values. An all-null key cannot identify a parent.
            If IsNothing(parentRecord) OrElse (parentRecord.IsCreated = False) Then
                Return Nothing
            End If

            Dim result As New KeyValue
            result.AddElementsFromChildKey(childKey, parentRecord)

            If result.IsNull Then
                Return Nothing
            Else
                Return result
            End If
        End Function

        ''' <summary>
        ''' Adds a key element to the list.
        ''' </summary>
        ''' <param name="columnName">Name of the key element to add (either given or internal name depending on how this is used.</param>
        ''' <param name="columnValue">Value of the element to add.</param>
        ''' <remarks>If the columnName is already present, the element is not added.</remarks>
        Public Sub AddElement(ByVal columnName As String, ByVal columnValue As String)
            ' Duplicate names are ignored, so the first value added for a column wins. Names and
            ' values live in two parallel lists, and index i of one always matches index i of the
            ' other. ColumnName, ColumnValue and ToXmlString rely on that.
            If Not _columnNames.Contains(columnName) Then
                _columnNames.Add(columnName)
                _columnValues.Add(columnValue)
                ' Any added element changes the XML form, so the cached string is dropped and
                ' rebuilt on the next ToXmlString call.
                _xmlStringCache = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Adds an element to the key given the column and its value.
        ''' </summary>
        Public Sub AddElement(ByVal c As Data.BaseColumn, ByVal cv As ColumnValue)
            If IsNothing(c) Then
                Throw New ArgumentNullException("c")
            End If
            If IsNothing(cv) Then
                Throw New ArgumentNullException(ColumnValueElementName)
            End If

            Dim columnName As String
            'We ask the column (internal or virtual) for the appropriate unique name.
            If c.TableDefinition.TableType = TableDefinition.TableTypes.Virtual Then
                columnName = c.UniqueName
            Else
                columnName = c.InternalName
            End If

            ' The value is stored as the column's formatted text. GetColumnValue turns it back
            ' with the column's ParseValue.
            Dim strValue As String = c.FormatValue(cv)
            Me.AddElement(columnName, strValue)
        End Sub

        ''' <summary>
        ''' Adds a key element corresponding to each column in the given primary key.
        ''' If bIsUseInternalValues is true, this function gets the value from the 
        ''' record's internal column values.
        ''' </summary>
        ''' <param name="k"></param>
        ''' <param name="r"></param>
        ''' <remarks></remarks>
        Public Sub AddElements(ByVal k As PrimaryKey, ByVal r As IRecord, ByVal bIsUseInternalValues As Boolean)
            If IsNothing(k) Then
                Throw New ArgumentNullException("k")
            End If
            If IsNothing(r) Then
                Throw New ArgumentNullException("r")
            End If

            ' The table check comes before any element is added, so a mismatch leaves the key
            ' unchanged.
            If TableDefinition.Equals(k.TableDefinition, r.TableAccess.TableDefinition) = False Then
                Throw New InvalidOperationException("The specified Record and Key do not belong to the same table.")
            End If

            Dim c As BaseColumn
            Dim cv As ColumnValue

            For Each c In k.Columns
                ' Internal values are used only when the record implements ICacheableRecord.
                ' Otherwise the flag is ignored and the record's GetValue result is used.
                If bIsUseInternalValues _
                        AndAlso TypeOf r Is ICacheableRecord Then
                    Me.AddElement(c, CType(r, ICacheableRecord).GetInternalValue(c))
                Else
                    cv = r.GetValue(c)
                    Me.AddElement(c, cv)
                End If
            Next

        End Sub
        Public Sub AddElements(ByVal k As PrimaryKey, ByVal r As IRecord)
            AddElements(k, r, False)
        End Sub

        ''' <summary>
        ''' Given a record of the key's table, adds a key element for each parent column this key references,
        ''' taking the value from the corresponding key column of that record.
        ''' </summary>
        ''' <param name="k"></param>
        ''' <param name="r"></param>
        ''' <param name="bIsUseInternalValues">true if the record's internal values should be used, false if the record's values should be used.</param>
        ''' <remarks></remarks>
        Public Sub AddElements(ByVal k As ForeignKey, ByVal r As IRecord, ByVal bIsUseInternalValues As Boolean)
            If IsNothing(k) Then
                Throw New ArgumentNullException("k")
            End If
            If IsNothing(r) Then
                Throw New ArgumentNullException("r")
            End If

            If TableDefinition.Equals(k.TableDefinition, r.TableAccess.TableDefinition) = False Then
                Throw New InvalidOperationException("The specified Record and Key do not belong to the same table.")
            End If

            Dim c, cParentRef As BaseColumn

            For Each c In k.Columns
                ' Elements are named after the referenced parent columns, but the values come from
                ' this record's own foreign-key columns. The result therefore has the shape of the
                ' parent's primary key.
                cParentRef = k.GetParentColumn(c)
                If bIsUseInternalValues _
                        AndAlso TypeOf r Is ICacheableRecord Then
                    Me.AddElement(cParentRef, CType(r, ICacheableRecord).GetInternalValue(c))
                Else
                    Dim cv As ColumnValue
                    cv = r.GetValue(c)
                    Me.AddElement(cParentRef, cv)
                End If

            Next
        End Sub
        Public Sub AddElements(ByVal k As ForeignKey, ByVal r As IRecord)
            AddElements(k, r, False)
        End Sub

        ''' <summary>
        ''' Given a child FK and a parent record, adds the parent's values for the columns the key references.
        ''' </summary>
        ''' <param name="childKey"></param>
        ''' <param name="parentRecord"></param>
        ''' <remarks></remarks>
        Public Sub AddElementsFromChildKey(ByVal childKey As Data.ForeignKey, ByVal parentRecord As BaseClasses.IRecord)
            If IsNothing(childKey) Then
                Throw New ArgumentNullException("k")
            End If
            If IsNothing(parentRecord) Then
                Throw New ArgumentNullException("r")
            End If
            ' Unlike AddElements, the record must belong to the parent table, and both the element
            ' name and the value come from the parent column.
            If TableDefinition.Equals(childKey.PrimaryKeyTableDefinition, parentRecord.TableAccess.TableDefinition) = False Then
                Throw New InvalidOperationException("The specified Record does not belong to the Key's Parent table.")
            End If

            For Each c As BaseColumn In childKey.Columns
                Dim cParentRef As BaseColumn = childKey.GetParentColumn(c)
                Dim cv As ColumnValue = parentRecord.GetValue(cParentRef)

                Me.AddElement(cParentRef, cv)
            Next
        End Sub

        ''' <summary>
        ''' Gets the column value for the specified column.
        ''' </summary>
        ''' <returns>the column value for the specified column.</returns>
        ''' <remarks>This method does not check for column membership.</remarks>
        Public Function GetColumnValue(ByVal column As BaseColumn) As Data.ColumnValue
            Dim cv As Data.ColumnValue
            Dim str As String
            Dim columnName As String

            'We ask the column (internal or virtual) for the appropriate unique name.
            If column.TableDefinition.TableType = TableDefinition.TableTypes.Virtual Then
                columnName = column.UniqueName
            Else
                columnName = column.InternalName
            End If

            ' Throws if the key has no element for this column.
            str = Me.ColumnValueByName(columnName)
            cv = column.ParseValue(str)

            Return cv
        End Function

        ''' <summary>
        ''' Gets the column value, as a string, for the specified column.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>This method does not check for column membership.</remarks>
        Public Function GetColumnValueString(ByVal column As BaseColumn) As String
            Dim str As String
            Dim columnName As String

            'We ask the column (internal or virtual) for the appropriate unique name.
            If column.TableDefinition.TableType = TableDefinition.TableTypes.Virtual Then
                columnName = column.UniqueName
            Else
                columnName = column.InternalName
            End If

            str = Me.ColumnValueByName(columnName)

            Return str
        End Function

        ''' <summary>
        ''' Returns the value for the named key element.
        ''' </summary>
        ''' <param name="columnName">Name of key element to get during lookup.</param>
        ''' <returns>The value of the named key element.</returns>
        Public Function ColumnValueByName(ByVal columnName As String) As String
            If _columnNames.Contains(columnName) Then
                Return CType(_columnValues.Item(_columnNames.IndexOf(columnName)), String)
            Else
                Throw New Exception("Invalid parameter in KeyValue.ColumnValueByName()")
            End If
        End Function

        Public Function ContainsColumn(ByVal column As Data.BaseColumn) As Boolean
            Dim columnName As String

            'We ask the column (internal or virtual) for the appropriate unique name.
            If column.TableDefinition.TableType = TableDefinition.TableTypes.Virtual Then
                columnName = column.UniqueName
            Else
                columnName = column.InternalName
            End If
            Return _columnNames.Contains(columnName)
        End Function

        Public Function ContainsColumn(ByVal columnName As String) As Boolean
            Return _columnNames.Contains(columnName)
        End Function

        ''' <summary>
        ''' Returns the value for the key element of a specified index.
        ''' </summary>
        ''' <param name="columnIndex">Index of key element to get during lookup.</param>
        ''' <returns>The value of the specified element.</returns>
        Public Function ColumnValue(ByVal columnIndex As Integer) As String
            If columnIndex <= Me.Count - 1 Then
                Return CType(_columnValues.Item(columnIndex), String)
            Else
                Throw New Exception("Invalid parameter in KeyValue.ColumnValueByIndex()")
            End If
        End Function

        Public Function ColumnName(ByVal columnIndex As Integer) As String
            If columnIndex <= Me.Count - 1 Then
                Return CType(_columnNames.Item(columnIndex), String)
            Else
                Throw New Exception("Invalid parameter in KeyValue.ColumnValueByIndex()")
            End If
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return _columnValues.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns true iff all column values are null.
        ''' </summary>
        ''' <returns>True iff all column values are null.</returns>
        Public ReadOnly Property IsNull() As Boolean
            Get
                ' A key with no elements also counts as null, since the loop then finds nothing to
                ' reject.
                For Each str As String In _columnValues
                    If Not IsNothing(str) Then
                        Return False
                    End If
                Next
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns a string representation of this key.
        ''' </summary>
        ''' <returns>String representation of this key.</returns>
        Public Function ToXmlString() As String
            ' Only AddElement changes the elements, and it clears this cache, so a cached string
            ' always reflects the current state. Example: one element named id with value 5 is
            ' written as <key><cv><c>id</c><v>5</v></cv></key>.
            If _xmlStringCache = Nothing Then
                Dim i As Integer
                Dim s As New StringWriter()
                Dim writer As New XmlTextWriter(s)

                writer.WriteStartElement("key")
                For i = 0 To Me.Count - 1
                    writer.WriteStartElement(ColumnValueElementName)

                    writer.WriteElementString(ColumnElementName, _columnNames(i).ToString)
                    If Not IsNothing(_columnValues(i)) Then
                        writer.WriteElementString(ValueElementName, CType(_columnValues(i), String))
                    End If

                    writer.WriteEndElement() 'ColumnValueElementName
                Next
                writer.WriteEndElement() ' key
                _xmlStringCache = s.ToString()
                Return s.ToString()
            Else
                Return _xmlStringCache
            End If
        End Function

        Public Shared Function XmlToKey(ByVal key As String) As KeyValue
            ' The empty form that SerializeValues writes for a missing key maps back to Nothing.
            ' Text that does not start with <key is rejected below with
            ' ArgumentOutOfRangeException.
            If key = "<key />" Then
                Return Nothing
            ElseIf key.StartsWith("<key", StringComparison.InvariantCulture) Then
                Dim d As New XmlDocument()
                ' With no resolver, loading the document never fetches external entities or DTDs.
                d.XmlResolver = Nothing
                ' Whitespace is kept so that value text comes back exactly as ToXmlString wrote
                ' it.
                d.PreserveWhitespace = True
                d.LoadXml(key)
                Dim importNode As XmlNode
                importNode = d.FirstChild

                Dim result As KeyValue
                result = New KeyValue
                Dim columnName, columnValue As String
                Dim ce, ve As XmlElement
                ' Each child of the root is read as a cv element holding a c element and, unless the
                ' value is null, a v element, the layout that ToXmlString produces.
                For Each importNode In d.FirstChild.ChildNodes
                    ce = CType(importNode.Item(ColumnElementName), XmlElement)
                    ve = CType(importNode.Item(ValueElementName), XmlElement)

                    columnName = ce.InnerText
                    If IsNothing(ve) Then
                        columnValue = Nothing
                    Else
                        columnValue = ve.InnerText
                    End If

                    result.AddElement(columnName, columnValue)
                Next

                ' As with the obsolete constructors, a key that is all null or has no elements
                ' becomes Nothing.
                If result.IsNull Then
                    Return Nothing
                Else
                    Return result
                End If
            End If

            Throw New ArgumentOutOfRangeException("key", key, Nothing)
        End Function

        ''' <summary>
        ''' Only the prefix is checked and the text is not parsed, so XmlToKey can still fail on a
        ''' string that passes here.
        ''' </summary>
        Public Shared Function IsXmlKey(ByVal key As String) As Boolean
            If key = "<key />" Then
                Return True
            ElseIf key.StartsWith("<key", StringComparison.InvariantCulture) Then
                Return True
            End If
            Return False
        End Function

        Public Overrides Function ToString() As String
            Return Me.ToXmlString()
        End Function

        ''' <summary>
        ''' Values only, joined by a comma and a space and without column names. For example, a
        ''' two-column key gives 5, A. The result is not meant to be parsed back.
        ''' </summary>
        Public Function ToDisplayString() As String
            Dim bud As String = ""
            Dim i As Integer

            For i = 0 To _columnValues.Count - 1
                If i > 0 Then
                    bud &= ", "
                End If
                bud &= CStr(_columnValues(i))
            Next

            Return bud
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As [Boolean]
            Try
                If IsNothing(obj) Then
                    Return False
                End If
                If Not GetType(KeyValue).IsInstanceOfType(obj) Then
                    Return False
                End If

                ' Equality is by XML text, so two keys are equal only when their names, values and
                ' element order all match. GetHashCode hashes the same text, which keeps the two
                ' consistent.
                If ToString() <> obj.ToString() Then
                    Return False
                End If

                Return True
            Catch
                Return False
            End Try
        End Function

        Public Overrides Function GetHashCode() As Integer
            Try
                Return ToString().GetHashCode()
            Catch
                Return -1
            End Try
        End Function

        ' Deserializes an XML String that contains multiple keys in the format "<keys><key>...</key><key>...</key>...</keys>
        ' The values in the keys array are KeyValue objects
        ' Empty keys ("<key />") and keys whose column values are all null are returned as Nothing
        Friend Shared Function DeserializeValues(ByVal keyValues As String) As KeyValue()
            If IsNothing(keyValues) Then
                Throw New ArgumentNullException("keyValues")
            ElseIf keyValues.StartsWith("<keys>", StringComparison.InvariantCulture) AndAlso keyValues.EndsWith("</keys>", StringComparison.InvariantCulture) Then
                Dim result As KeyValue()

                Try
                    Dim d As New XmlDocument()
                    d.XmlResolver = Nothing
                    d.PreserveWhitespace = True
                    d.LoadXml(keyValues)
                    Dim keys As XmlNode = d.FirstChild
                    Dim k As XmlNode
                    Dim s As String

                    ' One result entry per child node of the root, in document order.
                    result = CType(Array.CreateInstance(GetType(KeyValue), keys.ChildNodes.Count), KeyValue())
                    Dim i As Integer
                    For i = 0 To result.Length - 1
                        k = keys.ChildNodes.Item(i)
                        s = k.OuterXml
                        result(i) = XmlToKey(s)
                    Next
                Catch e As Exception
                    ' Any parse failure is reported as the same ArgumentOutOfRangeException used
                    ' for badly framed input, carrying the whole string.
                    Throw New ArgumentOutOfRangeException("keyValues", keyValues, Nothing)
                End Try
                Return result
            Else
                Throw New ArgumentOutOfRangeException("keyValues", keyValues, Nothing)
            End If
        End Function

        Friend Shared Function SerializeValues(ByVal values As KeyValue()) As String
            Dim s As New StringBuilder
            s.Append("<keys>")
            If Not IsNothing(values) Then
                Dim k As KeyValue
                For Each k In values
                    ' Nothing entries are written in the empty key form, which DeserializeValues
                    ' turns back into Nothing, so array positions are kept. A Nothing array gives
                    ' <keys></keys>, which deserializes to an empty array.
                    If IsNothing(k) Then
                        s.Append("<key />")
                    Else
                        s.Append(k.ToXmlString)
                    End If
                Next
            End If
            s.Append("</keys>")
            Return s.ToString
        End Function

        ''' <summary>
        ''' The values of the key elements, in the order they were added
        ''' </summary>
        ''' <remarks></remarks>
        Private _columnValues As New ArrayList
        ''' <summary>
        ''' The xml or db name of the column (depending on how this instance of KeyValue is used)
        ''' </summary>
        ''' <remarks></remarks>
        Private _columnNames As New ArrayList
        ''' <summary>
        ''' A cache of the XmlKey based on the current state
        ''' </summary>
        ''' <remarks></remarks>
        Private _xmlStringCache As String = Nothing

    End Class

End Namespace
