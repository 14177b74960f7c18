#Region "Imports statements"

#End Region

#Region "XmlDataObjectDefinition"

Namespace Data

    ''' <summary>
    ''' The XmlDataObjectDefinition provides a way to implement the DataObject full state persistence methods (deflating) for 
    ''' RunTimeDataObjects that handles XML for a particular provider.
    ''' </summary>
    Public Class XmlDataObjectDefinition

#Region "Constants for the Props in the IML"
        ''' <summary>
        ''' These constant values are the element and attribute names written into saved state.
        ''' Changing one makes XML saved earlier unreadable.
        ''' </summary>
        Public Const IML_ATTRIBUTE_NAME As String = "Name"
        ''' <summary>
        ''' This tag denotes the name of a new style root node, containing serialized table utils
        ''' This function is helpful for DataObjects that span multiple tables.
        ''' </summary>
        Public Const IML_TAG_TABLE_UTILS As String = "tUt"
        Public Const IML_ATTRIBUTE_TABLE_UTILS As String = "tu"
        Public Const IML_ATTRIBUTE_APP_ID As String = "appId"
        Public Const IML_ATTRIBUTE_TABLE_NAME As String = "tName"

        Public Const IML_ATTRIBUTE_COLUMN_UNIQUE_NAME As String = "cUN"
        Public Const IML_ATTRIBUTE_COLUMNOP_OPERATION As String = "cOp"
        Public Const IML_ATTRIBUTE_ENABLED As String = "enabled"


        Public Const IML_TAG_COLUMNS As String = "Cols"
        Public Const IML_TAG_COLUMN As String = "Col"

        Public Const IML_TAG_ORDER_COLUMNS As String = "OrdCols"
        Public Const IML_TAG_ORDER_COLUMN As String = "OrdCol"

        Public Const IML_TAG_GROUP_COLUMNS As String = "GrpCols"
        Public Const IML_TAG_GROUP_COLUMN As String = "GrpCol"

        Public Const IML_TAG_COLUMN_VALUE As String = "ColVal"
        Public Const IML_TAG_COLUMN_PARAMETER As String = "ColParam"


        Public Const IML_TAG_ROOT As String = "rootnode"


        Public Const IML_TAG_COLUMN_CHANGED As String = "ColumnChanged"
        Public Const IML_TAG_COLUMNS_CHANGED As String = "ColumnsChanged"
        Public Const IML_TAG_IS_AUTO_SAVED_ENABLED As String = "isAutoSavedEnabled"
        Public Const IML_TAG_IS_EXISTING_IN_DATABASE As String = "isExistingInDatabase"
        Public Const IML_TAG__IS_SAVED As String = "isSaved"
        Public Const IML_TAG_IS_VALID As String = "isValid"
        Public Const IML_TAG_IS_WRITABLE As String = "isWritable"
        Public Const IML_TAG_PRIMARY_KEY_VALUE As String = "primaryKeyValue"
        Public Const IML_TAG_CHECKSUM_VALUE As String = "CheckSumValue"
        Public Const IML_TAG_COLUMN_VALUES As String = "ColumnValues"
        Public Const IML_TAG_TABLEACCESS As String = "tableAccess"
        Public Const IML_TAG_RECORDVALUE As String = "RecordValue"

        ' pass by session
        Public Const IML_TAG_REQUESTED_SELECTION As String = "requestedSelection"
        Public Const IML_TAG_WORKING_SELECTION As String = "workingSelection"
        Public Const IML_TAG_DISTINCT_SELECTION As String = "distinctSelection"

        Public Const IML_TAG_JOIN As String = "join"

        Public Const IML_TAG_FILTER As String = "filter"
        Public Const IML_TAG_GROUPBY As String = "groupBy"
        Public Const IML_TAG_ORDERBY As String = "OrderBy"
        Public Const IML_TAG_GEOORDERBY As String = "GeoOrderBy"

        Public Const IML_TAG_START_INDEX As String = "startIndex"
        Public Const IML_TAG_PAGE_SIZE As String = "pageSize"
        Public Const IML_TAG_TOTAL_ROWS As String = "totalRows"

        Public Const IML_TAG_IS_VIRTUAL_DATASOURCE As String = "isVirtualDataSource"

        ' Encryption attributes
        Public Const IML_JSON_ATTRIBUTE_VALUE As String = "Value"
        Public Const IML_JSON_ATTRIBUTE_VALUE_TYPE As String = "ValueType"

        ''' <summary>
        ''' This tag tells the DataAccess Module that it if it wants selection columns values should be passed back
        ''' when executing the dataobject
        ''' </summary>
        Public Const IML_TAG_IS_GET_COLUMN_VALUES As String = "IsGetColumnValues"

        ''' <summary>
        ''' This tag tells the DataAccess Module that it should make use of the Insert/Update/Delete StoredProcedure approach
        ''' to access the database, while persisiting this dataobject.
        ''' </summary>
        Public Const IML_TAG_DISABLE_STOREDPROCEDURE As String = "DisableStoredProcedure"

