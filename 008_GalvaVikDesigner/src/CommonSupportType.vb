' Defines the XML-serializable model for designer options: an OptionGroup tree whose nodes hold
' options, nested groups and panel styles, with each option optionally limited by a
' ValueDescriptor that is either a numeric ValueRange or a ValueList of items. Property attributes
' decide the XML shape: XmlAttribute members become attributes, arrays marked XmlElement become
' repeated child elements without a wrapper, and the rest become child elements. OptionGroup,
' Option and OptnListItem convert to and from XML strings and clone themselves by a round trip
' through that text. MoveOptionGroup and MoveOption edit two parent groups by name, removing
' matches from the source and placing a copy into the target.
Imports System.Xml.Serialization


''' <summary>
''' A node of the option tree. Serializable also allows runtime serialization beside XmlSerializer,
''' and DebuggerStepThrough makes the debugger step over these members.
''' </summary>
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code")> _
Public Class OptionGroup

    Private displaynameField As String
    Private descriptionField As String
    Private optionField As [Option]()
    Private optiongroupField As OptionGroup()
    Private panelstyleField As PanelStyle()
    Private nameField As String
    Private featureField As String
    Private displayorderField As String

    Public Property displayname() As String
        Get
            Return Me.displaynameField
        End Get
        Set
            Me.displaynameField = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property

    ''' <summary>
    ''' Each array entry is written as its own &lt;option&gt; element directly under the group, with
    ''' no enclosing list element.
    ''' </summary>
    <XmlElement("option")> _
    Public Property [option]() As [Option]()
        Get
            Return Me.optionField
        End Get
        Set
            Me.optionField = value
        End Set
    End Property

    ''' <summary>
    ''' Groups nest through this array, so a group can hold subgroups to any depth.
    ''' </summary>
    <XmlElement("optiongroup")> _
    Public Property optiongroup() As OptionGroup()
        Get
            Return Me.optiongroupField
        End Get
        Set
            Me.optiongroupField = value
        End Set
    End Property

    <XmlElement("panelstyle")> _
    Public Property panelstyle() As PanelStyle()
        Get
            Return Me.panelstyleField
        End Get
        Set
            Me.panelstyleField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property feature() As String
        Get
            Return Me.featureField
        End Get
        Set
            Me.featureField = value
        End Set
    End Property

    ''' <summary>
    ''' Declared as xsd integer but held as a String, so the text is kept as written and must be
    ''' parsed before any numeric ordering.
    ''' </summary>
    <XmlAttribute(DataType:="integer")> _
    Public Property displayorder() As String
        Get
            Return Me.displayorderField
        End Get
        Set
            Me.displayorderField = value
        End Set
    End Property

    ''' <summary>
    ''' Expects an OptionGroup root element, since no XmlRoot attribute renames it; Deserialize
    ''' throws InvalidOperationException on malformed XML or a different root. A new serializer is
    ''' built on each call.
    ''' </summary>
    Public Shared Function GetFromString(ByVal str As String) As OptionGroup
        Dim xmlSer As XmlSerializer
        Dim objType As Type
        objType = GetType(OptionGroup)
        xmlSer = New XmlSerializer(objType)
        Dim obj As OptionGroup
        Dim sr As New System.IO.StringReader(str)
        obj = CType(xmlSer.Deserialize(sr), OptionGroup)
        sr.Close()
        Return obj
    End Function


    ''' <summary>
    ''' StringWriter reports UTF-16, so the XML declaration in the returned text names utf-16.
    ''' </summary>
    Public Shared Function SaveToXMLstring(ByVal myPage As OptionGroup) As String

        Dim myData As String
        Dim xmlSer As XmlSerializer = New XmlSerializer(GetType(OptionGroup))

        Dim myWriter As System.IO.StringWriter = New System.IO.StringWriter
        xmlSer.Serialize(myWriter, myPage)

        myData = myWriter.ToString()
        myWriter.Close()
        Return myData


    End Function

    ''' <summary>
    ''' Makes a deep copy by serializing and parsing back, so the copy shares no arrays or child
    ''' objects with Me; only state that XmlSerializer writes survives, which excludes a ValueRange
    ''' bound whose Specified flag is False.
    ''' </summary>
    Public Function Clone() As OptionGroup
        Return GetFromString(SaveToXMLstring(Me))
    End Function


    ''' <summary>
    ''' Moves a child group between parents by name. Every source child with that name is dropped,
    ''' duplicates included; in the target each same-named child is replaced by a fresh clone, or
    ''' one clone is appended when none matches. Example: source [A, B] and target [B, C], moving B,
    ''' give source [A] and target [clone of B, C]; with target [C] the result is [C, clone of B].
    ''' Either parent may be Nothing to only remove or only insert; optionGroupToMove must not be
    ''' Nothing because its name is read in both loops.
    ''' </summary>
    Public Shared Sub MoveOptionGroup(ByVal fromParentOptionGroup As OptionGroup, _
                                        ByVal toParentOptionGroup As OptionGroup, _
                                        ByVal optionGroupToMove As OptionGroup)
        Dim theDescriptorList As New List(Of OptionGroup)

        If fromParentOptionGroup IsNot Nothing AndAlso fromParentOptionGroup.optiongroup IsNot Nothing Then
            For Each childGroup As OptionGroup In fromParentOptionGroup.optiongroup
                If childGroup.name <> optionGroupToMove.name Then
                    theDescriptorList.Add(childGroup)
                End If
            Next
            ' The array is replaced even when nothing matched, so the source always ends up
            ' holding a new array instance.
            fromParentOptionGroup.optiongroup = theDescriptorList.ToArray
        End If

        ' A Nothing optiongroup array is treated as empty, so the group is appended to a target
        ' that has no child groups yet.
        If toParentOptionGroup IsNot Nothing Then
            ' A fresh list keeps source children out of the target. When both parents are the same
            ' group, the first step has already removed the match, so the clone ends up appended
            ' at the end.
            theDescriptorList = New List(Of OptionGroup)

            Dim found As Boolean = False
            For Each childGroup As OptionGroup In If(toParentOptionGroup.optiongroup, New OptionGroup() {})
                If childGroup.name = optionGroupToMove.name Then
                    ' A clone is stored rather than the caller's object, so later edits to
                    ' optionGroupToMove do not reach the target tree.
                    theDescriptorList.Add(optionGroupToMove.Clone)
                    found = True
                Else
                    theDescriptorList.Add(childGroup)
                End If
            Next

            If found = False Then
                theDescriptorList.Add(optionGroupToMove.Clone)
            End If

            toParentOptionGroup.optiongroup = theDescriptorList.ToArray
        End If
    End Sub
