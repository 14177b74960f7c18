Imports System.Xml
Imports System.Xml.Serialization

Namespace Cdf

    ''' <summary>
    ''' The attributes of one part of a component definition: the Self element or one contained
    ''' component (compositor). Attributes are its child elements by name; properties are its
    ''' passthrough attributes (PassthroughAttributes/Attribute with Name, Value and Type). The group
    ''' works on its element, so a group taken from a definition changes that definition.
    ''' </summary>
    Public Class ComponentAttributeGroup

        Friend Const CdfNamespace As String = "http://www.galvavik.com/designer"
        Private Const PassthroughElement As String = "PassthroughAttributes"

        Private _element As XmlElement
        Private _parent As ComponentDefinition

        Friend Sub New(ByVal element As XmlElement)
            _element = element
        End Sub

        ''' <summary>
        ''' An empty group, made in the definition's document when one is given.
        ''' </summary>
        Public Sub New(ByVal owner As ComponentDefinition)
            Dim doc As XmlDocument = If(owner Is Nothing, New XmlDocument(), owner.Document)
            _element = doc.CreateElement("ContainedComponent", CdfNamespace)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As String)
            Me.New(CType(Nothing, ComponentDefinition))
            CreateOrUpdateAttribute("Name", name)
            CreateOrUpdateAttribute("Type", type)
        End Sub

        ''' <summary>
        ''' The definition the group was read from or added to; Nothing for a group of its own.
        ''' </summary>
        Public Function getParent() As ComponentDefinition
            Return _parent
        End Function

        Friend Sub SetParent(ByVal parent As ComponentDefinition)
            _parent = parent
        End Sub

        Friend ReadOnly Property Element() As XmlElement
            Get
                Return _element
            End Get
        End Property

        ''' <summary>
        ''' Moves the group's element into another document (the definition it is added to).
        ''' </summary>
        Friend Sub MoveTo(ByVal doc As XmlDocument, ByVal elementName As String)
            Dim moved As XmlElement = doc.CreateElement(elementName, CdfNamespace)
            For Each child As XmlNode In _element.ChildNodes
                moved.AppendChild(doc.ImportNode(child, True))
            Next
            _element = moved
        End Sub

        Public Function Clone() As ComponentAttributeGroup
            Return New ComponentAttributeGroup(CType(_element.CloneNode(True), XmlElement))
        End Function

#Region " Attributes "

        Private Function Child(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As XmlElement
            Dim comparison As StringComparison = If(ignoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            For Each node As XmlNode In _element.ChildNodes
                If node.NodeType = XmlNodeType.Element AndAlso String.Equals(node.LocalName, name, comparison) Then Return CType(node, XmlElement)
            Next
            Return Nothing
        End Function

        Public Function IsAttributePresent(ByVal name As String) As Boolean
            Return Child(name) IsNot Nothing
        End Function

        ''' <summary>
        ''' The attribute's text, or defaultValue when the group does not hold it.
        ''' </summary>
        Public Function GetAttribute(ByVal name As String, Optional ByVal defaultValue As String = "") As String
            Dim attr As XmlElement = Child(name)
            If attr Is Nothing Then Return defaultValue
            Return attr.InnerText
        End Function

        Public Sub CreateOrUpdateAttribute(ByVal name As String, ByVal value As String)
            Dim attr As XmlElement = Child(name)
            If attr Is Nothing Then
                attr = _element.OwnerDocument.CreateElement(name, CdfNamespace)
                _element.AppendChild(attr)
            End If
            attr.InnerText = If(value, "")
        End Sub

        ''' <summary>
        ''' Changes an attribute the group holds; False when it holds none.
        ''' </summary>
        Public Function UpdateAttribute(ByVal name As String, ByVal value As String) As Boolean
            If Not IsAttributePresent(name) Then Return False
            CreateOrUpdateAttribute(name, value)
            Return True
        End Function

        ''' <summary>
        ''' Removes the attribute, found without case where ignoreCase is set.
        ''' </summary>
        Public Sub RemoveAttribute(ByVal name As String, Optional ByVal ignoreCase As Boolean = False)
            Dim attr As XmlElement = Child(name, ignoreCase)
            If attr IsNot Nothing Then _element.RemoveChild(attr)
        End Sub

        ''' <summary>
        ''' The attributes that hold text (not the structured ones such as a query), by name.
        ''' </summary>
        Public Function GetAttributes() As IDictionary
            Dim result As New Specialized.OrderedDictionary
            For Each node As XmlNode In _element.ChildNodes
                If node.NodeType = XmlNodeType.Element AndAlso Not node.ChildNodes.OfType(Of XmlElement)().Any() AndAlso Not result.Contains(node.LocalName) Then
                    result.Add(node.LocalName, node.InnerText)
                End If
            Next
            Return result
        End Function

        Public Property Name() As String
            Get
                Return GetAttribute("Name", Nothing)
            End Get
            Set(ByVal value As String)
                CreateOrUpdateAttribute("Name", value)
            End Set
        End Property

        Public Property Type() As String
            Get
                Return GetAttribute("Type", Nothing)
            End Get
            Set(ByVal value As String)
                CreateOrUpdateAttribute("Type", value)
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return GetAttribute("Table", Nothing)
            End Get
            Set(ByVal value As String)
                CreateOrUpdateAttribute("Table", value)
            End Set
        End Property

        Public Property FieldName() As String
            Get
                Return GetAttribute("Field", Nothing)
            End Get
            Set(ByVal value As String)
                CreateOrUpdateAttribute("Field", value)
            End Set
        End Property

        Public ReadOnly Property InsideControl() As String
            Get
                Return GetAttribute("InsideControl", Nothing)
            End Get
        End Property

        Public ReadOnly Property ParentControlName() As String
            Get
                Return GetAttribute("ParentControlName", Nothing)
            End Get
        End Property

#End Region

#Region " Kinds "

        Private Const ChartControlClass As String = "System.Web.UI.DataVisualization.Charting.Chart"

        ''' <summary>
        ''' Whether the component is a chart: a control whose ControlClass is the chart class.
        ''' </summary>
        Public Function IsChartControl() As Boolean
            Return GetAttribute("ControlClass") = ChartControlClass
        End Function

        ''' <summary>
        ''' Whether the component has no tag of its own on the page: a data source or a parameter
        ''' binding.
        ''' </summary>
        Public Function IsNonUICompositor() As Boolean
            Return String.Equals(Type, Constants.ComponentType.DataSource, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(Type, Constants.ComponentType.ParameterBinding, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Whether the component takes properties (passthrough attributes): the ones its tag on
        ''' the page carries to the control, so every component with a tag.
        ''' </summary>
        Public Function IsPassthroughAttributesAllowed() As Boolean
            Return Not IsNonUICompositor()
        End Function

        ''' <summary>
        ''' Whether roles can be required for the component. The roles are its RequiredRoles
        ''' property, so a component can be secured where it takes properties.
        ''' </summary>
        Public Function IsSecurable() As Boolean
            Return IsPassthroughAttributesAllowed()
        End Function

#End Region

#Region " Passthrough attributes (properties) "

        Private Function PassthroughEntries() As List(Of XmlElement)
            Dim list As New List(Of XmlElement)
            Dim container As XmlElement = Child(PassthroughElement)
            If container IsNot Nothing Then list.AddRange(container.ChildNodes.OfType(Of XmlElement)())
            Return list
        End Function

        Private Shared Function EntryPart(ByVal entry As XmlElement, ByVal part As String) As String
            Dim node As XmlElement = entry.ChildNodes.OfType(Of XmlElement)().FirstOrDefault(Function(e) e.LocalName = part)
            Return If(node Is Nothing, Nothing, node.InnerText)
        End Function

        Private Function FindEntry(ByVal name As String, ByVal ignoreCase As Boolean) As XmlElement
            Dim comparison As StringComparison = If(ignoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            Return PassthroughEntries().FirstOrDefault(Function(e) String.Equals(EntryPart(e, "Name"), name, comparison))
        End Function

        Private Shared Function ValueOf(ByVal entry As XmlElement) As PassthroughValue
            Return New PassthroughValue(EntryPart(entry, "Value"), If(EntryPart(entry, "Type"), Generated.PassThroughValueType.InlineHtmlEncoded.ToString()))
        End Function

        ''' <summary>
        ''' The properties by name, in file order.
        ''' </summary>
        Public ReadOnly Property PassthroughList() As IDictionary
            Get
                Dim result As New Specialized.OrderedDictionary
                For Each entry As XmlElement In PassthroughEntries()
                    Dim key As String = EntryPart(entry, "Name")
                    If key IsNot Nothing AndAlso Not result.Contains(key) Then result.Add(key, ValueOf(entry))
                Next
                Return result
            End Get
        End Property

        Public Function GetPropertyNames() As String()
            Return PassthroughEntries().Select(Function(e) EntryPart(e, "Name")).ToArray()
        End Function

        Public Function IsPropertyExists(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As Boolean
            Return FindEntry(name, ignoreCase) IsNot Nothing
        End Function

        ''' <summary>
        ''' The property's value and type, or Nothing when the group has no such property.
        ''' </summary>
        Public Function GetProperty(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As PassthroughValue
            Dim entry As XmlElement = FindEntry(name, ignoreCase)
            If entry Is Nothing Then Return Nothing
            Return ValueOf(entry)
        End Function

        Public Function GetRawPassthroughAttributeValueWithType(ByVal name As String, ByVal ignoreCase As Boolean) As PassthroughValue
            Return GetProperty(name, ignoreCase)
        End Function

        ''' <summary>
        ''' The properties by name, sorted by name.
        ''' </summary>
        Public Function GetSortedProperties() As IDictionary
            Return New SortedList(PassthroughList)
        End Function

        Public Function GetPropertyString(ByVal name As String, Optional ByVal ignoreCase As Boolean = False, Optional ByVal defaultValue As String = "") As String
            Dim value As PassthroughValue = GetProperty(name, ignoreCase)
            If value Is Nothing Then Return defaultValue
            Return value.GetRawValue()
        End Function

        ''' <summary>
        ''' Sets the property's value and type (the default type, InlineHtmlEncoded, is not
        ''' written), adding the property when the group has none of that name.
        ''' </summary>
        Public Sub CreateOrUpdatePassthroughAttribute(ByVal name As String, ByVal value As String, Optional ByVal type As String = Nothing)
            Dim doc As XmlDocument = _element.OwnerDocument
            Dim entry As XmlElement = FindEntry(name, False)
            If entry Is Nothing Then
                Dim container As XmlElement = Child(PassthroughElement)
                If container Is Nothing Then
                    container = doc.CreateElement(PassthroughElement, CdfNamespace)
                    _element.AppendChild(container)
                End If
                entry = doc.CreateElement("Attribute", CdfNamespace)
                container.AppendChild(entry)
                entry.AppendChild(doc.CreateElement("Name", CdfNamespace)).InnerText = name
                entry.AppendChild(doc.CreateElement("Value", CdfNamespace))
            End If
            Dim valueNode As XmlElement = entry.ChildNodes.OfType(Of XmlElement)().First(Function(e) e.LocalName = "Value")
            valueNode.InnerText = If(value, "")
            Dim typeNode As XmlElement = entry.ChildNodes.OfType(Of XmlElement)().FirstOrDefault(Function(e) e.LocalName = "Type")
            If String.IsNullOrEmpty(type) OrElse type = Generated.PassThroughValueType.InlineHtmlEncoded.ToString() Then
                If typeNode IsNot Nothing Then entry.RemoveChild(typeNode)
            Else
                If typeNode Is Nothing Then typeNode = CType(entry.AppendChild(doc.CreateElement("Type", CdfNamespace)), XmlElement)
                typeNode.InnerText = type
            End If
        End Sub

        Public Sub CreateOrUpdatePassthroughAttribute(ByVal name As String, ByVal value As String, ByVal type As Generated.PassThroughValueType)
            CreateOrUpdatePassthroughAttribute(name, value, type.ToString())
        End Sub

        ''' <summary>
        ''' Sets the property under the name it is found by (case ignored with ignoreCase), keeping
        ''' its type.
        ''' </summary>
        Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, ByVal ignoreCase As Boolean)
            Dim existing As XmlElement = FindEntry(name, ignoreCase)
            If existing Is Nothing Then
                CreateOrUpdatePassthroughAttribute(name, value)
            Else
                CreateOrUpdatePassthroughAttribute(EntryPart(existing, "Name"), value, EntryPart(existing, "Type"))
            End If
        End Sub

        Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, ByVal type As String, ByVal ignoreCase As Boolean)
            Dim existing As XmlElement = FindEntry(name, ignoreCase)
            CreateOrUpdatePassthroughAttribute(If(existing Is Nothing, name, EntryPart(existing, "Name")), value, type)
        End Sub

        Public Sub AddOrModifyProperty(ByVal name As String, ByVal value As String, ByVal type As Generated.PassThroughValueType, ByVal ignoreCase As Boolean)
            AddOrModifyProperty(name, value, type.ToString(), ignoreCase)
        End Sub

        Public Sub RemoveProperty(ByVal name As String, Optional ByVal ignoreCase As Boolean = False)
            Dim entry As XmlElement = FindEntry(name, ignoreCase)
            If entry IsNot Nothing Then entry.ParentNode.RemoveChild(entry)
        End Sub

#End Region

#Region " Structured parts (joins, selects, order, filters, queries, events) "

        ''' <summary>
        ''' The generated type whose elements this group holds: SelfType for Self, otherwise
        ''' ContainedComponentType.
        ''' </summary>
        Private Function Schema() As System.Type
            Return If(_element.LocalName = "Self", GetType(Generated.SelfType), GetType(Generated.ContainedComponentType))
        End Function

        ''' <summary>
        ''' The element names a property of the generated type is written under.
        ''' </summary>
        Private Function ElementNames(ByVal propertyName As String) As String()
            Dim pi As Reflection.PropertyInfo = Schema().GetProperty(propertyName)
            Dim elements() As Object = pi.GetCustomAttributes(GetType(XmlElementAttribute), False)
            If elements.Length = 0 Then Return New String() {pi.Name}
            Return elements.Cast(Of XmlElementAttribute)().Select(Function(e) If(String.IsNullOrEmpty(e.ElementName), pi.Name, e.ElementName)).ToArray()
        End Function

        ''' <summary>
        ''' The serializers by root element name, each made once: the framework does not cache a
        ''' serializer built with a root override, and every part read or written needs one.
        ''' </summary>
        Private Shared ReadOnly Serializers As New Dictionary(Of String, XmlSerializer)

        Private Function Serializer() As XmlSerializer
            SyncLock Serializers
                Dim result As XmlSerializer = Nothing
                If Not Serializers.TryGetValue(_element.LocalName, result) Then
                    result = New XmlSerializer(Schema(), New XmlRootAttribute(_element.LocalName) With {.Namespace = CdfNamespace})
                    Serializers.Add(_element.LocalName, result)
                End If
                Return result
            End SyncLock
        End Function

        ''' <summary>
        ''' Reads one structured part through the generated type; Nothing when the group lacks it.
        ''' </summary>
        Private Function ReadPart(ByVal propertyName As String) As Object
            Dim names() As String = ElementNames(propertyName)
            Dim part As XmlElement = _element.OwnerDocument.CreateElement(_element.LocalName, CdfNamespace)
            For Each node As XmlElement In _element.ChildNodes.OfType(Of XmlElement)().Where(Function(e) names.Contains(e.LocalName))
                part.AppendChild(node.CloneNode(True))
            Next
            If Not part.HasChildNodes Then Return Nothing
            Using reader As New XmlNodeReader(part)
                Return Schema().GetProperty(propertyName).GetValue(Serializer().Deserialize(reader), Nothing)
            End Using
        End Function

        ''' <summary>
        ''' Replaces one structured part with the value written through the generated type;
        ''' Nothing removes it.
        ''' </summary>
        Private Sub WritePart(ByVal propertyName As String, ByVal value As Object)
            Dim names() As String = ElementNames(propertyName)
            For Each node As XmlElement In _element.ChildNodes.OfType(Of XmlElement)().Where(Function(e) names.Contains(e.LocalName)).ToList()
                _element.RemoveChild(node)
            Next
            If value Is Nothing Then Return
            Dim holder As Object = Activator.CreateInstance(Schema())
            Schema().GetProperty(propertyName).SetValue(holder, value, Nothing)
            Dim written As New XmlDocument()
            Using writer As XmlWriter = written.CreateNavigator().AppendChild()
                Serializer().Serialize(writer, holder)
            End Using
            For Each node As XmlElement In written.DocumentElement.ChildNodes.OfType(Of XmlElement)().Where(Function(e) names.Contains(e.LocalName))
                _element.AppendChild(_element.OwnerDocument.ImportNode(node, True))
            Next
        End Sub

        Public Property Joins() As Generated.JoinsListType()
            Get
                Return CType(ReadPart("Joins"), Generated.JoinsListType())
            End Get
            Set(ByVal value As Generated.JoinsListType())
                WritePart("Joins", value)
            End Set
        End Property

        Public Property Selects() As Generated.SelectType()
            Get
                Return CType(ReadPart("Selects"), Generated.SelectType())
            End Get
            Set(ByVal value As Generated.SelectType())
                WritePart("Selects", value)
            End Set
        End Property

        Public Property OrderBys() As Generated.OrderByType()
            Get
                Return CType(ReadPart("OrderBys"), Generated.OrderByType())
            End Get
            Set(ByVal value As Generated.OrderByType())
                WritePart("OrderBys", value)
            End Set
        End Property

        Public Property ControlsToFilter() As Generated.ControlToFilterType()
            Get
                Return CType(ReadPart("ControlsToFilter"), Generated.ControlToFilterType())
            End Get
            Set(ByVal value As Generated.ControlToFilterType())
                WritePart("ControlsToFilter", value)
            End Set
        End Property

        Public Property Cluster() As Generated.ClusterType
            Get
                Return CType(ReadPart("Cluster"), Generated.ClusterType)
            End Get
            Set(ByVal value As Generated.ClusterType)
                WritePart("Cluster", value)
            End Set
        End Property

        Public Property Querys() As Generated.QueryType()
            Get
                Return CType(ReadPart("Querys"), Generated.QueryType())
            End Get
            Set(ByVal value As Generated.QueryType())
                WritePart("Querys", value)
            End Set
        End Property

        Public Function HasQuerys() As Boolean
            Dim q As Generated.QueryType() = Querys
            Return q IsNot Nothing AndAlso q.Length > 0
        End Function

        ''' <summary>
        ''' Adds a query joining a field of this component's table (the left side: table and
        ''' column) to a field of another control (the right side: control and column), over the
        ''' named foreign key.
        ''' </summary>
        Public Sub AddQuery(ByVal foreignKeyName As String, ByVal tableName As String, ByVal columnName As String, ByVal parentControlName As String, ByVal parentColumnName As String)
            Dim list As New List(Of Generated.QueryType)
            Dim q As Generated.QueryType() = Querys
            If q IsNot Nothing Then list.AddRange(q)
            list.Add(New Generated.QueryType With {
                .ForeignKeyName = foreignKeyName,
                .LeftQueryContent = New Generated.QueryContentType With {.Type = QueryContentTypeType.TableField, .Prefix = tableName, .Suffix = columnName},
                .RightQueryContent = New Generated.QueryContentType With {.Type = QueryContentTypeType.Control, .Prefix = parentControlName, .Suffix = parentColumnName}})
            Querys = list.ToArray()
        End Sub

        ''' <summary>
        ''' Points the queries' control sides that name the renamed control (the driver) at its
        ''' new name.
        ''' </summary>
        Public Sub RenameDriverInQuery(ByVal oldName As String, ByVal newName As String)
            Dim q As Generated.QueryType() = Querys
            If q Is Nothing Then Return
            Dim changed As Boolean = False
            For Each query As Generated.QueryType In q
                For Each side As Generated.QueryContentType In New Generated.QueryContentType() {query.LeftQueryContent, query.RightQueryContent}
                    If side IsNot Nothing AndAlso side.Type = QueryContentTypeType.Control AndAlso String.Equals(side.Prefix, oldName, StringComparison.OrdinalIgnoreCase) Then
                        side.Prefix = newName
                        changed = True
                    End If
                Next
            Next
            If changed Then Querys = q
        End Sub

        ''' <summary>
        ''' Renames a field (case ignored) in the selects.
        ''' </summary>
        Public Sub UpdateSelectField(ByVal oldField As String, ByVal newField As String)
            Dim list As Generated.SelectType() = Selects
            If list Is Nothing Then Return
            For Each item As Generated.SelectType In list
                If String.Equals(item.Field, oldField, StringComparison.OrdinalIgnoreCase) Then item.Field = newField
            Next
            Selects = list
        End Sub

        ''' <summary>
        ''' Renames a field (case ignored) on the "left" or "right" side of the joins.
        ''' </summary>
        Public Sub UpdateJoinField(ByVal oldField As String, ByVal newField As String, ByVal side As String)
            Dim list As Generated.JoinsListType() = Joins
            If list Is Nothing Then Return
            RenameJoinField(list, oldField, newField, side)
            Joins = list
        End Sub

        ''' <summary>
        ''' Renames a field (case ignored) on the "left" or "right" side of the joins of the
        ''' controls to filter.
        ''' </summary>
        Public Sub UpdateControlToFilterJoinsField(ByVal oldField As String, ByVal newField As String, ByVal side As String)
            Dim list As Generated.ControlToFilterType() = ControlsToFilter
            If list Is Nothing Then Return
            For Each control As Generated.ControlToFilterType In list
                If control.JoinList IsNot Nothing Then RenameJoinField(control.JoinList, oldField, newField, side)
            Next
            ControlsToFilter = list
        End Sub

        Private Shared Sub RenameJoinField(ByVal lists As Generated.JoinsListType(), ByVal oldField As String, ByVal newField As String, ByVal side As String)
            Dim leftSide As Boolean = String.Equals(side, "left", StringComparison.OrdinalIgnoreCase)
            For Each joinList As Generated.JoinsListType In lists
                If joinList.Join Is Nothing Then Continue For
                For Each join As Generated.JoinType In joinList.Join
                    Dim content As Generated.JoinContentType = If(leftSide, join.LeftJoinContent, join.RightJoinContent)
                    If content IsNot Nothing AndAlso String.Equals(content.Field, oldField, StringComparison.OrdinalIgnoreCase) Then content.Field = newField
                Next
            Next
        End Sub

        Public Sub RemoveQuerys()
            Querys = Nothing
        End Sub

        ''' <summary>
        ''' The queries as tables of ForeignKeyName, LeftQueryContent and RightQueryContent, each
        ''' side a table of Type, Prefix and Suffix.
        ''' </summary>
        Public Function GetQuerys() As ArrayList
            Dim result As New ArrayList
            Dim q As Generated.QueryType() = Querys
            If q Is Nothing Then Return result
            For Each query As Generated.QueryType In q
                Dim entry As New Hashtable
                entry("ForeignKeyName") = query.ForeignKeyName
                If query.LeftQueryContent IsNot Nothing Then entry("LeftQueryContent") = ContentTable(query.LeftQueryContent)
                If query.RightQueryContent IsNot Nothing Then entry("RightQueryContent") = ContentTable(query.RightQueryContent)
                result.Add(entry)
            Next
            Return result
        End Function

        Private Shared Function ContentTable(ByVal content As Generated.QueryContentType) As Hashtable
            Dim table As New Hashtable
            table("Type") = content.Type.ToString()
            table("Prefix") = content.Prefix
            table("Suffix") = content.Suffix
            Return table
        End Function

        ''' <summary>
        ''' The control the component's queries point at, Nothing without queries.
        ''' </summary>
        Public Function GetQueryControlName() As String
            Dim queries As Generated.QueryType() = Querys
            If queries Is Nothing OrElse queries.Length = 0 Then Return Nothing
            Dim right As Generated.QueryContentType = queries.Select(Function(q) q.RightQueryContent).FirstOrDefault(Function(c) c IsNot Nothing AndAlso c.Type = QueryContentTypeType.Control)
            Return If(right Is Nothing, Nothing, right.Prefix)
        End Function

        ''' <summary>
        ''' The component's event bindings as producer/consumer pairs.
        ''' </summary>
        Public Function GetAllEventBindings() As ArrayList
            Dim result As New ArrayList
            Dim bindings As Generated.EventBindingType() = EventBindings
            If bindings IsNot Nothing Then
                For Each binding As Generated.EventBindingType In bindings
                    result.Add(New ComponentDefinitionTypes.ProducerConsumerPair(binding.Producer, binding.Consumer))
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Replaces the component's event bindings by the producer/consumer pairs; Nothing or no
        ''' pairs removes them.
        ''' </summary>
        Friend Sub SetAllEventBindings(ByVal bindings As ArrayList)
            If bindings Is Nothing OrElse bindings.Count = 0 Then
                EventBindings = Nothing
            Else
                EventBindings = bindings.Cast(Of ComponentDefinitionTypes.ProducerConsumerPair)().Select(Function(p) New Generated.EventBindingType With {.Producer = p.Producer, .Consumer = p.Consumer}).ToArray()
            End If
        End Sub

        Public Sub UpdateQueryLeftSuffix(ByVal suffix As String)
            UpdateQuerySuffix(suffix, True)
        End Sub

        Public Sub UpdateQueryRightSuffix(ByVal suffix As String)
            UpdateQuerySuffix(suffix, False)
        End Sub

        ''' <summary>
        ''' Sets the column (suffix) of the left or right side of every query.
        ''' </summary>
        Private Sub UpdateQuerySuffix(ByVal suffix As String, ByVal leftSide As Boolean)
            Dim q As Generated.QueryType() = Querys
            If q Is Nothing Then Return
            For Each query As Generated.QueryType In q
                Dim side As Generated.QueryContentType = If(leftSide, query.LeftQueryContent, query.RightQueryContent)
                If side IsNot Nothing Then side.Suffix = suffix
            Next
            Querys = q
        End Sub

        ''' <summary>
        ''' The foreign key of the first query, "" without queries.
        ''' </summary>
        Public Function GetQueryFK() As String
            Dim q As Generated.QueryType() = Querys
            If q Is Nothing OrElse q.Length = 0 Then Return ""
            Return q(0).ForeignKeyName
        End Function

        ''' <summary>
        ''' The field value enumerations (the SpecifiedItems list) as DictionaryEntry of item value
        ''' and text, in file order; Nothing when the group has no list.
        ''' </summary>
        Public Function GetFVEnumerations() As ArrayList
            Dim items As Generated.NameValueType() = CType(ReadPart("SpecifiedItems"), Generated.NameValueType())
            If items Is Nothing Then Return Nothing
            Return New ArrayList(items.Select(Function(i) New DictionaryEntry(i.Name, i.Value)).ToArray())
        End Function

        ''' <summary>
        ''' Replaces the field value enumerations with the DictionaryEntry items (value, text);
        ''' Nothing removes the list, an empty list is kept empty.
        ''' </summary>
        Public Sub CreateOrUpdateFVEnumerations(ByVal enumerations As ArrayList)
            If enumerations Is Nothing Then
                WritePart("SpecifiedItems", Nothing)
                Return
            End If
            WritePart("SpecifiedItems", enumerations.Cast(Of DictionaryEntry)().Select(Function(e) New Generated.NameValueType With {.Name = CStr(e.Key), .Value = CStr(e.Value)}).ToArray())
        End Sub

        Public Property SubstitutionVariables() As Generated.SubstitutionsTypeVariable()
            Get
                Return CType(ReadPart("Substitutions"), Generated.SubstitutionsTypeVariable())
            End Get
            Set(ByVal value As Generated.SubstitutionsTypeVariable())
                WritePart("Substitutions", value)
            End Set
        End Property

        ''' <summary>
        ''' Whether one of the component's event bindings has it as the producer.
        ''' </summary>
        Public ReadOnly Property IsEventProducer() As Boolean
            Get
                Dim bindings As Generated.EventBindingType() = EventBindings
                Return bindings IsNot Nothing AndAlso bindings.Any(Function(b) String.Equals(b.Producer, Name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public ReadOnly Property IsEventConsumer() As Boolean
            Get
                Dim bindings As Generated.EventBindingType() = EventBindings
                Return bindings IsNot Nothing AndAlso bindings.Any(Function(b) String.Equals(b.Consumer, Name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Property EventBindings() As Generated.EventBindingType()
            Get
                Return CType(ReadPart("EventBindings"), Generated.EventBindingType())
            End Get
            Set(ByVal value As Generated.EventBindingType())
                WritePart("EventBindings", value)
            End Set
        End Property

        ''' <summary>
        ''' Whether the component sits in a repeater's item template (xs:boolean text).
        ''' </summary>
        Public Property InsideItemTemplate() As Boolean
            Get
                Dim result As Boolean
                Return Boolean.TryParse(GetAttribute("InsideItemTemplate"), result) AndAlso result
            End Get
            Set(ByVal value As Boolean)
                CreateOrUpdateAttribute("InsideItemTemplate", value.ToString().ToLowerInvariant())
            End Set
        End Property

#End Region

#Region " Query "

        Public Function HasQueryDefinition() As Boolean
            Return IsAttributePresent("QueryDefinition")
        End Function

        ''' <summary>
        ''' The group's query (as GetQueryDefinition reads it), Nothing when it has none; setting
        ''' Nothing removes it.
        ''' </summary>
        Public Property QueryDefinition() As ComponentDefinitionTypes.QueryDefinition
            Get
                Return GetQueryDefinition()
            End Get
            Set(ByVal value As ComponentDefinitionTypes.QueryDefinition)
                WritePart("QueryDefinition", ToXmlQuery(value))
            End Set
        End Property

        ''' <summary>
        ''' The query as the generated type: the table aliases, the where clauses from their
        ''' attribute tables and the operators between them.
        ''' </summary>
        Private Shared Function ToXmlQuery(ByVal query As ComponentDefinitionTypes.QueryDefinition) As Generated.QueryDefinitionType
            If query Is Nothing Then Return Nothing
            Dim result As New Generated.QueryDefinitionType With {.Description = query.Description}
            Dim aliases As IDictionary = query.GetAllTableAliases()
            If aliases IsNot Nothing AndAlso aliases.Count > 0 Then
                result.TableAliases = aliases.Cast(Of DictionaryEntry)().Select(Function(e) New Generated.AliasType With {.AliasName = CStr(e.Key), .TableName = CStr(e.Value)}).ToArray()
            End If
            Dim clauses As New List(Of Generated.WhereClauseType)
            For Each entry As DictionaryEntry In query.whereClauses
                Dim attributes As IDictionary = CType(entry.Value, IDictionary)
                Dim clause As New Generated.WhereClauseType With {.Position = CStr(If(attributes("Position"), entry.Key)), .Field = CStr(attributes("Field")), .TableAlias = CStr(attributes("TableAlias")), .ForeignKey = CStr(attributes("ForeignKey"))}
                If attributes.Contains("Operator") Then clause.Operator = FromXmlText(clause.Operator.GetType(), CStr(attributes("Operator")))
                If attributes.Contains("Operand.Type") OrElse attributes.Contains("Operand.Value") Then
                    clause.Operand = New Generated.OperandType With {.Value = CStr(attributes("Operand.Value"))}
                    If attributes.Contains("Operand.Type") Then clause.Operand.Type = FromXmlText(GetType(Generated.OperandValueType), CStr(attributes("Operand.Type")))
                End If
                If attributes.Contains("CompareDFKA") Then clause.CompareDFKA = FromXmlText(clause.CompareDFKA.GetType(), CStr(attributes("CompareDFKA")))
                If attributes.Contains("IgnoreBlankString") Then clause.IgnoreBlankString = FromXmlText(clause.IgnoreBlankString.GetType(), CStr(attributes("IgnoreBlankString")))
                clauses.Add(clause)
            Next
            If clauses.Count > 0 Then result.WhereClause = clauses.ToArray()
            If query.Operators.Count > 0 Then
                result.Operators = query.Operators.Cast(Of DictionaryEntry)().Select(Function(e) New Generated.OperatorsType With {.Position = CStr(e.Key), .Operatr = CStr(e.Value)}).ToArray()
            End If
            Return result
        End Function

        ''' <summary>
        ''' The enum member written as the text (its XmlEnum name or its own name).
        ''' </summary>
        Private Shared Function FromXmlText(ByVal enumType As System.Type, ByVal text As String) As Object
            For Each value As [Enum] In [Enum].GetValues(enumType)
                If XmlText(value) = text OrElse value.ToString() = text Then Return value
            Next
            Throw New ArgumentException(text & " is no " & enumType.Name)
        End Function

        ''' <summary>
        ''' The group's query as a QueryDefinition: its table aliases, where clauses (keyed by
        ''' position, with the attribute names the query editors use; the operator as its XML text)
        ''' and the operators between them. Nothing when the group has no query.
        ''' </summary>
        Public Function GetQueryDefinition() As ComponentDefinitionTypes.QueryDefinition
            Dim source As Generated.QueryDefinitionType = CType(ReadPart("QueryDefinition"), Generated.QueryDefinitionType)
            If source Is Nothing Then Return Nothing
            Dim query As New ComponentDefinitionTypes.QueryDefinition
            query.Description = source.Description
            If source.TableAliases IsNot Nothing Then
                For Each tableAlias As Generated.AliasType In source.TableAliases
                    query.AddTableAlias(tableAlias.AliasName, tableAlias.TableName)
                Next
            End If
            If source.WhereClause IsNot Nothing Then
                For Each clause As Generated.WhereClauseType In source.WhereClause
                    Dim attributes As New Hashtable
                    If clause.Field IsNot Nothing Then attributes("Field") = clause.Field
                    If clause.Position IsNot Nothing Then attributes("Position") = clause.Position
                    attributes("Operator") = XmlText(clause.Operator)
                    If clause.TableAlias IsNot Nothing Then attributes("TableAlias") = clause.TableAlias
                    If clause.Operand IsNot Nothing Then
                        attributes("Operand.Type") = clause.Operand.Type.ToString()
                        attributes("Operand.Value") = clause.Operand.Value
                    End If
                    If clause.ForeignKey IsNot Nothing Then attributes("ForeignKey") = clause.ForeignKey
                    attributes("CompareDFKA") = clause.CompareDFKA.ToString()
                    attributes("IgnoreBlankString") = clause.IgnoreBlankString.ToString()
                    query.AddWhereClause(Int32.Parse(clause.Position), attributes, True)
                Next
            End If
            If source.Operators IsNot Nothing Then
                For Each op As Generated.OperatorsType In source.Operators
                    query.AddOperator(Int32.Parse(op.Position), op.Operatr)
                Next
            End If
            query.UpdateSortedList()
            Return query
        End Function

        ''' <summary>
        ''' An enum member's text in the XML: its XmlEnum name where it has one.
        ''' </summary>
        Private Shared Function XmlText(ByVal value As [Enum]) As String
            Dim field As Reflection.FieldInfo = value.GetType().GetField(value.ToString())
            Dim xmlEnum() As Object = field.GetCustomAttributes(GetType(XmlEnumAttribute), False)
            If xmlEnum.Length > 0 Then Return CType(xmlEnum(0), XmlEnumAttribute).Name
            Return value.ToString()
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A property value with its type (a PassThroughValueType name).
    ''' </summary>
    Public Class PassthroughValue

        Private ReadOnly _value As String
        Private ReadOnly _type As String

        Public Sub New(ByVal value As String, ByVal type As String)
            _value = value
            _type = type
        End Sub

        Public Sub New(ByVal value As String, ByVal type As Generated.PassThroughValueType)
            Me.New(value, type.ToString())
        End Sub

        Public ReadOnly Property Value() As String
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property Type() As String
            Get
                Return _type
            End Get
        End Property

        ''' <summary>
        ''' The value as the file holds it.
        ''' </summary>
        Public Function GetRawValue() As String
            Return _value
        End Function

        Public Overrides Function ToString() As String
            Return _value
        End Function

    End Class

End Namespace