#End Region

        ''' <summary>
        ''' All elements built by this class are created by the calling thread's own document but are never
        ''' attached to it. A caller inserting them into another XmlDocument must import them first,
        ''' or AppendChild throws.
        ''' </summary>
        <System.ThreadStatic()> Protected Shared doc As New System.Xml.XmlDocument
        Shared Sub New()
            doc.PreserveWhitespace = True
        End Sub

#Region "Deserialization for basic functions"
        ''' <summary>
        ''' Given a root node this function fetches the Innertext for a passed tag.
        ''' This function assumes that the tag appears immediately beneath the root node
        ''' </summary>
        ''' <param name="myRoot">The root node</param>
        ''' <param name="parentTag">A child tag name, appearing immediately under the root node</param>
        Public Shared Function DeserializeElementNode(ByVal myRoot As System.Xml.XmlElement, ByVal parentTag As String) As String
            Dim textElement As System.Xml.XmlElement
            Dim myText As String = ""
            If Not IsNothing(myRoot) Then
                ' The indexer returns only the first direct child with this name. A missing tag
                ' and an empty tag both give "", so callers cannot tell them apart.
                textElement = myRoot(parentTag)
                If Not (IsNothing(textElement)) Then
                    myText = textElement.InnerText
                End If
            End If
            Return myText
        End Function
#End Region

#Region "Serialization for basic functions"
        ''' <summary>
        ''' Given an tag, create a new XmlElement node of the same tag, and add its InnerText to the InnerText of the element as passed
        ''' </summary>
        Public Shared Function MakeXmlElementNode(ByVal tag As String, ByVal innerText As String) As Xml.XmlElement
            Dim columnElement As System.Xml.XmlElement
            If IsNothing(doc) Then
                doc = New System.Xml.XmlDocument
                doc.PreserveWhitespace = True
            End If
            columnElement = doc.CreateElement(tag)
            ' A Nothing text leaves the element empty, and it reads back as "", not Nothing.
            If Not IsNothing(innerText) Then
                columnElement.InnerText = innerText
            End If
            Return columnElement
        End Function
        ''' <summary>
        ''' Given an tag, create a new XmlElement node of the same tag
        ''' </summary>
        Public Shared Function MakeXmlElementNode(ByVal tag As String) As Xml.XmlElement
            Return MakeXmlElementNode(tag, Nothing)
        End Function
#End Region

#Region "Helper Functions for Columns"

        ''' <summary>
        ''' This function deserializes an array containing parameters cast to the BaseColumn type.
        '''  This function should be in sync with SerializeColumnToXmlElement.
        ''' </summary>
        ''' <param name="columnsElement">The columns as xml element to deserialize</param>
        ''' <returns>
        ''' 	Returns an array of BaseColumn
        ''' </returns>
        Public Shared Function DeserializeColumnsFromXmlElement(ByVal columnsElement As System.Xml.XmlElement) As BaseColumn()
            Dim columnNodesList As System.Xml.XmlNodeList
            Dim columnNodeEl As System.Xml.XmlElement
            Dim column As BaseColumn
            Dim columnsArray As New ArrayList()
            If Not (IsNothing(columnsElement)) Then
                columnNodesList = columnsElement.ChildNodes
                ' Every child node must be an element. A text, whitespace or comment node between
                ' the children fails the cast to XmlElement in the For Each.
                For Each columnNodeEl In columnNodesList
                    If Not IsNothing(columnNodeEl) Then
                        column = DeserializeColumnFromXmlElement(columnNodeEl)
                        ' Columns that do not resolve are dropped, so the result can be shorter
                        ' than the element list. The order of the others is kept.
                        If Not IsNothing(column) Then
                            columnsArray.Add(column)
                        End If
                    End If
                Next
            End If

            ' An empty or Nothing input gives a zero-length array, never Nothing.
            Return CType(columnsArray.ToArray(GetType(BaseColumn)), BaseColumn())
        End Function

        ''' <summary>
        ''' This function serializes an array containing parameters cast to the ColumnType.
        ''' </summary>
        ''' <param name="columnsArray">The params, as an array of objects.</param>
        ''' <returns>The parameters as xml element</returns>
        Public Shared Function SerializeColumnsToXmlElement(ByVal columnsArray() As BaseColumn) As Xml.XmlElement
            Dim columnElement As System.Xml.XmlElement
            Dim columnsElement As System.Xml.XmlElement
            Dim column As BaseColumn
            ' The Cols element is always returned, even for a Nothing array. Nothing entries are
            ' skipped, so the element count can be lower than the array length.
            columnsElement = MakeXmlElementNode(IML_TAG_COLUMNS)
            If Not IsNothing(columnsArray) Then
                For Each column In columnsArray
                    If Not IsNothing(column) Then
                        columnElement = SerializeColumnToXmlElement(column)
                        columnsElement.AppendChild(columnElement)
                    End If
                Next

            End If
            Return columnsElement
        End Function

        ''' <summary>
        ''' This function deserializes a particular column
        ''' </summary>
        ''' <param name="columnElement">The column Element that needs to be deserialized</param>
        ''' <returns>Null if no imformation is provided in the column tag, Column otherwise</returns>
        Public Shared Function DeserializeColumnFromXmlElement(ByVal columnElement As Xml.XmlElement) As BaseColumn
            Dim column As BaseColumn = Nothing
            Dim tu As BaseTable
            Dim cUN As String
            If Not (IsNothing(columnElement)) Then
                ' Each column carries its own serialized table, so one list can hold columns from
                ' different tables. The unique name is looked up only in that table's column list.
                tu = BaseTable.DeserializeFromXml(columnElement.GetAttribute(IML_ATTRIBUTE_TABLE_UTILS))
                cUN = columnElement.GetAttribute(IML_ATTRIBUTE_COLUMN_UNIQUE_NAME)
                column = tu.TableDefinition.ColumnList.GetByUniqueName(cUN)
            End If
            Return column
        End Function

        ''' <summary>
        ''' This function serializes a column
        ''' </summary>
        ''' <param name="column">The column to be serialized</param>
        ''' <returns>The column as an XmlElement</returns>
        Public Shared Function SerializeColumnToXmlElement(ByVal column As BaseColumn) As System.Xml.XmlElement
            Dim columnElement As System.Xml.XmlElement
            columnElement = MakeXmlElementNode(IML_TAG_COLUMN)
            If Not IsNothing(column) Then
                ' A fresh BaseTable is created from the column's table definition and serialized,
                ' not the instance the column came from.
                columnElement.SetAttribute(IML_ATTRIBUTE_TABLE_UTILS, BaseTable.SerializeToXml(column.TableDefinition.CreateBaseTable()))
                columnElement.SetAttribute(IML_ATTRIBUTE_COLUMN_UNIQUE_NAME, column.UniqueName)
            End If
            Return columnElement
        End Function