End Class


''' <summary>
''' One configurable setting; value, datatype, defaultvalue and converter are plain text child
''' elements, and this class does no conversion to typed values.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
Public Class [Option]

    Private valueField As String
    Private datatypeField As String
    Private defaultvalueField As String
    Private displaynameField As String
    Private descriptionField As String
    Private converterField As String
    Private valuedescriptorField As ValueDescriptor
    Private nameField As String
    Private readonlyField As String
    Private featureField As String
    Private displayorderField As String

    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property

    Public Property datatype() As String
        Get
            Return Me.datatypeField
        End Get
        Set
            Me.datatypeField = value
        End Set
    End Property

    Public Property defaultvalue() As String
        Get
            Return Me.defaultvalueField
        End Get
        Set
            Me.defaultvalueField = value
        End Set
    End Property

    Public Property displayname() As String
        Get
            Return Me.displaynameField
        End Get
        Set
            Me.displaynameField = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property

    Public Property converter() As String
        Get
            Return Me.converterField
        End Get
        Set
            Me.converterField = value
        End Set
    End Property

    ''' <summary>
    ''' Optional limit on allowed values; Nothing writes no valuedescriptor element.
    ''' </summary>
    Public Property valuedescriptor() As ValueDescriptor
        Get
            Return Me.valuedescriptorField
        End Get
        Set
            Me.valuedescriptorField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text rather than Boolean, so the attribute string is kept exactly as read.
    ''' </summary>
    <XmlAttribute()> _
    Public Property [readonly]() As String
        Get
            Return Me.readonlyField
        End Get
        Set
            Me.readonlyField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property feature() As String
        Get
            Return Me.featureField
        End Get
        Set
            Me.featureField = value
        End Set
    End Property

    <XmlAttribute(DataType:="integer")> _
    Public Property displayorder() As String
        Get
            Return Me.displayorderField
        End Get
        Set
            Me.displayorderField = value
        End Set
    End Property

    ''' <summary>
    ''' Same round-trip helpers as OptionGroup, except that the expected root element is Option.
    ''' </summary>
    Public Shared Function GetFromString(ByVal str As String) As [Option]
        Dim xmlSer As XmlSerializer
        Dim objType As Type
        objType = GetType([Option])
        xmlSer = New XmlSerializer(objType)
        Dim obj As [Option]
        Dim sr As New System.IO.StringReader(str)
        obj = CType(xmlSer.Deserialize(sr), [Option])
        sr.Close()
        Return obj
    End Function


    Public Shared Function SaveToXMLstring(ByVal myPage As [Option]) As String

        Dim myData As String
        Dim xmlSer As XmlSerializer = New XmlSerializer(GetType([Option]))

        Dim myWriter As System.IO.StringWriter = New System.IO.StringWriter
        xmlSer.Serialize(myWriter, myPage)

        myData = myWriter.ToString()
        myWriter.Close()
        Return myData


    End Function

    ''' <summary>
    ''' Deep copy through XML text, with the same limits as OptionGroup.Clone.
    ''' </summary>
    Public Function Clone() As [Option]
        Return GetFromString(SaveToXMLstring(Me))
    End Function


    ''' <summary>
    ''' Applies the MoveOptionGroup rules to the option arrays: every matching option leaves the
    ''' source, and the target gets a clone in place of each match or appended at the end. Example:
    ''' moving option x from [x, y] to [z] leaves [y] and [z, clone of x].
    ''' </summary>
    Public Shared Sub MoveOption(ByVal fromParentOptionGroup As OptionGroup, _
                                        ByVal toParentOptionGroup As OptionGroup, _
                                        ByVal optToMove As [Option])

        Dim theOptList As New List(Of [Option])

        If fromParentOptionGroup IsNot Nothing AndAlso fromParentOptionGroup.option IsNot Nothing Then
            For Each opt As [Option] In fromParentOptionGroup.option
                If opt.name <> optToMove.name Then
                    theOptList.Add(opt)
                End If
            Next
            fromParentOptionGroup.option = theOptList.ToArray
        End If

        If toParentOptionGroup IsNot Nothing Then
            theOptList = New List(Of [Option])

            Dim found As Boolean = False
            ' As in MoveOptionGroup, a Nothing option array is treated as empty, so the option is
            ' appended to a target that has no options yet.
            For Each opt As [Option] In If(toParentOptionGroup.option, New [Option]() {})
                If opt.name = optToMove.name Then
                    theOptList.Add(optToMove.Clone)
                    found = True
                Else
                    theOptList.Add(opt)
                End If
            Next

            If found = False Then
                theOptList.Add(optToMove.Clone)
            End If

            toParentOptionGroup.option = theOptList.ToArray
        End If
    End Sub

