' Builds a property-grid table of PropertySpec entries, either from an XML option file or by
' reflecting over an object's browsable properties, and can write edited values back onto that
' object. Each spec is kept both in the inherited Properties collection and in a name-keyed
' Hashtable, which the value get and set overrides read and write. Properties of primitive, enum
' or string type become leaf specs, while arrays and other objects become nested PropertyTable
' values shown through PropertyBagTypeConverter and built recursively. XML Item nodes or name
' lists can narrow the table while it is built or afterwards, and UpdateReflectObject walks the
' same hierarchy back onto the object.
Imports System.ComponentModel
Imports System.Xml

Public Class PropertyTable
    Inherits PropertyBag

#Region "Enums"

    ''' <summary>
    ''' Member names are matched as text against XML element names in GetXmlNodeValue through
    ''' ToString, so renaming a member changes which element is read; the bracketed [readonly] still
    ''' yields "readonly".
    ''' </summary>
    Private Enum PropertySheetInfoNode
        propertyname
        displayname
        description
        [readonly]
        featurekey
        propertyorder
        category
        datatype
        defaultvalue
        pageoptions
        convertertype
        subitems

    End Enum

#End Region
#Region "private Members"
    ''' <summary>
    ''' Maps each property name to its PropertySpec alongside the inherited Properties collection;
    ''' Add and both Remove overloads change the two together so lookups by name stay in step with
    ''' what the grid shows.
    ''' </summary>
    Dim ht As New Hashtable
    Dim _name As String
#End Region


#Region "Constructors"


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reflects every browsable property of obj with an empty filter list, so nothing is skipped.
    ''' </summary>
    Public Sub New(ByVal obj As Object)
        GetPropertiesFromObject(obj, New ArrayList)
    End Sub



    Public Sub New(ByVal xml As XmlDocument)
        PopulatePropertiesFromXML(xml)
    End Sub

    ''' <summary>
    ''' A String argument selects this overload rather than New(Object); if the path does not exist
    ''' the table is left empty.
    ''' </summary>
    Public Sub New(ByVal xmlpath As String)

        Dim xDoc As New XmlDocument
        If (IO.File.Exists(xmlpath)) Then
            xDoc.Load(xmlpath)
            PopulatePropertiesFromXML(xDoc)
        End If
    End Sub

    ''' <summary>
    ''' ArrayList.Adapter wraps the array without copying it, so the filter sees the caller's array
    ''' contents.
    ''' </summary>
    Public Sub New(ByVal obj As Object, ByVal filter() As String)

        Dim filterList As ArrayList = ArrayList.Adapter(filter)
        GetPropertiesFromObject(obj, filterList)
    End Sub

    Public Sub New(ByVal obj As Object, ByVal filter As ArrayList)
        GetPropertiesFromObject(obj, filter)
    End Sub

    ''' <summary>
    ''' When the resource file is missing, the object is still reflected, but unfiltered and without
    ''' any display information from XML.
    ''' </summary>
    Public Sub New(ByVal obj As Object, ByVal resourcepath As String)

        Dim xDoc As New XmlDocument
        Dim xNode As XmlNode

        If (IO.File.Exists(resourcepath)) Then
            xDoc.Load(resourcepath)
            xNode = xDoc.DocumentElement
            GetPropertiesFromObject(obj, xNode)

        Else
            GetPropertiesFromObject(obj, New ArrayList)
        End If


    End Sub
    Public Sub New(ByVal obj As Object, ByVal resourceXML As XmlDocument)
        Dim xNode As XmlNode = resourceXML.DocumentElement
        GetPropertiesFromObject(obj, xNode)
    End Sub


    Public Sub New(ByVal obj As Object, ByVal xnode As XmlNode)
        GetPropertiesFromObject(obj, xnode)
    End Sub
    ''' <summary>
    ''' Behaves like the path constructor: a missing file gives an empty but usable table.
    ''' </summary>
    Public Shared Function GetFromXML(ByVal xmlpath As String) As PropertyTable

        Dim pt As New PropertyTable
        Dim xdoc As New XmlDocument
        If IO.File.Exists(xmlpath) Then
            xdoc.Load(xmlpath)
            pt.PopulatePropertiesFromXML(xdoc)
        End If

        Return pt
    End Function