#End Region

#Region "Helper methods for Column Operations"
        ''' <summary>
        ''' This function deserializes an array containing parameters cast to the BaseColumnOperation type.
        ''' </summary>
        ''' <param name="columnsElement">The columns as xml element to deserialize</param>
        ''' <returns>Returns an array of BaseColumnOperation</returns>
        Public Shared Function DeserializeSqlColumnOperationsFromXmlElement(ByVal columnsElement As System.Xml.XmlElement) As SqlBuilderColumnOperation()
            Dim columnNodesList As System.Xml.XmlNodeList
            Dim columnNodeEl As System.Xml.XmlElement
            Dim columnOp As SqlBuilderColumnOperation
            Dim columnsArray As New ArrayList()
            If Not (IsNothing(columnsElement)) Then
                columnNodesList = columnsElement.ChildNodes
                For Each columnNodeEl In columnNodesList
                    If Not IsNothing(columnNodeEl) Then
                        columnOp = DeserializeSqlColumnOperationFromXmlElement(columnNodeEl)
                        If Not IsNothing(columnOp) Then
                            columnsArray.Add(columnOp)
                        End If
                    End If
                Next
            End If

            Return CType(columnsArray.ToArray(GetType(SqlBuilderColumnOperation)), SqlBuilderColumnOperation())
        End Function

        ''' <summary>
        ''' This function serializes an array containing parameters cast to the BaseColumnOperation.
        ''' </summary>
        ''' <param name="columnOpsArray">The columns  as an array of BaseColumnOperation fields</param>
        ''' <returns>The parameters as xml element</returns>
        Public Shared Function SerializeSqlColumnOperationsToXmlElement(ByVal columnOpsArray() As SqlBuilderColumnOperation) As System.Xml.XmlElement
            Dim columnOpElement As System.Xml.XmlElement
            Dim columnsElement As System.Xml.XmlElement
            Dim columnOp As SqlBuilderColumnOperation
            ' Column operations reuse the Cols/Col tags of plain columns and differ only by the
            ' cOp attribute. The reader has to know which of the two lists it is given.
            columnsElement = MakeXmlElementNode(IML_TAG_COLUMNS)
            If Not IsNothing(columnOpsArray) Then
                For Each columnOp In columnOpsArray
                    If Not IsNothing(columnOp) Then
                        columnOpElement = SerializeSqlColumnOperationToXmlElement(columnOp)
                        columnsElement.AppendChild(columnOpElement)
                    End If
                Next

            End If
            Return columnsElement
        End Function

        ''' <summary>
        ''' This function deserializes a particular column
        ''' </summary>
        ''' <param name="columnOpElement">The column Element that needs to be deserialized</param>
        ''' <returns>Null if no imformation is provided in the column tag, Column otherwise</returns>
        Public Shared Function DeserializeSqlColumnOperationFromXmlElement(ByVal columnOpElement As Xml.XmlElement) As SqlBuilderColumnOperation
            Dim columnOp As SqlBuilderColumnOperation = Nothing
            Dim tu As BaseTable
            Dim cUN As String
            Dim column As BaseColumn
            Dim cOp As Integer
            Dim ccOp As SqlBuilderColumnOperation.OperationType
            If Not (IsNothing(columnOpElement)) Then
                tu = BaseTable.DeserializeFromXml(columnOpElement.GetAttribute(IML_ATTRIBUTE_TABLE_UTILS))
                cUN = columnOpElement.GetAttribute(IML_ATTRIBUTE_COLUMN_UNIQUE_NAME)
                ' The cOp attribute must be present and numeric. A missing attribute returns "",
                ' and CInt("") throws InvalidCastException.
                cOp = CInt(columnOpElement.GetAttribute(IML_ATTRIBUTE_COLUMNOP_OPERATION))
                column = tu.TableDefinition.ColumnList.GetByUniqueName(cUN)
                ' The stored integer is cast to the enum with no range check, so a number no
                ' member uses gives an unnamed OperationType. Renumbering the enum members changes
                ' the meaning of state that is already saved.
                ccOp = CType(cOp, SqlBuilderColumnOperation.OperationType)
                columnOp = New SqlBuilderColumnOperation(column, ccOp)
            End If
            Return columnOp
        End Function

        ''' <summary>
        ''' This function serializes a column operation
        ''' </summary>
        ''' <param name="columnOp">The column to be serialized</param>
        ''' <returns>The column as an XmlElement</returns>
        Public Shared Function SerializeSqlColumnOperationToXmlElement(ByVal columnOp As SqlBuilderColumnOperation) As System.Xml.XmlElement
            Dim columnOpElement As System.Xml.XmlElement
            columnOpElement = MakeXmlElementNode(IML_TAG_COLUMN)
            If Not IsNothing(columnOp) Then
                columnOpElement.SetAttribute(IML_ATTRIBUTE_TABLE_UTILS, BaseTable.SerializeToXml(columnOp.Column.TableDefinition.CreateBaseTable()))
                columnOpElement.SetAttribute(IML_ATTRIBUTE_COLUMN_UNIQUE_NAME, columnOp.Column.UniqueName)
                ' The operation is stored as the enum's underlying integer, not its name.
                columnOpElement.SetAttribute(IML_ATTRIBUTE_COLUMNOP_OPERATION, CInt(columnOp.Operation).ToString())
            End If
            Return columnOpElement
        End Function