End Class

''' <summary>
''' Wraps exactly one choice: the element name selects the type, so &lt;optionrange&gt; yields a
''' ValueRange in Item and &lt;optionlist&gt; a ValueList.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
 DebuggerStepThrough()> _
Public Class ValueDescriptor

    Private itemField As Object

    ''' <summary>
    ''' Serializing an Item of any type other than these two makes XmlSerializer raise an
    ''' InvalidOperationException.
    ''' </summary>
    <XmlElement("optionrange", GetType(ValueRange)), _
     XmlElement("optionlist", GetType(ValueList))> _
    Public Property Item() As Object
        Get
            Return Me.itemField
        End Get
        Set
            Me.itemField = value
        End Set
    End Property
End Class

''' <summary>
''' Each entry of optionitem is written as a repeated &lt;optionitem&gt; element with no wrapper.
''' </summary>
<Serializable(), _
 DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
 System.ComponentModel.DesignerCategory("code")> _
Public Class ValueList

    Private optionitemField As OptnListItem()

    <XmlElement("optionitem")> _
    Public Property optionitem() As OptnListItem()
        Get
            Return Me.optionitemField
        End Get
        Set
            Me.optionitemField = value
        End Set
    End Property
End Class

''' <summary>
''' One entry of a ValueList: value and feature are attributes, while displayname and description
''' are child elements.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategory("code"), _
 DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
Public Class OptnListItem

    Private displaynameField As String
    Private descriptionField As String
    Private valueField As String
    Private featureField As String

    Public Property displayname() As String
        Get
            Return Me.displaynameField
        End Get
        Set
            Me.displaynameField = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property feature() As String
        Get
            Return Me.featureField
        End Get
        Set
            Me.featureField = value
        End Set
    End Property

    ''' <summary>
    ''' Expects an OptnListItem root element; inside a ValueList items are named optionitem, so a
    ''' fragment cut from a list must be renamed before it is passed here.
    ''' </summary>
    Public Shared Function GetFromString(ByVal str As String) As OptnListItem
        Dim xmlSer As XmlSerializer
        Dim objType As Type
        objType = GetType(OptnListItem)
        xmlSer = New XmlSerializer(objType)
        Dim obj As OptnListItem
        Dim sr As New System.IO.StringReader(str)
        obj = CType(xmlSer.Deserialize(sr), OptnListItem)
        sr.Close()
        Return obj
    End Function


    Public Shared Function SaveToXMLstring(ByVal myPage As OptnListItem) As String

        Dim myData As String
        Dim xmlSer As XmlSerializer = New XmlSerializer(GetType(OptnListItem))

        Dim myWriter As System.IO.StringWriter = New System.IO.StringWriter
        xmlSer.Serialize(myWriter, myPage)

        myData = myWriter.ToString()
        myWriter.Close()
        Return myData

    End Function

    Public Function Clone() As OptnListItem
        Return GetFromString(SaveToXMLstring(Me))
    End Function
End Class


''' <summary>
''' One toolbox style setting with current and default value; availablevalue is written as one
''' &lt;availablevalue&gt; element per string.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
 DebuggerStepThrough()> _
