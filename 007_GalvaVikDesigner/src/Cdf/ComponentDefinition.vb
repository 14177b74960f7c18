Imports System.IO
Imports System.Xml

Namespace Cdf

    ''' <summary>
    ''' A component definition file (CDF), the document of Generated.ComponentDefinition: its Self
    ''' attributes and its contained components (compositors), each a ComponentAttributeGroup, kept
    ''' by name in file order. Elements it does not know are kept as they are.
    ''' </summary>
    Public Class ComponentDefinition

        Private Shared ReadOnly RootOrder As String() = {"Generator", "Version", "Self", "ComposedOf", "LayoutDefinition", "PageDefinition"}

        Private _doc As XmlDocument
        Private _self As ComponentAttributeGroup
        Private _groups As Specialized.OrderedDictionary
        Private _cdfPath As String

        ''' <summary>
        ''' A new definition, of the designer's version (a file without one counts as made before 6.2).
        ''' </summary>
        Public Sub New()
            FromStrXml("<ComponentDefinition xmlns=""" & ComponentAttributeGroup.CdfNamespace & """><Generator>GalvaVik Designer</Generator><Version>" & SharedUtils.GetVersionMajorMinorBuild() & "</Version><Self /></ComponentDefinition>")
        End Sub

        ''' <summary>
        ''' Reads the definition from the file; a missing file throws FileNotFoundException.
        ''' </summary>
        Public Sub New(ByVal filePath As String)
            FromStrXml(File.ReadAllText(filePath))
            _cdfPath = filePath
        End Sub

        ''' <summary>
        ''' A new definition whose Self holds the given attributes.
        ''' </summary>
        Public Sub New(ByVal selfAttributes As ComponentAttributeGroup)
            Me.New()
            RenewSelf(selfAttributes)
        End Sub

        ''' <summary>
        ''' Replaces the Self element by the given attributes; what the old one held is dropped.
        ''' </summary>
        Public Sub RenewSelf(ByVal selfAttributes As ComponentAttributeGroup)
            selfAttributes.MoveTo(_doc, "Self")
            _doc.DocumentElement.ReplaceChild(selfAttributes.Element, _self.Element)
            _self = selfAttributes
        End Sub

        Friend ReadOnly Property Document() As XmlDocument
            Get
                Return _doc
            End Get
        End Property

        Public Shared Function FromFile(ByVal filePath As String) As ComponentDefinition
            Return New ComponentDefinition(filePath)
        End Function

        Public Shared Function GetCompDefFromXMLStr(ByVal xml As String) As ComponentDefinition
            Dim cdf As New ComponentDefinition
            cdf.FromStrXml(xml)
            Return cdf
        End Function

        ''' <summary>
        ''' True when the file exists and holds a component definition.
        ''' </summary>
        Public Shared Function IsFileOK(ByVal file As FileInfo) As Boolean
            If file Is Nothing OrElse Not file.Exists Then Return False
            Try
                Return New ComponentDefinition(file.FullName) IsNot Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads the definition from its XML; XML that is no component definition throws
        ''' XmlException.
        ''' </summary>
        Public Sub FromStrXml(ByVal xml As String)
            Dim doc As New XmlDocument()
            doc.XmlResolver = Nothing
            doc.LoadXml(xml)
            If doc.DocumentElement.LocalName <> "ComponentDefinition" OrElse doc.DocumentElement.NamespaceURI <> ComponentAttributeGroup.CdfNamespace Then
                Throw New XmlException("Not a component definition: " & doc.DocumentElement.Name)
            End If
            _doc = doc
            _self = New ComponentAttributeGroup(RootChild("Self", True))
            _groups = New Specialized.OrderedDictionary(StringComparer.OrdinalIgnoreCase)
            Dim composedOf As XmlElement = RootChild("ComposedOf", False)
            If composedOf IsNot Nothing Then
                For Each element As XmlElement In composedOf.ChildNodes.OfType(Of XmlElement)()
                    Dim group As New ComponentAttributeGroup(element)
                    group.SetParent(Me)
                    If group.Name IsNot Nothing AndAlso Not _groups.Contains(group.Name) Then _groups.Add(group.Name, group)
                Next
            End If
        End Sub

        Public Function ToStrXml() As String
            Dim composedOf As XmlElement = RootChild("ComposedOf", _groups.Count > 0)
            If composedOf IsNot Nothing Then
                composedOf.RemoveAll()
                For Each group As ComponentAttributeGroup In _groups.Values
                    If group.Element.OwnerDocument IsNot _doc Then group.MoveTo(_doc, "ContainedComponent")
                    composedOf.AppendChild(group.Element)
                Next
                If _groups.Count = 0 Then _doc.DocumentElement.RemoveChild(composedOf)
            End If
            Using writer As New Utf8StringWriter
                Using xw As XmlWriter = XmlWriter.Create(writer, New XmlWriterSettings With {.Indent = True})
                    _doc.Save(xw)
                End Using
                Return writer.ToString()
            End Using
        End Function

        ''' <summary>
        ''' Writes the definition to the file, which from then on is this definition's path.
        ''' </summary>
        Public Sub PrintToFile(ByVal filePath As String)
            File.WriteAllText(filePath, ToStrXml(), Text.Encoding.UTF8)
            _cdfPath = filePath
        End Sub

        Public Function GetCdfPath() As String
            Return _cdfPath
        End Function

        Public Function Clone() As ComponentDefinition
            Dim copy As ComponentDefinition = GetCompDefFromXMLStr(ToStrXml())
            copy._cdfPath = _cdfPath
            Return copy
        End Function

        ''' <summary>
        ''' The root's child of that name; made in schema order where create is set.
        ''' </summary>
        Private Function RootChild(ByVal name As String, ByVal create As Boolean) As XmlElement
            Dim root As XmlElement = _doc.DocumentElement
            Dim found As XmlElement = root.ChildNodes.OfType(Of XmlElement)().FirstOrDefault(Function(e) e.LocalName = name)
            If found IsNot Nothing OrElse Not create Then Return found
            found = _doc.CreateElement(name, ComponentAttributeGroup.CdfNamespace)
            Dim rank As Integer = Array.IndexOf(RootOrder, name)
            Dim before As XmlElement = root.ChildNodes.OfType(Of XmlElement)().FirstOrDefault(Function(e) Array.IndexOf(RootOrder, e.LocalName) > rank)
            If before Is Nothing Then root.AppendChild(found) Else root.InsertBefore(found, before)
            Return found
        End Function

        Private Function RootText(ByVal name As String) As String
            Dim element As XmlElement = RootChild(name, False)
            Return If(element Is Nothing, Nothing, element.InnerText)
        End Function

#Region " Version "

        ''' <summary>
        ''' The designer version that wrote the file; a file without one counts as 0.0.
        ''' </summary>
        Public Function GetVersion() As Version
            Dim v As Version = Nothing
            If Version.TryParse(RootText("Version"), v) Then Return v
            Return New Version(0, 0)
        End Function

        Public Function GetVersionInString() As String
            Dim v As Version = GetVersion()
            Return v.Major & "." & v.Minor & "." & Math.Max(v.Build, 0)
        End Function

        Public Sub SetVersion(ByVal ver As Version)
            RootChild("Version", True).InnerText = ver.ToString()
        End Sub

#End Region

#Region " Self attributes "

        Public Function GetSelfAttribute(ByVal name As String, Optional ByVal defaultValue As String = "") As String
            Return _self.GetAttribute(name, defaultValue)
        End Function

        Public Function IsSelfAttributeExisting(ByVal name As String) As Boolean
            Return _self.IsAttributePresent(name)
        End Function

        Public Sub CreateOrUpdateSelfAttribute(ByVal name As String, ByVal value As String)
            _self.CreateOrUpdateAttribute(name, value)
        End Sub

        ''' <summary>
        ''' Changes an attribute the Self element already holds; False when it holds none.
        ''' </summary>
        Public Function UpdateSelfAttribute(ByVal name As String, ByVal value As String) As Boolean
            Return _self.UpdateAttribute(name, value)
        End Function

        Public Sub RemoveSelfAttribute(ByVal name As String)
            _self.RemoveAttribute(name)
        End Sub

        Public Function GetMasterLayout() As String
            Return _self.GetAttribute("MasterLayout", Nothing)
        End Function

        Public Function GetLayoutPath() As String
            Return _self.GetAttribute("Layout", Nothing)
        End Function

        Public Function GetDeviceSize() As String
            Return _self.GetAttribute("DeviceSize", Nothing)
        End Function

#End Region

#Region " Layout and page definitions "

        Public Function GetLayoutDefinition() As String
            Return RootText("LayoutDefinition")
        End Function

        ''' <summary>
        ''' Replaces the layout definition. The callers' second argument does not change what is
        ''' stored.
        ''' </summary>
        Public Sub SetLayoutDefinition(ByVal layoutDefinition As String, Optional ByVal changed As Boolean = True)
            RootChild("LayoutDefinition", True).InnerText = If(layoutDefinition, "")
        End Sub

        Public Function GetPageDefinition() As String
            Return RootText("PageDefinition")
        End Function

        Public Sub SetPageDefinition(ByVal pageDefinition As String, Optional ByVal changed As Boolean = True)
            RootChild("PageDefinition", True).InnerText = If(pageDefinition, "")
        End Sub

#End Region

#Region " Contained components "

        ''' <summary>
        ''' The contained components by name (case ignored), in file order. Groups added here are
        ''' written with the definition.
        ''' </summary>
        Public Function GetAttributeGroups() As IDictionary
            Return _groups
        End Function

        Public ReadOnly Property subComponentAttributeGroups() As IDictionary
            Get
                Return _groups
            End Get
        End Property

        Public Function IsCompositorExisting(ByVal name As String) As Boolean
            Return name IsNot Nothing AndAlso _groups.Contains(name)
        End Function

        ''' <summary>
        ''' The named component, or Nothing. Names are matched without case either way.
        ''' </summary>
        Public Function GetCompositor(ByVal name As String, Optional ByVal ignoreCase As Boolean = False) As ComponentAttributeGroup
            If Not IsCompositorExisting(name) Then Return Nothing
            Return CType(_groups(name), ComponentAttributeGroup)
        End Function

        ''' <summary>
        ''' The components of that Type (case ignored); all of them for an empty type.
        ''' </summary>
        Public Function GetCompositors(ByVal type As String) As ComponentAttributeGroup()
            Return _groups.Values.Cast(Of ComponentAttributeGroup)().Where(Function(g) String.IsNullOrEmpty(type) OrElse String.Equals(g.Type, type, StringComparison.OrdinalIgnoreCase)).ToArray()
        End Function

        ''' <summary>
        ''' Adds the component under the name, replacing one of that name.
        ''' </summary>
        Public Sub AddCompositor(ByVal name As String, ByVal group As ComponentAttributeGroup)
            group.SetParent(Me)
            If _groups.Contains(name) Then _groups.Remove(name)
            _groups.Add(name, group)
        End Sub

        ''' <summary>
        ''' Puts the component under the name, in the place of one of that name if there is one.
        ''' </summary>
        Public Sub AddOrUpdateCompositor(ByVal name As String, ByVal group As ComponentAttributeGroup)
            group.SetParent(Me)
            If Not _groups.Contains(name) Then
                _groups.Add(name, group)
                Return
            End If
            Dim index As Integer = _groups.Keys.Cast(Of String)().ToList().FindIndex(Function(k) String.Equals(k, name, StringComparison.OrdinalIgnoreCase))
            _groups.RemoveAt(index)
            _groups.Insert(index, name, group)
        End Sub

        ''' <summary>
        ''' Gives a component another name in its place; False when there is none of the old name
        ''' or one of the new name.
        ''' </summary>
        Public Function RenameCompositor(ByVal oldName As String, ByVal newName As String) As Boolean
            If Not IsCompositorExisting(oldName) OrElse IsCompositorExisting(newName) Then Return False
            Dim group As ComponentAttributeGroup = GetCompositor(oldName)
            group.Name = newName
            Dim index As Integer = _groups.Keys.Cast(Of String)().ToList().FindIndex(Function(k) String.Equals(k, oldName, StringComparison.OrdinalIgnoreCase))
            _groups.RemoveAt(index)
            _groups.Insert(index, newName, group)
            Return True
        End Function

        ''' <summary>
        ''' Changes an attribute the component holds; False when it or the attribute is missing.
        ''' </summary>
        Public Function UpdateCompositorAttribute(ByVal compositorName As String, ByVal attributeName As String, ByVal value As String) As Boolean
            Return IsCompositorExisting(compositorName) AndAlso GetCompositor(compositorName).UpdateAttribute(attributeName, value)
        End Function

        Public Sub RemoveCompositorAttribute(ByVal compositorName As String, ByVal attributeName As String)
            If IsCompositorExisting(compositorName) Then GetCompositor(compositorName).RemoveAttribute(attributeName)
        End Sub

        Public Function IsCompositorPassThroughAttributeExisting(ByVal compositorName As String, ByVal attributeName As String) As Boolean
            Return IsCompositorExisting(compositorName) AndAlso GetCompositor(compositorName).IsPropertyExists(attributeName)
        End Function

        ''' <summary>
        ''' The component's property value, "" when the component or the property is missing.
        ''' </summary>
        Public Function GetCompositorPassthroughAttribute(ByVal compositorName As String, ByVal attributeName As String) As String
            If Not IsCompositorExisting(compositorName) Then Return ""
            Return GetCompositor(compositorName).GetPropertyString(attributeName, False, "")
        End Function

        ''' <summary>
        ''' The attribute from the first component that holds it; Nothing when none does.
        ''' </summary>
        Public Function GetAttributValueFromAttributeGroup(ByVal attributeName As String) As String
            Dim holder As ComponentAttributeGroup = GetCompositors("").FirstOrDefault(Function(g) g.IsAttributePresent(attributeName))
            Return If(holder Is Nothing, Nothing, holder.GetAttribute(attributeName))
        End Function

        ''' <summary>
        ''' Removes the named component; with includeChildren, also those whose ParentControlName
        ''' names it. False when there is no such component.
        ''' </summary>
        Public Function RemoveCompositor(ByVal name As String, Optional ByVal includeChildren As Boolean = False) As Boolean
            If Not IsCompositorExisting(name) Then Return False
            _groups.Remove(name)
            If includeChildren Then
                For Each child As ComponentAttributeGroup In GetCompositors("")
                    If String.Equals(child.ParentControlName, name, StringComparison.OrdinalIgnoreCase) Then _groups.Remove(child.Name)
                Next
            End If
            Return True
        End Function

        Public Function IsCompositorAttributeExisting(ByVal compositorName As String, ByVal attributeName As String) As Boolean
            Return IsCompositorExisting(compositorName) AndAlso GetCompositor(compositorName).IsAttributePresent(attributeName)
        End Function

        ''' <summary>
        ''' The component's attribute, "" when the component or the attribute is missing.
        ''' </summary>
        Public Function GetCompositorAttribute(ByVal compositorName As String, ByVal attributeName As String) As String
            If Not IsCompositorExisting(compositorName) Then Return ""
            Return GetCompositor(compositorName).GetAttribute(attributeName)
        End Function

        ''' <summary>
        ''' Sets the component's attribute; a missing component throws ArgumentException.
        ''' </summary>
        Public Sub CreateOrUpdateCompositorAttribute(ByVal compositorName As String, ByVal attributeName As String, ByVal value As String)
            ExistingCompositor(compositorName).CreateOrUpdateAttribute(attributeName, value)
        End Sub

        Public Sub CreateOrUpdateCompositorPassthroughAttribute(ByVal compositorName As String, ByVal attributeName As String, ByVal value As String, Optional ByVal type As String = Nothing)
            ExistingCompositor(compositorName).CreateOrUpdatePassthroughAttribute(attributeName, value, type)
        End Sub

        Public Sub RemoveCompositorPassthroughAttribute(ByVal compositorName As String, ByVal attributeName As String, ByVal ignoreCase As Boolean)
            If IsCompositorExisting(compositorName) Then GetCompositor(compositorName).RemoveProperty(attributeName, ignoreCase)
        End Sub

        Private Function ExistingCompositor(ByVal name As String) As ComponentAttributeGroup
            If Not IsCompositorExisting(name) Then Throw New ArgumentException("No component named " & name)
            Return GetCompositor(name)
        End Function

        Private Function CompositorsOfTypes(ByVal ParamArray types() As String) As ComponentAttributeGroup()
            Return GetCompositors("").Where(Function(g) types.Any(Function(t) String.Equals(g.Type, t, StringComparison.OrdinalIgnoreCase))).ToArray()
        End Function

        ''' <summary>
        ''' The components placed inside the named control; with insideItemTemplate given, only
        ''' those whose InsideItemTemplate equals it.
        ''' </summary>
        Public Function GetInsideControls(ByVal controlName As String) As ComponentAttributeGroup()
            Return GetCompositors("").Where(Function(g) String.Equals(g.InsideControl, controlName, StringComparison.OrdinalIgnoreCase)).ToArray()
        End Function

        Public Function GetInsideControls(ByVal controlName As String, ByVal insideItemTemplate As Boolean) As ComponentAttributeGroup()
            Return GetInsideControls(controlName).Where(Function(g) g.InsideItemTemplate = insideItemTemplate).ToArray()
        End Function

        Public Function HasRecordControl() As Boolean
            Return CompositorsOfTypes(Constants.ComponentType.Record).Length > 0
        End Function

        Public Function HasTableControl() As Boolean
            Return CompositorsOfTypes(Constants.ComponentType.Table).Length > 0
        End Function

        Public Function GetAllDataSources() As ComponentAttributeGroup()
            Return CompositorsOfTypes(Constants.ComponentType.DataSource)
        End Function

        ''' <summary>
        ''' The filter controls: category, date, field, range and search filters.
        ''' </summary>
        Public Function GetAllFilters() As ComponentAttributeGroup()
            Return CompositorsOfTypes(Constants.ComponentType.CategoryFilter, Constants.ComponentType.DateFilter, Constants.ComponentType.FieldFilter, Constants.ComponentType.RangeFilter, Constants.ComponentType.SearchFilter)
        End Function

        Public Function GetAllTablesWithJoins() As ComponentAttributeGroup()
            Return GetCompositors("").Where(Function(g) If(g.Joins, New Generated.JoinsListType() {}).Length > 0).ToArray()
        End Function

        ''' <summary>
        ''' The file upload fields: components of that type or shown in that style.
        ''' </summary>
        Public Function GetFileUploadFields() As ComponentAttributeGroup()
            Return GetCompositors("").Where(Function(g) String.Equals(g.Type, Constants.ComponentType.FileUpload, StringComparison.OrdinalIgnoreCase) OrElse g.GetAttribute("FieldValueStyle") = Constants.FieldValueType.FileUpload).ToArray()
        End Function

        ''' <summary>
        ''' The panels: components with a panel style, or of type Panel.
        ''' </summary>
        Public Function GetPanels() As ComponentAttributeGroup()
            Return GetCompositors("").Where(Function(g) g.IsAttributePresent("PanelStyle") OrElse String.Equals(g.Type, Constants.ComponentType.Panel, StringComparison.OrdinalIgnoreCase)).ToArray()
        End Function

        ''' <summary>
        ''' The filter controls inside the named panel.
        ''' </summary>
        Public Function GetFilters(ByVal panelName As String) As ComponentAttributeGroup()
            Return GetAllFilters().Where(Function(g) String.Equals(g.InsideControl, panelName, StringComparison.OrdinalIgnoreCase)).ToArray()
        End Function

        Public Function GetSearchFilters(ByVal panelName As String) As ComponentAttributeGroup()
            Return GetFilters(panelName).Where(Function(g) String.Equals(g.Type, Constants.ComponentType.SearchFilter, StringComparison.OrdinalIgnoreCase)).ToArray()
        End Function

        ''' <summary>
        ''' The buttons inside the named panel that run its search: command name (CommandName, or
        ''' Button-CommandName) Search.
        ''' </summary>
        Public Function GetSearchButtons(ByVal panelName As String) As ComponentAttributeGroup()
            Return GetInsideControls(panelName).Where(Function(g) String.Equals(If(g.GetPropertyString("CommandName", False, Nothing), g.GetPropertyString("Button-CommandName", False, Nothing)), "Search", StringComparison.OrdinalIgnoreCase)).ToArray()
        End Function

        ''' <summary>
        ''' Whether a panel of the definition is shown in a gallery style (with or without text
        ''' laid over the images).
        ''' </summary>
        Public Function IsGallery() As Boolean
            Return GetCompositors("").Any(Function(g) g.GetAttribute("PanelStyle") = StyleNameEnum.ShowGallery.ToString() OrElse g.GetAttribute("PanelStyle") = StyleNameEnum.ShowGallerywithOverlaidText.ToString())
        End Function

        Public Function GetFieldValues() As ComponentAttributeGroup()
            Return CompositorsOfTypes(Constants.ComponentType.FieldValue)
        End Function

        ''' <summary>
        ''' The field values inside the named control shown in one of the styles (FieldValueStyle,
        ''' case ignored).
        ''' </summary>
        Public Function GetFieldValues(ByVal insideControl As String, ByVal styles As String()) As ComponentAttributeGroup()
            Return GetFieldValues().Where(Function(g) String.Equals(g.InsideControl, insideControl, StringComparison.OrdinalIgnoreCase) AndAlso styles.Contains(g.GetAttribute("FieldValueStyle"), StringComparer.OrdinalIgnoreCase)).ToArray()
        End Function

        Public Sub setEventBindingsInCompositor(ByVal compositorName As String, ByVal bindings As ArrayList)
            ExistingCompositor(compositorName).SetAllEventBindings(bindings)
        End Sub

        ''' <summary>
        ''' Removes every property of the named component.
        ''' </summary>
        Public Sub RemoveCompositorPassthroughAttributes(ByVal compositorName As String)
            If Not IsCompositorExisting(compositorName) Then Return
            Dim group As ComponentAttributeGroup = GetCompositor(compositorName)
            For Each name As String In group.GetPropertyNames()
                group.RemoveProperty(name, False)
            Next
        End Sub

        ''' <summary>
        ''' The components whose attributes (or, lacking the attribute, properties) hold every
        ''' name/value pair of the query; all of them for Nothing.
        ''' </summary>
        Public Function SelectCompositors(ByVal query As IList) As IList
            Dim result As New ArrayList
            For Each group As ComponentAttributeGroup In GetCompositors("")
                Dim matches As Boolean = True
                If query IsNot Nothing Then
                    For Each pair As ComponentDefinitionTypes.NameValuePair In query
                        Dim value As String = If(group.IsAttributePresent(pair.Name), group.GetAttribute(pair.Name), group.GetPropertyString(pair.Name, False, Nothing))
                        If value <> pair.Value Then matches = False
                    Next
                End If
                If matches Then result.Add(group)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The Self event bindings as producer/consumer pairs.
        ''' </summary>
        Public Function GetEventBindingsForSelf() As ArrayList
            Return _self.GetAllEventBindings()
        End Function

        Public Sub setEventBindingsInSelf(ByVal bindings As ArrayList)
            _self.SetAllEventBindings(bindings)
        End Sub

        ''' <summary>
        ''' The query of the named component as a QueryDefinition; Nothing when there is none.
        ''' </summary>
        Public Function GetQueryDefinition(ByVal name As String) As ComponentDefinitionTypes.QueryDefinition
            If Not IsCompositorExisting(name) Then Return Nothing
            Return GetCompositor(name).GetQueryDefinition()
        End Function

        ''' <summary>
        ''' Sets (Nothing: removes) the query of the named component; a missing component throws
        ''' ArgumentException.
        ''' </summary>
        Public Sub setQueryDefinitionInCompositor(ByVal compositorName As String, ByVal queryDef As ComponentDefinitionTypes.QueryDefinition)
            ExistingCompositor(compositorName).QueryDefinition = queryDef
        End Sub

        Public Function GetFVEnumerations(ByVal compositorName As String) As ArrayList
            If Not IsCompositorExisting(compositorName) Then Return Nothing
            Return GetCompositor(compositorName).GetFVEnumerations()
        End Function

        Public Sub CreateOrUpdateFVEnumerations(ByVal compositorName As String, ByVal enumerations As ArrayList)
            ExistingCompositor(compositorName).CreateOrUpdateFVEnumerations(enumerations)
        End Sub

        ''' <summary>
        ''' The show-selected filter (a Selection component) inside the named panel, Nothing when
        ''' the panel has none.
        ''' </summary>
        Public Function GetShowSelectedFilter(ByVal panelName As String) As ComponentAttributeGroup
            Return CompositorsOfTypes(Constants.ComponentType.Selection).FirstOrDefault(Function(g) String.Equals(g.InsideControl, panelName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' The contained components, by name, of the definition the XML holds.
        ''' </summary>
        Public Function GetSubComponentAttributeGroups(ByVal xml As String) As IDictionary
            Return GetCompDefFromXMLStr(xml).GetAttributeGroups()
        End Function

        ''' <summary>
        ''' The definition as it would be written, for XSLT transforms.
        ''' </summary>
        Public Function ToXPathDocument() As XPath.XPathDocument
            Using reader As New StringReader(ToStrXml())
                Return New XPath.XPathDocument(reader)
            End Using
        End Function

        ''' <summary>
        ''' The definition for the code templates (as ToXPathDocument), its components ordered so
        ''' that each comes after the components its formulas (properties whose name holds
        ''' "Formula") name, and otherwise in file order; components that name each other keep
        ''' their file order. The definition itself is not changed.
        ''' </summary>
        Public Function SortCompByFormula() As XPath.XPathDocument
            Dim sorted As ComponentDefinition = Clone()
            Dim pending As New List(Of ComponentAttributeGroup)(sorted.GetCompositors(""))
            Dim uses As New Dictionary(Of ComponentAttributeGroup, List(Of ComponentAttributeGroup))
            For Each group As ComponentAttributeGroup In pending
                ' Text in quotes is no name: "Orders" in a formula is a string.
                Dim formulas As String() = group.PassthroughList.Keys.Cast(Of String)().Where(Function(k) k.IndexOf("Formula", StringComparison.OrdinalIgnoreCase) >= 0).Select(Function(k) Text.RegularExpressions.Regex.Replace(group.GetPropertyString(k), """[^""]*""", """""")).ToArray()
                uses(group) = pending.Where(Function(other) other IsNot group AndAlso formulas.Any(Function(f) Text.RegularExpressions.Regex.IsMatch(f, "(?<![\w.])" & Text.RegularExpressions.Regex.Escape(other.Name) & "(?!\w)", Text.RegularExpressions.RegexOptions.IgnoreCase))).ToList()
            Next
            sorted._groups.Clear()
            While pending.Count > 0
                Dim ready As ComponentAttributeGroup = pending.FirstOrDefault(Function(g) Not uses(g).Any(Function(used) pending.Contains(used)))
                If ready Is Nothing Then ready = pending(0)
                pending.Remove(ready)
                sorted._groups.Add(ready.Name, ready)
            End While
            Return sorted.ToXPathDocument()
        End Function

#End Region

        ''' <summary>
        ''' A StringWriter that declares UTF-8, the encoding PrintToFile writes.
        ''' </summary>
        Private Class Utf8StringWriter
            Inherits StringWriter

            Public Overrides ReadOnly Property Encoding() As Text.Encoding
                Get
                    Return Text.Encoding.UTF8
                End Get
            End Property
        End Class

    End Class

End Namespace