#End Region


#Region "Methods"

    ''' <summary>
    ''' Hashtable returns Nothing for an unknown key, so the getter yields Nothing rather than
    ''' throwing; keys are compared case-sensitively.
    ''' </summary>
    Default Public Property Item(ByVal key As String) As PropertySpec
        Get
            Return CType(ht.Item(key), PropertySpec)
        End Get
        Set(ByVal Value As PropertySpec)
            ht.Item(key) = Value
        End Set
    End Property
    Public ReadOnly Property ItemContainsString(ByVal subString As String) As PropertySpec
        Get
            Return Properties.ItemContainsString(subString)
        End Get
    End Property
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property
    Protected Overrides Sub OnGetValue(ByVal e As PropertySpecEventArgs)
        ' Search for the property in the Hashtable: the table keeps each value in its entry.
        If Not IsNothing(Item(e.Property.Name)) Then e.value = Item(e.Property.Name).Value

        ' Set e.value to Nothing (null) if !Found
        MyBase.OnGetValue(e)


    End Sub


    ''' <summary>
    ''' The Hashtable entry is updated before the base class handles the event, so OnGetValue later
    ''' returns the edited value; unknown names are left untouched.
    ''' </summary>
    Protected Overrides Sub OnSetValue(ByVal e As PropertySpecEventArgs)
        ' Update the property's entry in the Hashtable.
        If Not IsNothing(Item(e.Property.Name)) Then Item(e.Property.Name).Value = e.value
        MyBase.OnSetValue(e)
    End Sub

    ''' <summary>
    ''' Nothing gives -1 and adds nothing. Names must be unique, because Hashtable.Add throws
    ''' ArgumentException on a repeated key after the spec has already gone into Properties.
    ''' </summary>
    Public Function Add(ByVal value As PropertySpec) As Integer
        If value Is Nothing Then Return -1

        Dim retVal As Integer = Me.Properties.Add(value)
        ht.Add(value.Name, value)

        Return retVal
    End Function

    Public Sub Remove(ByVal value As String)
        If Not IsNothing(value) Then
            ht.Remove(value)
            Properties.Remove(value)
        End If
    End Sub

    Public Sub Remove(ByVal value As PropertySpec)
        If Not IsNothing(value) Then
            ht.Remove(value.Name)
            Properties.Remove(value)
        End If
    End Sub

    ''' <summary>
    ''' Removes the listed names only from this level; nested tables keep properties with the same
    ''' names, unlike FilterEntireHierarchy.
    ''' </summary>
    Public Sub FilterFirstLevel(ByVal list As ArrayList)
        For Each val As String In list
            Me.Remove(val)
        Next
    End Sub
    Public Sub FilterEntireHierarchy(ByVal list As ArrayList)
        FilterEntireHierarchy(Me, list)
    End Sub
    Public Sub UpdateReflectObject(ByVal obj As Object)
        UpdateRefectedObject(obj, Me)
    End Sub
    Public Sub FilterPropertyTableWithXML(ByVal xmldoc As XmlDocument)
        Dim xnode As XmlNode = xmldoc.DocumentElement
        FilterWithXML(Me, xnode)
    End Sub
    Public Sub FilterPropertyTableWithXML(ByVal XmlFilePath As String)

        Dim xDoc As New XmlDocument
        Dim xNode As XmlNode

        If (IO.File.Exists(XmlFilePath)) Then
            xDoc.Load(XmlFilePath)
            xNode = xDoc.DocumentElement
            FilterWithXML(Me, xNode)

        End If

    End Sub
#End Region