#End Region

#Region "helper functions for OrderBy Columns"
        ''' <summary>
        ''' This function deserializes an array containing parameters cast to the OrderByItem type.
        '''  This function should be in sync with SerializeOrderColumnsToXmlElement.
        ''' </summary>
        ''' <param name="columnsElement">The columns as xml element to deserialize</param>
        ''' <returns>Returns an array of OrderByItem</returns>
        Public Shared Function DeserializeOrderColumnsFromXmlElement(ByVal columnsElement As System.Xml.XmlElement) As OrderByItem()
            Dim columnNodesList As System.Xml.XmlNodeList
            Dim columnNodeEl As System.Xml.XmlElement
            Dim orderItem As OrderByItem
            Dim columnsArray As New ArrayList()
            If Not (IsNothing(columnsElement)) Then
                columnNodesList = columnsElement.ChildNodes
                For Each columnNodeEl In columnNodesList
                    If Not IsNothing(columnNodeEl) Then
                        ' Each child's full markup is passed to the item's own parser. The child
                        ' tag name is not checked here.
                        orderItem = OrderByItem.DeSerializeFromXml(columnNodeEl.OuterXml)
                        If Not IsNothing(orderItem) Then
                            columnsArray.Add(orderItem)
                        End If
                    End If
                Next
            End If

            Return CType(columnsArray.ToArray(GetType(OrderByItem)), OrderByItem())
        End Function

        ''' <summary>
        ''' This function deserializes an array containing parameters cast to the GroupByItem type.
        '''  This function should be in sync with SerializeGroupColumnsToXmlElement.
        ''' </summary>
        ''' <param name="columnsElement">The columns as xml element to deserialize</param>
        ''' <returns>Returns an array of GroupByItem</returns>
        Public Shared Function DeserializeGroupByColumnsFromXmlElement(ByVal columnsElement As System.Xml.XmlElement) As GroupByItem()
            Dim columnNodesList As System.Xml.XmlNodeList
            Dim columnNodeEl As System.Xml.XmlElement
            Dim groupItem As GroupByItem
            Dim columnsArray As New ArrayList()
            If Not (IsNothing(columnsElement)) Then
                columnNodesList = columnsElement.ChildNodes
                For Each columnNodeEl In columnNodesList
                    If Not IsNothing(columnNodeEl) Then
                        groupItem = GroupByItem.DeSerializeFromXml(columnNodeEl.OuterXml)
                        If Not IsNothing(groupItem) Then
                            columnsArray.Add(groupItem)
                        End If
                    End If
                Next
            End If

            Return CType(columnsArray.ToArray(GetType(GroupByItem)), GroupByItem())
        End Function

        ''' <summary>
        ''' This function serializes an array containing parameters cast to the ColumnType.
        ''' </summary>
        ''' <param name="columnsArray">The params, as an array of objects.</param>
        ''' <returns>The parameters as xml element</returns>
        Public Shared Function SerializeOrderColumnsToXmlElement(ByVal columnsArray() As OrderByItem) As System.Xml.XmlElement
            Dim columnElement As System.Xml.XmlElement
            Dim columnsElement As System.Xml.XmlElement
            Dim orderByItem As OrderByItem
            columnsElement = MakeXmlElementNode(IML_TAG_ORDER_COLUMNS)
            ' columnsArray must not be Nothing, or the For Each throws. Nothing items inside it
            ' are skipped.
            For Each orderByItem In columnsArray
                If Not IsNothing(orderByItem) Then
                    columnElement = orderByItem.SerializeToXml(IML_TAG_ORDER_COLUMN)
                    columnsElement.AppendChild(columnElement)
                End If
            Next
            Return columnsElement
        End Function

        ''' <summary>
        ''' This function serializes an array containing parameters cast to the ColumnType.
        ''' </summary>
        ''' <param name="columnsArray">The params, as an array of objects.</param>
        ''' <returns>The parameters as xml element</returns>
        Public Shared Function SerializeGroupByColumnsToXmlElement(ByVal columnsArray() As GroupByItem) As System.Xml.XmlElement
            Dim columnElement As System.Xml.XmlElement
            Dim columnsElement As System.Xml.XmlElement
            Dim groupByItem As GroupByItem
            columnsElement = MakeXmlElementNode(IML_TAG_GROUP_COLUMNS)
            ' columnsArray must not be Nothing. Nothing items are skipped.
            For Each groupByItem In columnsArray
                If Not IsNothing(groupByItem) Then
                    columnElement = groupByItem.SerializeToXml(IML_TAG_GROUP_COLUMN)
                    columnsElement.AppendChild(columnElement)
                End If
            Next
            Return columnsElement
        End Function