Public Class ToolBoxStyle

    Private valueField As String
    Private defaultvalueField As String
    Private displaynameField As String
    Private descriptionField As String
    Private availablevalueField As String()
    Private nameField As String
    Private displayorderField As String

    Public Property value() As String
        Get
            Return Me.valueField
        End Get
        Set
            Me.valueField = value
        End Set
    End Property

    Public Property defaultvalue() As String
        Get
            Return Me.defaultvalueField
        End Get
        Set
            Me.defaultvalueField = value
        End Set
    End Property

    Public Property displayname() As String
        Get
            Return Me.displaynameField
        End Get
        Set
            Me.displaynameField = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property

    <XmlElement("availablevalue")> _
    Public Property availablevalue() As String()
        Get
            Return Me.availablevalueField
        End Get
        Set
            Me.availablevalueField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property

    <XmlAttribute(DataType:="integer")> _
    Public Property displayorder() As String
        Get
            Return Me.displayorderField
        End Get
        Set
            Me.displayorderField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries only a stylename attribute; OptionGroup keeps a list of these in its panelstyle array.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategory("code"), _
 DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
Public Class PanelStyle

    Private stylenameField As String

    <XmlAttribute()> _
    Public Property stylename() As String
        Get
            Return Me.stylenameField
        End Get
        Set
            Me.stylenameField = value
        End Set
    End Property
End Class

''' <summary>
''' Numeric bounds for an option; min and max are Double attributes written only when their
''' Specified flag is True, following the XmlSerializer Specified-member convention.
''' </summary>
<Serializable(), _
 System.ComponentModel.DesignerCategory("code"), _
 DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
Public Class ValueRange

    Private descriptionField As String
    Private minField As Double
    Private minFieldSpecified As Boolean
    Private maxField As Double
    Private maxFieldSpecified As Boolean

    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set
            Me.descriptionField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property min() As Double
        Get
            Return Me.minField
        End Get
        Set
            Me.minField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer sets this to True when the min attribute is present on read; assigning min
    ''' alone leaves it False, so the bound is not written and comes back as 0 after a Clone round
    ''' trip.
    ''' </summary>
    <XmlIgnore()> _
    Public Property minSpecified() As Boolean
        Get
            Return Me.minFieldSpecified
        End Get
        Set
            Me.minFieldSpecified = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property max() As Double
        Get
            Return Me.maxField
        End Get
        Set
            Me.maxField = value
        End Set
    End Property

    ''' <summary>
    ''' Same role for max: a max of 100 with this flag False is not written and reads back as 0.
    ''' </summary>
    <XmlIgnore()> _
    Public Property maxSpecified() As Boolean
        Get
            Return Me.maxFieldSpecified
        End Get
        Set
            Me.maxFieldSpecified = value
        End Set
    End Property
End Class