#Region "Private Helper Method"
    ''' <summary>
    ''' Reads the children of the document element, so the option and optiongroup elements must sit
    ''' directly under the root.
    ''' </summary>
    Private Sub PopulatePropertiesFromXML(ByVal xdoc As XmlDocument)

        Dim xnode As XmlNode = xdoc.DocumentElement
        FillPropTable(Me, xnode)

    End Sub

    ''' <summary>
    ''' The name attribute is required, since reading InnerText from a missing attribute fails with
    ''' a null reference; every other attribute and child element is optional and keeps its empty or
    ''' zero default.
    ''' </summary>
    Private Function CreatePropertySpec(ByVal cn As XmlNode) As PropertySpec

        Dim propname As String = ""
        Dim category As String = ""
        Dim displayorder As Integer
        Dim displayname As String = ""
        Dim description As String = ""
        Dim [readonly] As String = ""
        Dim defaultvalue As Object = Nothing
        Dim datatype As String = ""
        Dim converter As String = ""
        Dim value As Object = Nothing

        propname = cn.Attributes.GetNamedItem("name").InnerText
        If Not IsNothing(cn.Attributes.GetNamedItem("category")) Then
            category = cn.Attributes.GetNamedItem("category").InnerText
        End If
        If Not IsNothing(cn.Attributes.GetNamedItem("displayorder")) Then
            ' Parsed as an unsigned value and then widened to Integer, so a negative displayorder
            ' fails to parse; when the attribute is absent the order stays 0.
            displayorder = UInteger.Parse(cn.Attributes.GetNamedItem("displayorder").InnerText)

        End If
        If Not IsNothing(cn.Attributes.GetNamedItem("feature")) Then
            [readonly] = cn.Attributes.GetNamedItem("feature").InnerText
        End If

        If Not IsNothing(cn("value")) Then
            value = cn("value").InnerText
        End If
        If Not IsNothing(cn("datatype")) Then
            datatype = cn("datatype").InnerText
        End If
        If Not IsNothing(cn("defaultvalue")) Then
            defaultvalue = cn("defaultvalue").InnerText

        End If
        If Not IsNothing(cn("displayname")) Then
            displayname = cn("displayname").InnerText
        End If
        If Not IsNothing(cn("converter")) Then
            converter = cn("converter").InnerText
        End If
        If Not IsNothing(cn("description")) Then
            description = cn("description").InnerText
        End If

        ' The seventh argument is left out, so PropertySpec receives its own default there; the
        ' display name is set separately after construction.
        Dim ps As New PropertySpec(propname, datatype, category, description, defaultvalue, value, , converter, displayorder)
        ps.displayname = displayname

        Return ps

    End Function

    ''' <summary>
    ''' Each option child becomes a leaf spec, and each optiongroup becomes a nested PropertyTable
    ''' filled by recursing into that group's own children, so groups can nest to any depth.
    ''' </summary>
    Private Sub FillPropTable(ByVal pt As PropertyTable, ByVal xnode As XmlNode)

        For Each childXmlNode As XmlElement In xnode.ChildNodes

            'get property spec
            If childXmlNode.Name = "option" Then

                pt.Add(CreatePropertySpec(childXmlNode))
            ElseIf childXmlNode.Name = "optiongroup" Then

                Dim propname As String = childXmlNode.Attributes.GetNamedItem("name").InnerText
                ' An optiongroup must have description and displayname child elements; reading
                ' InnerText from a missing one fails with a null reference.
                Dim description As String = childXmlNode("description").InnerText
                Dim displayname As String = childXmlNode("displayname").InnerText
                Dim category As String = ""
                Dim displayorder As Integer = 0
                If Not IsNothing(childXmlNode.Attributes.GetNamedItem("category")) Then
                    category = childXmlNode.Attributes.GetNamedItem("category").InnerText
                    Dim tabs As String = ""
                    ' A numeric prefix before "#" becomes that many tab characters, for example
                    ' "2#General" becomes two tabs followed by "General". Without "#", tabs stays
                    ' empty and the category is used unchanged. Only groups get this treatment;
                    ' options keep their category text as written.
                    If category.Contains("#") Then
                        Dim tabcount As Integer = Integer.Parse(category.Substring(0, (category.IndexOf("#"))))
                        While tabcount > 0
                            tabs = tabs & vbTab
                            tabcount -= 1
                        End While
                        category = category.Substring(category.IndexOf("#") + 1)
                    End If
                    category = tabs & category
                End If
                If Not IsNothing(childXmlNode.Attributes.GetNamedItem("displayorder")) Then
                    displayorder = UInteger.Parse(childXmlNode.Attributes.GetNamedItem("displayorder").InnerText)
                End If

                Dim pt1 As New PropertyTable
                FillPropTable(pt1, childXmlNode)

                'this is hackish , passed the converter manually , else have to CreatePropertySpec differently
                Dim ps1 As New PropertySpec(propname, GetType(PropertyTable), category, description, pt1, Nothing, , GetType(PropertyBagTypeConverter).FullName, displayorder)
                ps1.displayname = displayname

                pt.Add(ps1)

            End If

        Next


    End Sub
    ''' <summary>
    ''' Keeps only the properties that have a matching Item node under xnode, recursing into nested
    ''' tables through the Item's SubItems element and then applying that Item's display information
    ''' to the spec.
    ''' </summary>
    Private Sub FilterWithXML(ByVal pt As PropertyTable, ByVal xnode As XmlNode)
        ' Copies the specs into an array first, so removing entries during the loop does not alter
        ' the collection being enumerated. An empty table gives pslist(-1), which in VB is a
        ' zero-length array, and the loop does nothing.
        Dim pslist(pt.Properties.Count - 1) As PropertySpec


        pt.Properties.CopyTo(pslist)

        For Each ps As PropertySpec In pslist
            Dim item As XmlNode = GetItemXmlNode(ps.Name, xnode)
            If item Is Nothing Then
                pt.Remove(ps.Name)
            Else

                Dim subnode As XmlNode = item.SelectSingleNode("SubItems")
                If (Not IsNothing(subnode)) And (TypeOf ps.Value Is PropertyTable) Then

                    FilterWithXML(CType(ps.Value, PropertyTable), subnode)
                End If
                SetPropertyInformation(item, ps)

            End If

        Next
    End Sub
    ''' <summary>
    ''' Mirrors the reflection walk in reverse: for each browsable property that has a spec of the
    ''' same name, the table's value is written onto obj, and arrays and nested objects are handled
    ''' by recursing with their sub-tables.
    ''' </summary>
    Private Sub UpdateRefectedObject(ByVal obj As Object, ByVal pt As PropertyTable)

        For Each propDesc As PropertyDescriptor In TypeDescriptor.GetProperties(obj)

            Dim propvalue As Object = propDesc.GetValue(obj)
            If propDesc.IsBrowsable Then
                If pt.Item(propDesc.Name) Is Nothing Then Continue For

                Dim ptValue As Object = pt.Item(propDesc.Name).Value

                If propDesc.PropertyType.IsArray Then

                    Dim index As Integer = 0
                    For Each objValue As Object In CType(propvalue, IEnumerable)
                        ' The name must match the one GetPropertyFromArray built from element
                        ' 0's runtime type name plus the index, for example "Column[0]". If no
                        ' entry has that name, this line throws.
                        Dim ptname As String = propvalue(0).GetType.Name & "[" & index & "]"
                        Dim ptitem As PropertyTable = CType(CType(ptValue, PropertyTable).Item(ptname).Value, PropertyTable)
                        UpdateRefectedObject(objValue, ptitem)
                        index += 1
                    Next
                Else
                    ' Leaf types are assigned directly from the table's value, which only works
                    ' when that value can be stored in the property's type.
                    If propDesc.PropertyType.IsEnum OrElse propDesc.PropertyType.IsPrimitive OrElse propDesc.PropertyType Is GetType(String) Then
                        If TypeOf obj Is ValueType Then propDesc.SetValue(CType(obj, ValueType), ptValue) Else propDesc.SetValue(obj, ptValue)
                    Else
                        ' Other types are updated in place through their current instance. A
                        ' structure's instance is a boxed copy, which Visual Basic copies again
                        ' when it is passed as Object, so it goes as ValueType and is set back.
                        If propDesc.PropertyType.IsValueType Then
                            UpdateRefectedObject(CType(propvalue, ValueType), CType(ptValue, PropertyTable))
                            propDesc.SetValue(obj, propvalue)
                        Else
                            UpdateRefectedObject(propvalue, CType(ptValue, PropertyTable))
                        End If
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Removes listed names at every depth. A property that is removed is not searched further, so
    ''' names nested inside it go with it.
    ''' </summary>
    Private Sub FilterEntireHierarchy(ByVal pt As PropertyTable, ByVal list As ArrayList)
        Dim pslist(pt.Properties.Count - 1) As PropertySpec
        pt.Properties.CopyTo(pslist)

        For Each prospec As PropertySpec In pslist
            If list.Contains(prospec.Name) Then
                pt.Remove(prospec.Name)
            Else
                If (TypeOf prospec.Value Is PropertyTable) Then
                    FilterEntireHierarchy(CType(prospec.Value, PropertyTable), list)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Only properties that have an Item node at this XML level are taken, and for those the
    ''' browsable, non-null ones become specs. The Item's child elements then override the display
    ''' name, description, category, order and read-only flag.
    ''' </summary>
    Public Sub GetPropertiesFromObject(ByVal obj As Object, ByVal xmlnode As XmlNode)
        For Each propDesc As PropertyDescriptor In TypeDescriptor.GetProperties(obj)


            Dim item As XmlNode = GetItemXmlNode(propDesc.Name, xmlnode)
            If item Is Nothing Then
                Continue For
            End If
            Dim attributes As ArrayList = New ArrayList(propDesc.Attributes)
            If propDesc.IsBrowsable Then
                Dim name As String = propDesc.PropertyType.AssemblyQualifiedName


                Dim propvalue As Object

                propvalue = propDesc.GetValue(obj)
                If propvalue IsNot Nothing Then

                    Dim ps As PropertySpec
                    If TypeOf propvalue Is Array OrElse propDesc.PropertyType.IsArray Then

                        ' Element 0's runtime type supplies the naming for every element, and each
                        ' element's table is built against this same xmlnode level rather than the
                        ' Item's SubItems; no display information is applied to the array spec
                        ' itself.
                        propvalue = GetPropertyFromArray(CType(propvalue, Array), propvalue(0).GetType, xmlnode)
                        ps = New PropertySpec(propDesc.Name, GetType(PropertyTable), , , propvalue, , , GetType(PropertyBagTypeConverter))
                        Me.Add(ps)


                    Else

                        If propDesc.PropertyType.IsEnum OrElse propDesc.PropertyType.IsPrimitive OrElse propDesc.PropertyType Is GetType(String) Then
                            Dim pps As New PropertySpec(propDesc.Name, propDesc.PropertyType.AssemblyQualifiedName, propDesc.Category, propDesc.Description)
                            pps.Value = propvalue
                            ' The current value is also recorded as the default, so the grid
                            ' treats the value at load time as the unchanged state.
                            pps.DefaultValue = propvalue
                            pps.Attributes = attributes
                            SetPropertyInformation(item, pps)
                            Me.Add(pps)
                        Else
                            ' The nested object's own properties are matched against the Item's
                            ' SubItems element, so its XML must repeat the Item structure one
                            ' level down.
                            Dim subnode As XmlNode = item.SelectSingleNode("SubItems")

                            propvalue = New PropertyTable(propvalue, subnode)
                            Dim pt As New PropertySpec(propDesc.Name, GetType(PropertyTable), , , propvalue, , , GetType(PropertyBagTypeConverter))
                            SetPropertyInformation(item, pt)
                            Me.Add(pt)
                        End If
                    End If

                End If
            End If


        Next

    End Sub
    ''' <summary>
    ''' Each field is only overwritten when its element exists and is not empty, so values taken
    ''' from reflection survive a sparse Item node.
    ''' </summary>
    Private Sub SetPropertyInformation(ByVal xnode As XmlNode, ByVal ps As PropertySpec)

        Dim displayname As String = GetXmlNodeValue(xnode, PropertySheetInfoNode.displayname)
        If Not IsNothing(displayname) AndAlso displayname <> "" Then
            ps.DisplayName = displayname
        End If

        Dim description As String = GetXmlNodeValue(xnode, PropertySheetInfoNode.description)
        If Not IsNothing(description) AndAlso description <> "" Then
            ps.Description = description
        End If

        Dim category As String = GetXmlNodeValue(xnode, PropertySheetInfoNode.category)
        If Not IsNothing(category) AndAlso category <> "" Then
            ps.Category = category
        End If

        Dim featurekey As String = GetXmlNodeValue(xnode, PropertySheetInfoNode.featurekey)
        If Not IsNothing(featurekey) AndAlso featurekey <> "" Then
            ps.FeatureKey = featurekey
        End If

        Dim propertyorder As String = GetXmlNodeValue(xnode, PropertySheetInfoNode.propertyorder)
        If Not IsNothing(propertyorder) AndAlso propertyorder <> "" Then
            ' A propertyorder that is not a valid integer falls back to 0 rather than stopping the
            ' load.
            Try
                ps.PropertyOrder = Integer.Parse(propertyorder)
            Catch ex As Exception
                ps.PropertyOrder = 0
            End Try
        End If

        ' The flag is True only when the readonly element parses as a Boolean True, for example
        ' "true" or "TRUE". A missing element, "yes" or any other text sets it to False.
        Dim readOnlyValue As Boolean = True
        ps.ReadOnlyProperty = Boolean.TryParse(GetXmlNodeValue(xnode, PropertySheetInfoNode.[readonly]), readOnlyValue) AndAlso readOnlyValue

    End Sub

    ''' <summary>
    ''' Compares the direct children of xnode by name and returns the first match's InnerText, or
    ''' Nothing when none exists.
    ''' </summary>
    Private Function GetXmlNodeValue(ByVal xnode As XmlNode, ByVal piNode As PropertySheetInfoNode) As String

        For Each propnode As XmlNode In xnode

            If propnode.Name = piNode.ToString Then
                Return propnode.InnerText
            End If

        Next

        Return Nothing

    End Function
    ''' <summary>
    ''' Only direct children named Item are checked, and the first one whose name attribute equals
    ''' name (case-sensitive) wins.
    ''' </summary>
    Private Function GetItemXmlNode(ByVal name As String, ByVal xmldoc As XmlNode) As XmlNode

        For Each xNode As XmlNode In xmldoc.ChildNodes

            If xNode.Name = "Item" Then
                Dim nodename As String = xNode.Attributes("name").Value
                If (nodename = name) Then
                    Return xNode
                End If
            End If

        Next
        Return Nothing
    End Function