#End Region

#Region "Deserialization of String Arrays"
        ''' <summary>
        ''' This function deserializes a string array
        ''' </summary>
        ''' <param name="myRoot">The root node of the IML, containing the array</param>
        ''' <param name="parentTag">The immediate parent of the array elements nodes</param>
        ''' <param name="nodeTag">The tag used for each array element</param>
        ''' <returns>
        ''' 	Returns the array of strings
        ''' </returns>
        ''' <remarks>Eg: An array {"x","y"} would look like as follows
        ''' parentTag
        ''' -nodeTag x
        ''' -nodeTag y
        ''' /parentTag
        ''' </remarks>
        Public Shared Function DeserializeStringsFromXmlElement(ByVal myRoot As Xml.XmlElement, ByVal parentTag As String, ByVal nodeTag As String) As String()
            Dim stringNodesList As System.Xml.XmlNodeList
            Dim stringNodeEl As System.Xml.XmlElement
            Dim value As String
            Dim [paramArray] As New ArrayList()
            Dim myNode As System.Xml.XmlElement
            ' A missing root or parent tag gives an empty array. nodeTag is not checked when
            ' reading, so every child counts as an item.
            If Not IsNothing(myRoot) AndAlso Not IsNothing(myRoot(parentTag)) Then
                myNode = myRoot(parentTag)
                stringNodesList = myNode.ChildNodes
                For Each stringNodeEl In stringNodesList
                    If Not IsNothing(stringNodeEl) Then
                        ' A Nothing entry was written as an empty element and comes back as "".
                        value = stringNodeEl.InnerText
                        [paramArray].Add(value)
                    End If
                Next
            End If
            Return CType([paramArray].ToArray(GetType(String)), String())
        End Function

        ''' <summary>
        ''' This function serializes a string array
        ''' </summary>
        ''' <param name="stringArray">The array of Strings</param>
        ''' <param name="parentTag">The immediate parent of the array elements nodes</param>
        ''' <param name="nodeTag">The tag used for each array element</param>
        ''' <returns>Returns the array as an XmlElement</returns>
        ''' <remarks> Eg: An array {"x","y"} would look like as follows
        ''' parentTag
        ''' -nodeTag x
        ''' -nodeTag y
        ''' /parentTag
        ''' </remarks>
        Public Shared Function SerializeStringsToXmlElement(ByVal stringArray As String(), ByVal parentTag As String, ByVal nodeTag As String) As Xml.XmlElement
            Dim stringValue As String
            Dim stringNodeEl As System.Xml.XmlElement
            Dim myRoot As System.Xml.XmlElement

            Dim i As Integer
            myRoot = MakeXmlElementNode(parentTag)
            i = 0
            ' stringArray must not be Nothing. Unlike the column helpers, there is no check.
            For Each stringValue In stringArray
                stringNodeEl = MakeXmlElementNode(nodeTag, stringValue)
                myRoot.AppendChild(stringNodeEl)
                i += 1
            Next
            Return myRoot
        End Function

        ''' <summary>
        ''' This function serializes an boolean array
        ''' </summary>
        ''' <param name="booleanArray">The array of Booleans</param>
        ''' <param name="parentTag">The immediate parent of the array elements nodes</param>
        ''' <param name="nodeTag">The tag used for each array element</param>
        ''' <returns>Returns the array as an XmlElement</returns>
        ''' <remarks> Eg: An array {"x","y"} would look like as follows
        ''' parentTag
        ''' -nodeTag x
        ''' -nodeTag y
        ''' /parentTag
        ''' </remarks>
        Public Shared Function SerializeBooleansToXmlElement(ByVal booleanArray As Boolean(), ByVal parentTag As String, ByVal nodeTag As String) As Xml.XmlElement
            Dim booleanValue As Boolean
            Dim booleanNodeEl As Xml.XmlElement
            Dim myRoot As System.Xml.XmlElement

            myRoot = MakeXmlElementNode(parentTag)
            For Each booleanValue In booleanArray
                ' Booleans are written as "True" or "False".
                booleanNodeEl = MakeXmlElementNode(nodeTag, CType(booleanValue, String))
                myRoot.AppendChild(booleanNodeEl)
            Next
            Return myRoot
        End Function

        ''' <summary>
        ''' This function deserializes a boolean array
        ''' </summary>
        ''' <param name="myRoot">The root node of the IML, containing the array</param>
        ''' <param name="parentTag">The immediate parent of the array elements nodes</param>
        ''' <param name="nodeTag">The tag used for each array element</param>
        ''' <returns>
        ''' 	Returns the array of Booleans
        ''' </returns>
        ''' <remarks>Eg: An array {"x","y"} would look like as follows
        ''' parentTag
        ''' -nodeTag x
        ''' -nodeTag y
        ''' /parentTag
        ''' </remarks>
        Public Shared Function DeserializeBooleansFromXmlElement(ByVal myRoot As Xml.XmlElement, ByVal parentTag As String, ByVal nodeTag As String) As Boolean()
            Dim booleanNodesList As System.Xml.XmlNodeList
            Dim booleanNodeEl As System.Xml.XmlElement
            Dim value As Boolean
            Dim [paramArray] As New ArrayList()
            Dim myNode As System.Xml.XmlElement
            If Not IsNothing(myRoot) AndAlso Not IsNothing(myRoot(parentTag)) Then
                myNode = myRoot(parentTag)
                booleanNodesList = myNode.ChildNodes
                For Each booleanNodeEl In booleanNodesList
                    If Not IsNothing(booleanNodeEl) Then
                        ' Reading accepts "True" and "False", and also numeric text, where zero
                        ' means False. Any other text throws InvalidCastException.
                        value = CType(booleanNodeEl.InnerText, Boolean)
                        [paramArray].Add(value)
                    End If
                Next
            End If
            Return CType([paramArray].ToArray(GetType(Boolean)), Boolean())
        End Function


