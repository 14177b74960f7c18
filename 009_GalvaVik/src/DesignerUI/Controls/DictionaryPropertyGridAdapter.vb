' Exposes the entries of any IDictionary to a Windows Forms PropertyGrid by acting as its own
' ICustomTypeDescriptor, so each entry becomes a property descriptor over that dictionary.
' GetProperties sorts every entry in two ways: by the runtime type of its value, and by keywords
' found in the value's first element. It then attaches editor, description and category
' attributes, taking descriptions from the lookup functions at the end of the class. Entries
' routed to a named group are gathered per group, and each non-empty group is shown as one
' expandable "Control" property backed by a nested adapter. All other entries become top-level
' properties. Each call also records formula and code entries into FormulasList and CodeList,
' which keep their contents between calls.
Option Explicit On

Imports System.ComponentModel.Design
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace DesignerUI.Controls
''' <summary>
''' TypeDescriptor reads this class-level converter when asked for this type's converter, and
''' GetConverter below reaches it that way, bypassing the custom descriptor.
''' </summary>
<TypeConverter(GetType(DynamicObjConverter))> _
Public Class DictionaryPropertyGridAdapter
    Implements ICustomTypeDescriptor

    ''' <summary>
    ''' Source of every property shown. Each descriptor built from an entry receives this same
    ''' dictionary, and GetPropertyOwner returns it. Because the field is public, replacing it
    ''' changes what the next GetProperties call enumerates.
    ''' </summary>
    Public _dictionary As IDictionary
    ''' <summary>
    ''' Maps the key text of an entry to the Key of that entry's first element, for entries whose
    ''' first element's Value text contains "Formulas", including "DatabaseFormulas". Nothing here
    ''' clears it, so it grows across GetProperties calls. The Contains guards before each Add
    ''' prevent a duplicate key on repeated calls, which Dictionary.Add would reject with an
    ''' ArgumentException.
    ''' </summary>
    Public FormulasList As IDictionary
    ''' <summary>
    ''' Same shape and growth rules as FormulasList, but filled only from entries whose first
    ''' element's Value text contains "Code" and that no earlier keyword test claimed.
    ''' </summary>
    Public CodeList As IDictionary
    ''' <summary>
    ''' Keeps the caller's dictionary reference rather than a copy, so changes made to it later
    ''' appear on the next GetProperties call. Each adapter gets its own pair of empty string-keyed
    ''' lists; nested group adapters built in GetProperties therefore do not share their lists with
    ''' this one.
    ''' </summary>
    Public Sub New(ByVal d As IDictionary)
        _dictionary = d
        FormulasList = New Dictionary(Of String, Object)
        CodeList = New Dictionary(Of String, Object)
    End Sub

    ''' <summary>
    ''' This and the similar members below pass True for noCustomTypeDesc. That makes TypeDescriptor
    ''' read the class's own metadata instead of calling back into this descriptor, which would
    ''' recurse without end.
    ''' </summary>
    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName

        Return TypeDescriptor.GetComponentName(Me, True)

    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent

        Return TypeDescriptor.GetDefaultEvent(Me, True)

    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName

        Return TypeDescriptor.GetClassName(Me, True)

    End Function

    ''' <summary>
    ''' The attribute filter is honoured for events, whereas GetProperties ignores its filter
    ''' argument.
    ''' </summary>
    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents

        Return TypeDescriptor.GetEvents(Me, attributes, True)

    End Function

    ''' <summary>
    ''' Private, yet still reachable through ICustomTypeDescriptor, because Implements binds it to
    ''' the interface member whatever its access level. Code holding a variable of the class type
    ''' cannot call it.
    ''' </summary>
    Private Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents

        Return TypeDescriptor.GetEvents(Me, True)

    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter

        Return TypeDescriptor.GetConverter(Me, True)

    End Function

    ''' <summary>
    ''' Returns the wrapped dictionary, not Me, whichever descriptor is passed in. A caller that
    ''' asks for the owner of a property before reading its value therefore works on the dictionary
    ''' itself.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner

        Return _dictionary

    End Function

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes

        Return TypeDescriptor.GetAttributes(Me, True)

    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor

        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)

    End Function

    ''' <summary>
    ''' Returning Nothing declares no default property, so a grid has no entry to preselect.
    ''' </summary>
    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty

        Return Nothing

    End Function

    ''' <summary>
    ''' The private parameterless overload forwards an empty filter. Since the other overload
    ''' ignores its argument, both overloads return the same set.
    ''' </summary>
    Private Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties

        Return GetProperties(New Attribute() {})

    End Function
    ''' <summary>
    ''' Builds a new PropertyDescriptorCollection on each call, with no caching, in one pass over
    ''' the dictionary followed by one pass over the group lists. Within the loop, each entry is
    ''' first classified inside Try blocks, which may set attributes and a group name. It then
    ''' reaches the Page label, where a descriptor is built and either filed into a group list or
    ''' added to the top-level list. The attributes argument is never consulted.
    ''' </summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' Twenty-seven candidate groups. Each one collects descriptors that will appear together
        ' under one expandable node after the loop, and a node is created only when its list is
        ' non-empty. Queries-keyword entries do not go through queries; they become top-level
        ' properties carrying a "Queries" category instead.
        Dim actions As ArrayList = New ArrayList
        Dim code As ArrayList = New ArrayList
        Dim behavior As ArrayList = New ArrayList
        Dim formatting As ArrayList = New ArrayList
        Dim queries As ArrayList = New ArrayList
        Dim popups As ArrayList = New ArrayList
        Dim filter As ArrayList = New ArrayList
        Dim appearance As ArrayList = New ArrayList
        Dim accessibility As ArrayList = New ArrayList
        Dim layout As ArrayList = New ArrayList
        Dim events As ArrayList = New ArrayList
        Dim data As ArrayList = New ArrayList
        Dim buttons As ArrayList = New ArrayList
        Dim validator As ArrayList = New ArrayList
        Dim autotypeahead As ArrayList = New ArrayList
        Dim search As ArrayList = New ArrayList
        Dim FCKeditor As ArrayList = New ArrayList
        Dim CKeditor As ArrayList = New ArrayList
        Dim CuteEditor As ArrayList = New ArrayList
        Dim Images As ArrayList = New ArrayList
        Dim ViewState As ArrayList = New ArrayList
        Dim Misc As ArrayList = New ArrayList
        Dim Chart As ArrayList = New ArrayList
        Dim Image As ArrayList = New ArrayList
        Dim Serializer As ArrayList = New ArrayList
        Dim Map As ArrayList = New ArrayList
        Dim ChartConfig As ArrayList = New ArrayList

        ' Top-level descriptors, added in the dictionary's enumeration order. The group nodes are
        ' appended after all entries have been processed.
        Dim propList As ArrayList = New ArrayList
        Dim pdArray As PropertyDescriptor()
        Dim entry As DictionaryEntry
        Dim myPropertyInnerList As DictionaryPropertyDescriptor

        ' Entry values must not be Nothing. The Page section calls GetType on the value outside
        ' any Try, so a Nothing value throws out of this method.
        For Each entry In _dictionary
            ' Reset per entry. A non-Nothing attrs at Page selects the keyword path. ActionsGroup
            ' then decides whether that descriptor goes into the actions or code list or falls
            ' through to the top level.
            Dim attrs() As Attribute = Nothing
            Dim ActionsInnerDescription As String = ""
            Dim ActionsGroup As String = ""


            ' Any exception raised while classifying is swallowed, and execution resumes after End
            ' Try, which is the Page label. Each branch assigns attrs only just before leaving, so
            ' a failed test reaches Page with attrs still Nothing and is handled by value shape.
            ' For example, a late-bound index on a value that cannot be indexed fails here, and
            ' that entry continues unclassified.
            Try
                ' "KeyValuePair`2" is the runtime type name of every KeyValuePair instantiation,
                ' whatever its type arguments. The DirectCast calls below unbox, so each one
                ' succeeds only when the boxed pair has exactly the named type arguments.
                If entry.Value.GetType().Name = "KeyValuePair`2" Then
                    ' Pairs whose Key is a ReflectPropertyDescriptor skip the keyword tests.
                    ' ReflectPropertyDescriptor is the descriptor TypeDescriptor creates for
                    ' ordinary CLR properties. Such a pair reaches Page with attrs Nothing, where
                    ' it is wrapped and filed by its own CategoryAttribute.
                    If (DirectCast(entry.Value, Generic.KeyValuePair(Of Object, Object))).Key.GetType().Name = "ReflectPropertyDescriptor" Then
                        GoTo Page
                    End If
                    ' A pair typed (Object, String) whose Value is "Page" also skips
                    ' classification. A pair typed (Object, Object) that gets this far fails this
                    ' unboxing with an InvalidCastException. The outer Catch turns that into the
                    ' same jump to Page.
                    If (DirectCast(entry.Value, Generic.KeyValuePair(Of Object, String))).Value = "Page" Then GoTo Page
                End If

                ' Values that are already descriptors are passed through unchanged. At Page they
                ' are added directly as top-level properties.
                If entry.Value.GetType().Name = "DictionaryPropertyDescriptor" Then GoTo Page

                ' Each keyword test repeats this guard because a Boolean cannot be indexed.
                ' Booleans skip every test and reach Page with attrs Nothing, where they become
                ' properties with a description and a default of True.
                If Not entry.Value.GetType().Name = "Boolean" Then
                    ' The value is read late-bound: element 0 is taken, and that element's Value
                    ' text is searched for keywords. The tests run in a fixed order and the first
                    ' match wins. For example, a text containing both "Formulas" and "Code" lands
                    ' in Actions, because this test runs before the Code test.
                    If entry.Value(0).Value.ToString.Contains("Formulas") Then
                        ' "DatabaseFormulas" also contains "Formulas", so it is excluded here and
                        ' left for the next block, which assigns a category instead of a group.
                        If Not entry.Value(0).Value.ToString.Contains("DatabaseFormulas") Then
                            ' The recorded value is the Key of the entry's first element, stored
                            ' under the entry key's text. It is added only on the first call that
                            ' sees that key.
                            If Not FormulasList.Contains(entry.Key.ToString) Then
                                FormulasList.Add(entry.Key.ToString, entry.Value(0).Key)
                            End If

                            ' Exact-name lookup. A key missing from GetActionsDescription yields
                            ' Nothing, and that Nothing becomes the description text.
                            ActionsInnerDescription = GetActionsDescription(CType(entry.Key, String))
                            Dim attrs1(1) As Attribute
                            Dim editorAttr As EditorAttribute

                            ' Both type names are given as assembly-qualified strings, so they are
                            ' resolved only when the grid asks the descriptor for a UITypeEditor.
                            ' The second name is the editor base type that such a request must
                            ' match.
                            editorAttr = New EditorAttribute("GalvaVik.DesignerUI.Controls.PropertyUITypeEditor, DesignerLib, Version=11.0.0.24530, Culture=neutral, PublicKeyToken=null", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
                            Dim description1 As New DescriptionAttribute(ActionsInnerDescription)

                            attrs1(0) = editorAttr
                            attrs1(1) = description1
                            ' No CategoryAttribute here: the descriptor is placed in the actions
                            ' list and appears inside the "Actions" expandable node, not under a
                            ' grid category.
                            attrs = attrs1
                            ' This value makes the Select Case at Page put the descriptor into
                            ' actions and skip the top-level add.
                            ActionsGroup = "Actions"
                            GoTo Page
                        End If
                    End If
                End If

                If Not entry.Value.GetType().Name = "Boolean" Then
                    ' Recorded in FormulasList like other formula entries, but ActionsGroup stays
                    ' empty and a CategoryAttribute is attached instead. For example,
                    ' first-element text "DatabaseFormulas" yields three attributes. The Select
                    ' Case at Page then matches nothing, and the property is added at the top
                    ' level under the "Actions" category, beside the "Actions" node rather than
                    ' inside it.
                    If entry.Value(0).Value.ToString.Contains("DatabaseFormulas") Then
                        If Not FormulasList.Contains(entry.Key.ToString) Then
                            FormulasList.Add(entry.Key.ToString, entry.Value(0).Key)
                        End If
                        ActionsInnerDescription = GetActionsDescription(CType(entry.Key, String))
                        ' A VB declaration gives the upper bound, so (2) makes three slots, filled
                        ' as indices 0 to 2.
                        Dim attrs11(2) As Attribute
                        Dim editorAttr As EditorAttribute
                        Dim category1 As CategoryAttribute = New CategoryAttribute("Actions")


                        editorAttr = New EditorAttribute("GalvaVik.DesignerUI.Controls.PropertyUITypeEditor, DesignerLib, Version=11.0.0.24530, Culture=neutral, PublicKeyToken=null", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
                        Dim description1 As New DescriptionAttribute(ActionsInnerDescription)

                        attrs11(0) = category1
                        attrs11(1) = editorAttr
                        attrs11(2) = description1
                        attrs = attrs11

                        GoTo Page
                    End If
                End If

                If Not entry.Value.GetType().Name = "Boolean" Then
                    ' Query entries get a fixed description and the "Queries" category. With no
                    ' group name set, they become top-level properties.
                    If entry.Value(0).Value.ToString.Contains("Query") Then
                        Dim attrs111(2) As Attribute
                        Dim editorAttr As EditorAttribute
                        Dim category As CategoryAttribute = New CategoryAttribute("Queries")

                        editorAttr = New EditorAttribute("GalvaVik.DesignerUI.Controls.PropertyUITypeEditor, DesignerLib, Version=11.0.0.24530, Culture=neutral, PublicKeyToken=null", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
                        Dim description As New DescriptionAttribute("Database query used to populate the selected table or record control.")
                        attrs111(0) = category
                        attrs111(1) = editorAttr
                        attrs111(2) = description
                        attrs = attrs111
                        GoTo Page
                    End If
                End If

                ' An exception in the Code, Page or Styles tests resumes after this inner End Try.
                ' Control then runs through the outer End Try into Page, just as the explicit
                ' jumps do.
                Try
                    If Not entry.Value.GetType().Name = "Boolean" Then
                        ' Reached only when none of the formula or query tests matched. For
                        ' example, a text containing both "Query" and "Code" was already taken as
                        ' a query.
                        If entry.Value(0).Value.ToString.Contains("Code") Then

                            ' Same duplicate guard as FormulasList: on later calls the existing
                            ' key is kept and its value is not refreshed.
                            If Not CodeList.Contains(entry.Key.ToString) Then
                                CodeList.Add(entry.Key.ToString, entry.Value(0).Key)
                            End If
                            ActionsInnerDescription = GetCodeMethodDescription(CType(entry.Key, String))
                            Dim attrs2(1) As Attribute
                            Dim editorAttr As EditorAttribute

                            editorAttr = New EditorAttribute("GalvaVik.DesignerUI.Controls.PropertyUITypeEditor, DesignerLib, Version=11.0.0.24530, Culture=neutral, PublicKeyToken=null", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
                            Dim description1 As New DescriptionAttribute(ActionsInnerDescription)

                            attrs2(0) = editorAttr
                            attrs2(1) = description1
                            attrs = attrs2

                            ' Selects the code list at Page. The node built from that list is
                            ' labelled "Code methods" rather than "Code".
                            ActionsGroup = "Code"
                            GoTo Page
                        End If
                    End If

                    If Not entry.Value.GetType().Name = "Boolean" Then
                        ' This test uses an exact Equals on the element's Value object instead of
                        ' a substring search on its text. Only a Value equal to "Page" matches,
                        ' and such entries get the "Page" category as top-level properties.
                        If entry.Value(0).Value.Equals("Page") Then
                            ActionsInnerDescription = GetPageDescription(CType(entry.Key, String))
                            Dim attrs8(2) As Attribute
                            Dim editorAttr As EditorAttribute
                            Dim category7 As CategoryAttribute = New CategoryAttribute("Page")

                            editorAttr = New EditorAttribute("GalvaVik.DesignerUI.Controls.PropertyUITypeEditor, DesignerLib, Version=11.0.0.24530, Culture=neutral, PublicKeyToken=null", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
                            Dim description7 As New DescriptionAttribute(ActionsInnerDescription)
                            attrs8(0) = category7
                            attrs8(1) = editorAttr
                            attrs8(2) = description7
                            attrs = attrs8

                            ' Jumps to the end of the inner Try. From there control falls through
                            ' to Page, so the effect matches the GoTo Page used by the other
                            ' branches.
                            GoTo [Next]
                        End If
                    End If

                    If Not entry.Value.GetType().Name = "Boolean" Then
                        ' Styles entries have no jump. They fall through to [Next] and on to Page
                        ' with a "Styles" category and a description from
                        ' GetFormattingDescription. They are added at the top level, not to the
                        ' formatting group, which only receives descriptors whose own category is
                        ' "Formatting".
                        If entry.Value(0).Value.ToString.Contains("Styles") Then
                            ActionsInnerDescription = GetFormattingDescription(CType(entry.Key, String))
                            Dim attrs9(2) As Attribute
                            Dim editorAttr As EditorAttribute
                            Dim category8 As CategoryAttribute = New CategoryAttribute("Styles")
                            editorAttr = New EditorAttribute("GalvaVik.DesignerUI.Controls.PropertyUITypeEditor, DesignerLib, Version=11.0.0.24530, Culture=neutral, PublicKeyToken=null", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
                            Dim description8 As New DescriptionAttribute(ActionsInnerDescription)
                            attrs9(0) = category8
                            attrs9(1) = editorAttr
                            attrs9(2) = description8
                            attrs = attrs9
                        End If
                    End If
[Next]:
                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try
' Every path for an entry converges here. With attrs Nothing, the entry is handled by the type of
' its value; otherwise a descriptor is built from attrs. Nothing below is inside a Try, so a
' failure here propagates to the caller of GetProperties.
Page:
            If attrs Is Nothing Then
                ' The existing descriptor is reused as it is and reaches the top-level add at the
                ' PropertyDescriptor label.
                If entry.Value.GetType().Name = "DictionaryPropertyDescriptor" Then
                    myPropertyInnerList = DirectCast(entry.Value, DictionaryPropertyDescriptor)
                ElseIf entry.Value.GetType().Name = "Boolean" Then
                    ActionsInnerDescription = GetDescription(CType(entry.Key, String))
                    Dim attrs74(1) As Attribute
                    Dim description54 As New DescriptionAttribute(ActionsInnerDescription)
                    Dim defaultvalueAttr As New DefaultValueAttribute(True)

                    attrs74(0) = description54
                    attrs74(1) = defaultvalueAttr
                    attrs = attrs74
                    ' Built over the shared dictionary and keyed by the entry key. The If chain
                    ' then ends, and the descriptor reaches the top-level add.
                    myPropertyInnerList = New DictionaryPropertyDescriptor(_dictionary, entry.Key, attrs)
                Else
                    ' Any value that reaches this branch must be a boxed KeyValuePair(Of Object,
                    ' Object) whose Key is a PropertyDescriptor; any other shape throws
                    ' InvalidCastException out of this method. This four-argument form receives
                    ' the original descriptor. It is this instance that goes into a group list
                    ' when a listed category matches.
                    myPropertyInnerList = New DictionaryPropertyDescriptor(_dictionary, CType((DirectCast(entry.Value, Generic.KeyValuePair(Of Object, Object))).Key, PropertyDescriptor), entry.Key, "PassingObj")
                    Dim flag As Boolean = False
                    Dim categoryFound As Boolean = False
                    Dim propCount As Integer = 0
                    ' Comparing propCount with this total tells the loop when it is on the last
                    ' attribute. That is the point where the Misc fallback is decided.
                    Dim attributeCount As Integer = CType((DirectCast(entry.Value, Generic.KeyValuePair(Of Object, Object))).Key, PropertyDescriptor).Attributes.Count
                    Dim attrCount1 As Integer

                    ' On each attribute, three checks run in order: the ID override, category
                    ' routing, and the last-attribute fallback. A descriptor with no attributes
                    ' never enters the loop, so its wrapper goes to the top level as built.
                    For Each attr As Attribute In CType((DirectCast(entry.Value, Generic.KeyValuePair(Of Object, Object))).Key, PropertyDescriptor).Attributes
                        propCount = propCount + 1

                        ' This test does not depend on the current attribute, so for keys "ID" or
                        ' "(ID)" it fires on the first pass, before any category is examined. Such
                        ' a property always goes to the top level, whatever its own category is.
                        If entry.Key.ToString() = "ID" OrElse entry.Key.ToString() = "(ID)" Then
                            Dim idAttributeCount As Integer = CType((DirectCast(entry.Value, Generic.KeyValuePair(Of Object, Object))).Key, PropertyDescriptor).Attributes.Count
                            ' The declared upper bound equals the count, giving one spare slot.
                            ' For example, 4 original attributes fill indices 0 to 3, and slot 4
                            ' receives the Control category. Any original CategoryAttribute is
                            ' copied along with the rest.
                            Dim attrOutter2(idAttributeCount) As Attribute
                            attrCount1 = 0
                            For Each attrInnder As Attribute In CType((DirectCast(entry.Value, Generic.KeyValuePair(Of Object, Object))).Key, PropertyDescriptor).Attributes
                                attrOutter2(attrCount1) = CType(attrInnder, Attribute)
                                attrCount1 += 1
                            Next
                            Dim cate As CategoryAttribute = New CategoryAttribute("Control")
                            ' "Control" is the same category that the group nodes receive after
                            ' the loop, so the ID property is listed alongside them.
                            attrOutter2(attrCount1) = cate
                            myPropertyInnerList = New DictionaryPropertyDescriptor(_dictionary, entry.Key, attrOutter2)
                            ' Skips the flag handling, so this descriptor replaces the wrapper and
                            ' is added once at the top level.
                            GoTo PropertyDescriptor
                        End If

                        ' Attributes that do not override TypeId report their own type, so this
                        ' text comparison matches exactly these two attribute types and no other
                        ' subclass. The CType below treats both as CategoryAttribute.
                        If (attr.TypeId.ToString() = "System.ComponentModel.CategoryAttribute") OrElse (attr.TypeId.ToString() = "System.Web.UI.DataVisualization.Charting.SRCategoryAttribute") Then
                            categoryFound = True
                            ' The first category attribute decides the list, and Exit For stops
                            ' the scan once a listed name matches. A category name missing from
                            ' this list still sets categoryFound, so the loop continues and ends
                            ' with flag False. The wrapper then goes to the top level under its
                            ' own category; "Page" is one example.
                            Select Case CType(attr, CategoryAttribute).Category
                                Case "Behavior"
                                    behavior.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Appearance"
                                    appearance.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Formatting"
                                    formatting.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Popups"
                                    popups.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Filter"
                                    filter.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Accessibility"
                                    accessibility.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Layout"
                                    layout.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Events"
                                    events.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Button Actions"
                                    buttons.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Data"
                                    data.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Validator"
                                    validator.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Automatic Type Ahead"
                                    autotypeahead.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Search"
                                    search.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "FCKeditor"
                                    FCKeditor.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "CKeditor"
                                    CKeditor.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Cute Editor"
                                    CuteEditor.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Images"
                                    Images.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "ViewState"
                                    ViewState.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Misc"
                                    Misc.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Chart"
                                    Chart.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Image"
                                    Image.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Serializer"
                                    Serializer.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Map"
                                    Map.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                                Case "Chart configuration"
                                    ChartConfig.Add(myPropertyInnerList)
                                    flag = True
                                    Exit For
                            End Select
                        End If
                        ' Fires only on the last attribute, and only when no category attribute
                        ' was seen. For example, with 3 attributes and none of them a category,
                        ' propCount reaches 3 on the third pass. The 3 attributes are copied into
                        ' a 4-slot array, and slot 3 becomes Misc.
                        If propCount = attributeCount AndAlso categoryFound = False Then
                            Dim attributeCount1 As Integer = CType((DirectCast(entry.Value, Generic.KeyValuePair(Of Object, Object))).Key, PropertyDescriptor).Attributes.Count
                            Dim attrOutter1(attributeCount1) As Attribute
                            Dim propCount1 As Integer = 0

                            For Each attr1 As Attribute In CType((DirectCast(entry.Value, Generic.KeyValuePair(Of Object, Object))).Key, PropertyDescriptor).Attributes
                                attrOutter1(propCount1) = CType(attr1, Attribute)
                                propCount1 += 1
                            Next

                            Dim category As CategoryAttribute = New CategoryAttribute("Misc")

                            attrOutter1(propCount1) = category
                            ' A new descriptor, built from the copied attributes, replaces the
                            ' wrapper. The Misc list therefore receives a dictionary-keyed
                            ' descriptor, whereas category matches receive the wrapper.
                            myPropertyInnerList = New DictionaryPropertyDescriptor(_dictionary, entry.Key, attrOutter1)

                            Misc.Add(myPropertyInnerList)
                            flag = True
                            Exit For
                        End If

                    Next
                    ' Grouped properties skip the top-level add, so they appear only inside their
                    ' group node.
                    If flag = True Then
                        Continue For
                    End If

                End If
            Else
                ' Keyword-classified entries always get a descriptor built from their collected
                ' attributes. Only the Actions and Code groups divert it to a list.
                ' DatabaseFormulas, Queries, Page and Styles entries leave ActionsGroup empty and
                ' fall through to the top-level add.
                myPropertyInnerList = New DictionaryPropertyDescriptor(_dictionary, entry.Key, attrs)
                Select Case ActionsGroup
                    Case "Actions"
                        actions.Add(myPropertyInnerList)
                        Continue For
                    Case "Code"
                        code.Add(myPropertyInnerList)
                        Continue For
                End Select
            End If
' Top-level sink. It receives pass-through descriptors, Booleans, ID properties, wrappers with
' unlisted categories or no attributes, and keyword entries without a group.
PropertyDescriptor:
            propList.Add(myPropertyInnerList)
        Next

        ' Group nodes are built only if at least one list received a descriptor. Otherwise the
        ' collection holds only top-level properties.
        If (actions.Count > 0 OrElse formatting.Count > 0 OrElse behavior.Count > 0 OrElse appearance.Count > 0 OrElse code.Count > 0 OrElse popups.Count > 0 OrElse filter.Count > 0 OrElse accessibility.Count > 0 OrElse layout.Count > 0 OrElse events.Count > 0 OrElse buttons.Count > 0 OrElse data.Count > 0 OrElse queries.Count > 0 OrElse validator.Count > 0 OrElse autotypeahead.Count > 0 OrElse search.Count > 0 OrElse FCKeditor.Count > 0 OrElse CKeditor.Count > 0 OrElse CuteEditor.Count > 0 OrElse Images.Count > 0 OrElse ViewState.Count > 0 OrElse Misc.Count > 0 OrElse Chart.Count > 0 OrElse Image.Count > 0 OrElse Serializer.Count > 0 OrElse Map.Count > 0 OrElse ChartConfig.Count > 0) Then

            ' One single-element attribute array is shared by every group node, so all nodes sit
            ' under the grid category "Control".
            Dim ActionsInnerAttribute As Attribute() = Nothing
            Dim attrs15(0) As Attribute
            Dim category14 As CategoryAttribute = New CategoryAttribute("Control")
            attrs15(0) = category14
            ActionsInnerAttribute = attrs15

            ' Every block below follows the same pattern, in this fixed order rather than
            ' dictionary order. CreateExpandableObject turns the list and group name into a
            ' dictionary, and a nested adapter wraps it. That adapter is stored under the group
            ' name in a one-entry dictionary, and a descriptor over that dictionary exposes it as
            ' one property. When the nested adapter is asked for properties, it runs this same
            ' method on its own dictionary, with its own empty FormulasList and CodeList.
            If actions.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(actions, "Actions"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)

                ActionsExpand.Add("Actions", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Actions", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If formatting.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(formatting, "Formatting"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)

                ActionsExpand.Add("Formatting", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Formatting", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If behavior.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(behavior, "Behavior"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)

                ActionsExpand.Add("Behavior", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Behavior", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If appearance.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(appearance, "Appearance"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)

                ActionsExpand.Add("Appearance", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Appearance", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If code.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(code, "Code methods"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Code methods", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Code methods", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If popups.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(popups, "Popups"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Popups", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Popups", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If filter.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(filter, "Filter"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Filter", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Filter", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If accessibility.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(accessibility, "Accessibility"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Accessibility", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Accessibility", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If layout.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(layout, "Layout"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Layout", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Layout", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If events.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(events, "Events"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Events", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Events", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If buttons.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(buttons, "Button Actions"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Button Actions", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Button Actions", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If data.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(data, "Data"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Data", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Data", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If validator.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(validator, "Validator"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Validator", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Validator", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If autotypeahead.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(autotypeahead, "Automatic Type Ahead"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Automatic Type Ahead", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Automatic Type Ahead", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If search.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(search, "Search"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Search", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Search", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If

            If FCKeditor.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(FCKeditor, "FCKeditor"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("FCKeditor", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "FCKeditor", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If CKeditor.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(CKeditor, "CKeditor"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("CKeditor", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "CKeditor", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If CuteEditor.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(CuteEditor, "Cute Editor"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Cute Editor", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Cute Editor", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If Images.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(Images, "Images"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Images", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Images", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If ViewState.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(ViewState, "ViewState"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("ViewState", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "ViewState", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If Misc.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(Misc, "Misc"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Misc", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Misc", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If Chart.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(Chart, "Chart"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Chart", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Chart", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If Image.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(Image, "Image"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Image", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Image", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If Serializer.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(Serializer, "Serializer"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Serializer", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Serializer", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If Map.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(Map, "Map"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Map", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Map", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
            If ChartConfig.Count > 0 Then
                Dim ActionsAdapter As New DictionaryPropertyGridAdapter(PropertyGridUtils.CreateExpandableObject(ChartConfig, "Chart configuration"))
                Dim ActionsExpand As IDictionary(Of String, Object) = New Dictionary(Of String, Object)
                ActionsExpand.Add("Chart configuration", ActionsAdapter)
                Dim PropDef As New DictionaryPropertyDescriptor(ActionsExpand, "Chart configuration", ActionsInnerAttribute)
                propList.Add(PropDef)
            End If
        End If

        ' ArrayList.ToArray with a type creates a typed array. Every collected item must be a
        ' PropertyDescriptor, or the copy throws InvalidCastException.
        pdArray = CType(propList.ToArray(GetType(PropertyDescriptor)), PropertyDescriptor())
        ' A new collection is returned on every call, so descriptors and group nodes are rebuilt
        ' each time the grid asks.
        Dim objectExpand As New PropertyDescriptorCollection(pdArray)

        Return objectExpand

    End Function

    ''' <summary>
    ''' Maps an entry key to its help text through a chain of exact string comparisons. A key
    ''' matching none of them runs off the end, returning Nothing as the String default. "Control
    ''' Visible" and "Control visible" are listed separately, so either spelling is found even when
    ''' comparison is case-sensitive.
    ''' </summary>
    Public Function GetActionsDescription(ByVal PropertyName As String) As String
        If PropertyName = "Initialize when adding record" Then
            Return "Initializes user interface control when adding record to database."
        ElseIf PropertyName = "Initialize when editing record" Then
            Return "Initializes user interface control when updating a record in the database."
        ElseIf PropertyName = "Initialize when showing record" Then
            Return "Initializes user interface control when showing a record from the database."
        ElseIf PropertyName = "Save into cookie" Then
            Return "Saves user interface control value into a cookie."
        ElseIf PropertyName = "Save into database" Then
            Return "Saves user interface control value into database field."
        ElseIf PropertyName = "Save into session variable" Then
            Return "Saves user interface control value into a session variable."
        ElseIf PropertyName = "Validate when saving record" Then
            Return "Implements custom data validation when saving database record."
        ElseIf PropertyName = "Populate from static list" Then
            Return "Populates user interface control from static list."
        ElseIf PropertyName = "Populate from database" Then
            Return "Populates user interface control from database records."
        ElseIf PropertyName = "Initialize display text" Then
            Return "Initializes user interface control text."
        ElseIf PropertyName = "Control Visible" Then
            Return "Shows or hides the user interface control."
        ElseIf PropertyName = "Action" Then
            Return "The action to take when button is clicked."
        ElseIf PropertyName = "Redirect" Then
            Return "Page redirection action to take when button is clicked."
        ElseIf PropertyName = "Send email" Then
            Return "Email(s) to send when button is clicked."
        ElseIf PropertyName = "Chart title" Then
            Return "Specifies text displayed above the chart."
        ElseIf PropertyName = "Index label" Then
            Return "Specifies field or formula from the chart’s DataSource which is displayed along the index axis or above the chart columns."
        ElseIf PropertyName = "Index remainder label" Then
            Return "Specifies text displayed along the index axis at the remainder value or above the remainder column."
        ElseIf PropertyName = "Index title" Then
            Return "Specifies text displayed on the side or below the index axis."
        ElseIf PropertyName = "Redirect URL column" Then
            Return "Enables click through the chart’s column or bar."
        ElseIf PropertyName = "Value data" Then
            Return "Specifies field or formula from the chart’s DataSource which returns a set’s value. Has to be numeric."
        ElseIf PropertyName = "Value title" Then
            Return "Specifies text displayed on the side or below the value axis."
        ElseIf PropertyName = "Apply to" Then
            Return "Specifies the table to which this filter control applies."
        ElseIf PropertyName = "Display as" Then
            Return "Specifies a formula that controls how the filter values are displayed."
        ElseIf PropertyName = "Initialize" Then
            Return "Specifies a formula that initializes the filter’s value when the filter control is initially loaded."
        ElseIf PropertyName = "Default value" Then
            Return "Specifies default value for this field."
        ElseIf PropertyName = "Initialize when inserting record" Then
            Return "Specifies a formula that sets this field to a specific value when a new record is inserted into the database."
        ElseIf PropertyName = "Initialize when reading record" Then
            Return "Specifies a formula that sets this field to a specific value when a record is retrieved from the database."
        ElseIf PropertyName = "Initialize when updating record" Then
            Return "Specifies a formula that initializes this field to a specific value when a record is updated in the database."
        ElseIf PropertyName = "Label text" Then
            Return "Specifies the text to display in user interface label controls corresponding to this field."
        ElseIf PropertyName = "Validate when inserting record" Then
            Return "Specifies a formula that validates the field’s value before inserting a new record in the database."
        ElseIf PropertyName = "Validate when updating record" Then
            Return "Specifies a formula that validates a field’s value before updating a record in the database."
        ElseIf PropertyName = "Control visible" Then
            Return "Shows or hides the user interface control."
        End If
    End Function

    ''' <summary>
    ''' Same lookup pattern for code-method keys, which include their trailing parentheses, such as
    ''' "Init()". An unmatched key yields Nothing.
    ''' </summary>
    Public Function GetCodeMethodDescription(ByVal PropertyName As String) As String
        If PropertyName = "Set()" Then
            Return "Sets value into the user interface control."
        ElseIf PropertyName = "Get()" Then
            Return "Retrieves value from the user interface control."
        ElseIf PropertyName = "Validate()" Then
            Return "Executes your custom data validation code on user interface control."
        ElseIf PropertyName = "TextChanged()" Then
            Return "Executes your custom code when text is changed in user interface control."
        ElseIf PropertyName = "Populate()" Then
            Return "Initializes user interface control with values."
        ElseIf PropertyName = "SelectedIndexChanged()" Then
            Return "Implements your custom code when selected value changes in user interface control."
        ElseIf PropertyName = "Click()" Then
            Return "Executes your custom code when button is clicked."
        ElseIf PropertyName = "CreateOrderBy()" Then
            Return "Constructs an ‘Order By’ object that defines the sorting order in the table or record control query."
        ElseIf PropertyName = "DataBind()" Then
            Return "Initializes all user interface controls to their corresponding database field values, using the fields’ respective initialization formulas."
        ElseIf PropertyName = "Init()" Then
            Return "Handles the Init event for this control."
        ElseIf PropertyName = "Load()" Then
            Return "Handles the Load event for this control."
        ElseIf PropertyName = "LoadData()" Then
            Return "Loads the data value from the database, sets the appropriate pagination and then calls the CreateWhereClause() and CreateOrderBy() code methods."
        ElseIf PropertyName = "PreRender()" Then
            Return "Handles the PreRender event and then calls the LoadData() and DataBind() code methods."
        ElseIf PropertyName = "SaveData()" Then
            Return "Saves data from the table or record control into the database."
        ElseIf PropertyName = "CreateWhereClause()" Then
            Return "Constructs WHERE clause for the table or record control query."
        ElseIf PropertyName = "SelectedIndexChanged()" Then
            Return "Runs your custom code when the selected value changes in the user interface control."
        ElseIf PropertyName = "CreateWhereClause_DropDown()" Then
            Return "Constructs the WHERE clause for the query that populates the dropdown list."
        ElseIf PropertyName = "CreateWhereClause_ListBox()" Then
            Return "Constructs WHERE clause for the listbox query"
        ElseIf PropertyName = "CheckedChanged()" Then
            Return "Implements your custom code when selected value changes in user interface control."
        ElseIf PropertyName = "GetUIData()" Then
            Return "The GetUIData method is called from SaveData to retrieve the values from the user interface controls into a database record so that it can be saved."
        End If
    End Function

    ''' <summary>
    ''' Used only for Styles entries. Keys other than Cell, Row and Table yield Nothing.
    ''' </summary>
    Public Function GetFormattingDescription(ByVal PropertyName As String) As String
        If PropertyName = "Cell" Then
            Return "<td> tag attributes for the HTML table cell."
        ElseIf PropertyName = "Row" Then
            Return "<tr> tag attributes for the HTML table row."
        ElseIf PropertyName = "Table" Then
            Return "<table> tag attributes for the HTML table."
        End If
    End Function

    ''' <summary>
    ''' Used only for entries whose first element's Value equals "Page". Any key except the single
    ''' one listed yields Nothing.
    ''' </summary>
    Public Function GetPageDescription(ByVal PropertyName As String) As String
        If PropertyName = "Page directives" Then
            Return "ASP.NET directives to include in the generated page’s prologue or epilogue areas."
        End If
    End Function

    ''' <summary>
    ''' Used only for Boolean entries. Unlike the other lookups, an unmatched key returns the key
    ''' itself, so the description is never left as Nothing.
    ''' </summary>
    Public Function GetDescription(ByVal PropertyName As String) As String
        If PropertyName = "Enforce Https" Then
            Return "Enforce https protocol on RESTful API Provider – Consumer communication."
        ElseIf PropertyName = "Enforce Encryption" Then
            Return "Enforce encryption on RESTful API Provider – Consumer communication."
        ElseIf PropertyName = "Enforce Public-Private Key" Then
            Return "Enforce public-private key HMAC-SHA1 signature for a HTTP request to ensure proper consumer authentication."
        Else
            Return PropertyName
        End If

    End Function
End Class
End Namespace