#End Region

#Region "filtered getting properties"
    ''' <summary>
    ''' Names in filterList are skipped, and their descriptors are collected in objectflag.
    ''' filtercount stops the Contains check once as many names have matched as the list holds. The
    ''' same list is passed down, so the filter applies at every nesting level.
    ''' </summary>
    Public Sub GetPropertiesFromObject(ByVal obj As Object, ByVal filterList As ArrayList)

        Dim filtercount As Integer = filterList.Count
        Dim objectflag As New ArrayList
        For Each propDesc As PropertyDescriptor In TypeDescriptor.GetProperties(obj)
            If filtercount > 0 AndAlso filterList.Contains(propDesc.Name) Then
                filtercount -= 1
                objectflag.Add(propDesc)
            Else
                Dim attributes As ArrayList = New ArrayList(propDesc.Attributes)
                If propDesc.IsBrowsable Then
                    Dim name As String = propDesc.PropertyType.AssemblyQualifiedName
                    Dim propvalue As Object

                    propvalue = propDesc.GetValue(obj)
                    If propvalue IsNot Nothing Then
                        If TypeOf propvalue Is Array OrElse propDesc.PropertyType.IsArray Then
                            propvalue = GetPropertyFromArray(CType(propvalue, Array), propvalue(0).GetType, filterList)
                            Dim propspec As New PropertySpec(propDesc.Name, GetType(PropertyTable), , , propvalue, , , GetType(PropertyBagTypeConverter))
                            Me.Add(propspec)
                        Else
                            If propDesc.PropertyType.IsEnum OrElse propDesc.PropertyType.IsPrimitive OrElse propDesc.PropertyType Is GetType(String) Then
                                Dim propspec As New PropertySpec(propDesc.Name, propDesc.PropertyType.AssemblyQualifiedName, propDesc.Category, propDesc.Description)
                                propspec.Value = propvalue
                                propspec.DefaultValue = propvalue
                                propspec.Attributes = attributes
                                ' Each leaf spec receives the same objectflag instance, so by the
                                ' end of the loop every leaf at this level holds every filtered
                                ' descriptor, including ones found after it was added.
                                propspec.ObjectFlag = objectflag
                                Me.Add(propspec)
                            Else
                                propvalue = New PropertyTable(propvalue, filterList)

                                Dim pt As New PropertySpec(propDesc.Name, GetType(PropertyTable), , , propvalue, , , GetType(PropertyBagTypeConverter))
                                Me.Add(pt)
                            End If
                        End If
                    End If
                End If
            End If


        Next
    End Sub
    ''' <summary>
    ''' Entries are named by element type and position. If the element type's name is itself in the
    ''' filter list, every element is skipped and the array becomes an empty table.
    ''' </summary>
    Private Function GetPropertyFromArray(ByVal obj As Array, ByVal t As Type, ByVal filterlist As ArrayList) As PropertyTable
        Dim pt As New PropertyTable
        Dim count As Integer = 0
        Dim filtercount As Integer = filterlist.Count
        For Each subobj As Object In obj

            If filterlist.Contains(t.Name) Then

                filtercount -= 1
            Else
                Dim name As String = t.Name & "[" & count & "]"

                Dim pt1 As New PropertyTable(subobj, filterlist)
                pt.Add(New PropertySpec(name, GetType(PropertyTable), , , pt1, , , GetType(PropertyBagTypeConverter)))
                count += 1
            End If
        Next

        Return pt
    End Function

#End Region

#Region "normal getting properties"
    ''' <summary>
    ''' Names follow the element type passed in, so three Column elements become "Column[0]",
    ''' "Column[1]" and "Column[2]". These are the names UpdateRefectedObject rebuilds to find each
    ''' element's table again.
    ''' </summary>
    Private Function GetPropertyFromArray(ByVal obj As Array, ByVal t As Type, Optional ByVal xnode As XmlNode = Nothing) As PropertyTable
        Dim pt As New PropertyTable
        Dim count As Integer = 0
        For Each subobj As Object In obj

            Dim name As String = t.Name & "[" & count & "]"
            Dim pt1 As PropertyTable
            If xnode Is Nothing Then
                pt1 = New PropertyTable(subobj)
            Else
                pt1 = New PropertyTable(subobj, xnode)
            End If
            pt.Add(New PropertySpec(name, GetType(PropertyTable), , , pt1, , , GetType(PropertyBagTypeConverter)))
            count += 1
        Next

        Return pt
    End Function