#End Region

#Region "Serialization of RecordValue"
        Public Shared Function SerializeRecordValueToXmlElement(ByVal rv As RecordValue, Optional ByVal encrypt As Boolean = True) As Xml.XmlElement
            Dim valueTypeEl, valueEl As System.Xml.XmlElement
            Dim RecordValueEl As System.Xml.XmlElement = MakeXmlElementNode(IML_TAG_RECORDVALUE)
            Dim columnValuesItems As System.Xml.XmlElement = MakeXmlElementNode(IML_TAG_COLUMN_VALUES)

            ' rv.ColumnValues must not be Nothing.
            For i As Integer = 0 To rv.ColumnValues.Length - 1
                Dim columnValueNode As Xml.XmlElement = MakeXmlElementNode(IML_TAG_COLUMN_VALUE)
                ' A missing ColumnValue or a Nothing value still gets its own ColVal element, with
                ' empty Value and ValueType. This keeps the element position equal to the column
                ' index on reading.
                If Not IsNothing(rv.ColumnValues(i)) AndAlso Not IsNothing(rv.ColumnValues(i).Value) Then
                    Dim valueAsStr As String = ""
                    Dim valuetype As String = ""
                    ' Only TypeCode.Object values are kept as binary, and they must be Byte() or
                    ' the cast throws. Every other type is written with ToString and tagged
                    ' String, so it reads back as a String. For example, the Integer 42 returns as
                    ' "42", and dates and decimals are formatted with the current culture.
                    If rv.ColumnValues(i).ValueType = TypeCode.Object Then
                        ' Standard Base64, for example the bytes 1, 2, 3 become "AQID".
                        valueAsStr = Convert.ToBase64String(CType(rv.ColumnValues(i).Value, Byte()))
                        valuetype = TypeCode.Object.ToString
                    Else
                        valueAsStr = rv.ColumnValues(i).Value.ToString
                        valuetype = TypeCode.String.ToString
                    End If
                    If (encrypt) Then
                        valueEl = MakeXmlElementNode(IML_JSON_ATTRIBUTE_VALUE, valueAsStr)
                        valueTypeEl = MakeXmlElementNode(IML_JSON_ATTRIBUTE_VALUE_TYPE, valuetype)
                    Else
                        valueEl = MakeXmlElementNode(IML_JSON_ATTRIBUTE_VALUE, valueAsStr)
                        valueTypeEl = MakeXmlElementNode(IML_JSON_ATTRIBUTE_VALUE_TYPE, valuetype)
                    End If
                Else
                    valueEl = MakeXmlElementNode(IML_JSON_ATTRIBUTE_VALUE, "")
                    valueTypeEl = MakeXmlElementNode(IML_JSON_ATTRIBUTE_VALUE_TYPE, "")
                End If
                columnValueNode.AppendChild(valueEl)
                columnValueNode.AppendChild(valueTypeEl)
                columnValuesItems.AppendChild(columnValueNode)
            Next
            RecordValueEl.AppendChild(columnValuesItems)
            Dim checkSumEl As Xml.XmlElement
            ' A Nothing checksum is written as an empty element and reads back as Nothing.
            If IsNothing(rv.CheckSumValue) Then
                checkSumEl = MakeXmlElementNode(IML_TAG_CHECKSUM_VALUE, "")
            Else
                ' For a round trip, the CheckSumValue constructor that reads the text must accept
                ' the string written here from Value.ToString.
                checkSumEl = MakeXmlElementNode(IML_TAG_CHECKSUM_VALUE, rv.CheckSumValue.Value.ToString)
            End If
            RecordValueEl.AppendChild(checkSumEl)
            Return RecordValueEl
        End Function

        Public Shared Function DeserializeRecordValueFromXmlElement(ByVal myRoot As Xml.XmlElement, ByVal parentTag As String, Optional ByVal decrypt As Boolean = True) As RecordValue
            If Not IsNothing(myRoot) AndAlso Not IsNothing(myRoot(parentTag)) Then
                Dim RecordValueEl As Xml.XmlElement = myRoot(parentTag)
                Dim RecordValuesList As Xml.XmlNodeList = RecordValueEl.ChildNodes
                Dim ColumnValuesEl As System.Xml.XmlElement = RecordValueEl.Item(IML_TAG_COLUMN_VALUES)
                ' The ColumnValues element must exist. The record gets one slot per child node, so
                ' whitespace nodes between ColVal elements would be counted as columns too.
                Dim numOfColumns As Integer = ColumnValuesEl.ChildNodes.Count
                Dim rv As RecordValue = New RecordValue(numOfColumns)
                ' colid always equals i.
                Dim colid As Integer = 0
                For i As Integer = 0 To (numOfColumns - 1)
                    rv.ColumnValues(colid) = New ColumnValue
                    Dim colValNode As Xml.XmlNode = ColumnValuesEl.ChildNodes.Item(i)
                    Dim typeEl As Xml.XmlElement = colValNode.Item(IML_JSON_ATTRIBUTE_VALUE_TYPE)
                    Dim valueEl As Xml.XmlElement = colValNode.Item(IML_JSON_ATTRIBUTE_VALUE)
                    ' An empty Value always reads back as Nothing. A null value, an empty string
                    ' and a zero-length byte array all serialize to "", so all three return as
                    ' Nothing.
                    If String.IsNullOrEmpty(valueEl.InnerText) Then
                        rv.ColumnValues(colid).Value = Nothing
                    Else
                        Dim valueAsStr As String = ""
                        Dim valuetype As String = ""
                        If (decrypt) Then
                            valueAsStr = valueEl.InnerText
                            valuetype = typeEl.InnerText

                        Else
                            valueAsStr = valueEl.InnerText
                            valuetype = typeEl.InnerText
                        End If
                        If (valuetype = TypeCode.Object.ToString) Then
                            Try
                                rv.ColumnValues(colid).Value = Convert.FromBase64String(valueAsStr)
                            Catch ex As Exception
                                ' Base64 can contain "+", and form or URL decoding turns "+" into
                                ' a space. Putting the spaces back as "+" and decoding again
                                ' recovers such a value. If that also fails, the column silently
                                ' becomes Nothing instead of the whole record failing.
                                Dim valueCorrectedAsStr As String = valueAsStr.Replace(" ", "+")
                                Try
                                    rv.ColumnValues(colid).Value = Convert.FromBase64String(valueCorrectedAsStr)
                                Catch ex2 As Exception
                                    rv.ColumnValues(colid).Value = Nothing
                                End Try
                            End Try

                        Else
                            rv.ColumnValues(colid).Value = valueAsStr
                        End If
                    End If
                    colid += 1
                Next
                ' The CheckSumValue element must exist, or this throws NullReferenceException.
                Dim CheckSumEl As Xml.XmlElement = RecordValueEl.Item(IML_TAG_CHECKSUM_VALUE)
                If String.IsNullOrEmpty(CheckSumEl.InnerText) Then
                    rv.CheckSumValue = Nothing
                Else
                    rv.CheckSumValue = New CheckSumValue(CheckSumEl.InnerText)
                End If

                Return rv
            End If
            ' A missing record node gives a one-slot RecordValue, never Nothing, so callers cannot
            ' test for Nothing to detect absence.
            Return New RecordValue(1)
        End Function

#End Region

#Region "Serialization and Deserialization of Table Utils"
        ''' <summary>
        ''' This function deserializes a BaseTable object
        ''' </summary>
        ''' <param name="myRoot">The tableUtil element node</param>
        ''' <param name="parentTag">tag containing tableName</param>
        ''' <returns>The BaseTable object</returns>
        Public Shared Function DeserializeBaseTableFromXmlElement(ByVal myRoot As Xml.XmlElement, ByVal parentTag As String) As BaseTable
            ' A missing element or an empty tu attribute gives Nothing without calling
            ' BaseTable.DeserializeFromXml.
            DeserializeBaseTableFromXmlElement = Nothing
            Dim table As BaseTable = Nothing
            Dim tblEl As System.Xml.XmlElement
            If Not IsNothing(myRoot) AndAlso Not IsNothing(myRoot(parentTag)) Then
                tblEl = myRoot(parentTag)
                Dim myTblStr As String = tblEl.GetAttribute(IML_ATTRIBUTE_TABLE_UTILS)
                If Len(myTblStr) > 0 Then
                    table = BaseTable.DeserializeFromXml(myTblStr)
                End If
            End If
            Return table
        End Function

        ''' <summary>
        ''' This function serializes a BaseTable object
        ''' </summary>
        ''' <param name="BaseTable">The BaseTable object to encode</param>
        ''' <param name="parentTag">tag containing tableName</param>
        ''' <returns>The table object as an XmlElement</returns>
        Public Shared Function SerializeBaseTableToXmlElement(ByVal BaseTable As BaseTable, ByVal parentTag As String) As Xml.XmlElement
            Dim tblEl As System.Xml.XmlElement
            tblEl = MakeXmlElementNode(parentTag)
            If Not (IsNothing(BaseTable)) Then
                ' Qualified in full because the parameter named BaseTable hides the type name
                ' inside this method.
                tblEl.SetAttribute(IML_ATTRIBUTE_TABLE_UTILS, BaseClasses.Data.BaseTable.SerializeToXml(BaseTable))
            End If
            Return tblEl
        End Function