#End Region

#Region "class methods"

    ''' <summary>
    ''' Turns a Boolean into the designer's Yes or No value for display.
    ''' </summary>
    Public Shared Function getYesNoValue(ByVal val As Boolean) As Designer.YESNOEnum
        If val Then : Return Designer.YESNOEnum.Yes : Else : Return Designer.YESNOEnum.No
        End If
    End Function

    Public Shared Function getBooleanValue(ByVal val As Designer.YESNOEnum) As Boolean
        If val = Designer.YESNOEnum.Yes Then : Return True : Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive, and only "yes" gives True: "Yes" gives True, while "true" or "1" gives
    ''' False.
    ''' </summary>
    Public Shared Function getBooleanValue(ByVal str As String) As Boolean
        If str.ToLower = "yes" Then : Return True : Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Dispatches on the runtime type name, passed through InvariantLCase and compared with
    ''' "string" and "yesnoenum". Any other type goes through ToString, so only a value whose text
    ''' is "yes" in any letter case gives True.
    ''' </summary>
    Public Shared Function getBooleanValue(ByVal obj As Object) As Boolean
        Dim fromType As String = BaseClasses.Utils.StringUtils.InvariantLCase(obj.GetType.Name)
        Select Case (fromType)
            Case "string" : Return getBooleanValue(CStr(obj))
            Case "yesnoenum" : Return getBooleanValue(CType(obj, YESNOEnum))
            Case Else : Return getBooleanValue(obj.ToString)
        End Select
    End Function

#End Region

End Class