#End Region

#Region "Helper function to convert an IML string to a Xml Element"
        ''' <summary>
        ''' This function converts an XMLString into an XmlElement base class
        ''' </summary>
        ''' <param name="myXmlStr">The xmlstring to be converted into a XmlElement</param>
        ''' <returns>XmlElement base class</returns>
        ''' <remarks>This function loads the myXmlStr into an XmlDocument and returns 
        ''' the firstChild node. Any modifications to the node need to be copied back 
        ''' to the parent node (if any), explicitly by the caller</remarks>
        Public Shared Function MakeXmlElementFromString(ByVal myXmlStr As String) As Xml.XmlElement
            Dim oldParent As System.Xml.XmlElement
            Dim realParent As System.Xml.XmlDocument = New System.Xml.XmlDocument
            ' With no resolver, external DTDs and entities are not fetched while loading.
            realParent.XmlResolver = Nothing
            realParent.PreserveWhitespace = True
            ' Malformed text throws XmlException, which is not caught here.
            realParent.LoadXml(myXmlStr)
            ' The string must begin directly with its root element. An XML declaration, comment or
            ' leading whitespace (kept because PreserveWhitespace is True) becomes FirstChild, and
            ' the cast throws InvalidCastException.
            oldParent = CType(realParent.FirstChild, System.Xml.XmlElement)
            Return oldParent
        End Function


#End Region

    End Class

End Namespace
#End Region
