' Holds the stored settings of one button as public properties over private fields with defaults,
' so XmlSerializer can write each property as its own element and read it back. Initialise
' overlays another instance's values onto this one, and GetXMLstring turns this instance into an
' XML string. Clone makes an independent copy by passing that string through the shared parser
' GeButtonlControlFromString, which returns Nothing instead of throwing on bad input.
' CreateOrUpdateCustomProperty treats the CustomProperties array as a list keyed by name. It
' creates the array on first use and grows it by one slot for each new name.
Namespace Designer
#Region "Button"

'<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class ButtonControl

    '<remarks/>
    Public Property FieldName() As String
        Get
            Return Me.fieldNameField
        End Get
        Set(ByVal value As String)
            Me.fieldNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    '<remarks/>
    Public Property Index() As Int32
        Get
            Return Me.indexField
        End Get
        Set(ByVal value As Int32)
            Me.indexField = value
        End Set
    End Property

    '<remarks/>
    Public Property ParentName() As String
        Get
            Return Me.parentNameField
        End Get
        Set(ByVal value As String)
            Me.parentNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property TableName() As String
        Get
            Return Me.tableNameField
        End Get
        Set(ByVal value As String)
            Me.tableNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property IsShown() As Boolean
        Get
            Return Me.isShownField
        End Get
        Set(ByVal value As Boolean)
            Me.isShownField = value
        End Set
    End Property

    '<remarks/>
    Public Property ButtonActionType() As ButtonActionName
        Get
            Return Me.buttonActionTypeField
        End Get
        Set(ByVal value As ButtonActionName)
            Me.buttonActionTypeField = value
        End Set
    End Property

    '<remarks/>
    Public Property CausesValidation() As Boolean
        Get
            Return Me.causesValidationField
        End Get
        Set(ByVal value As Boolean)
            Me.causesValidationField = value
        End Set
    End Property

    '<remarks/>
    Public Property ImageURL() As String
        Get
            Return Me.imageURLField
        End Get
        Set(ByVal value As String)
            Me.imageURLField = value
        End Set
    End Property

    '<remarks/>
    Public Property CommandName() As String
        Get
            Return Me.commandNameField
        End Get
        Set(ByVal value As String)
            Me.commandNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property Consumers() As String
        Get
            Return Me.consumersField
        End Get
        Set(ByVal value As String)
            Me.consumersField = value
        End Set
    End Property

    '<remarks/>
    Public Property RedirectURL() As String
        Get
            Return Me.redirectURLField
        End Get
        Set(ByVal value As String)
            Me.redirectURLField = value
        End Set
    End Property

    '<remarks/>
    Public Property Onmouseover() As String
        Get
            Return Me.onmouseoverField
        End Get
        Set(ByVal value As String)
            Me.onmouseoverField = value
        End Set
    End Property

    '<remarks/>
    Public Property Onmouseout() As String
        Get
            Return Me.onmouseoutField
        End Get
        Set(ByVal value As String)
            Me.onmouseoutField = value
        End Set
    End Property

    '<remarks/>
    Public Property ToolTip() As String
        Get
            Return Me.toolTipField
        End Get
        Set(ByVal value As String)
            Me.toolTipField = value
        End Set
    End Property

    '<remarks/>
    Public Property Text() As String
        Get
            Return Me.textField
        End Get
        Set(ByVal value As String)
            Me.textField = value
        End Set
    End Property

    '<remarks/>
    <Xml.Serialization.XmlArrayItem("CustomProperty", IsNullable:=False)> _
    Public Property CustomProperties() As CustomPropertyType()
        Get
            ' Written as a CustomProperties element that wraps one CustomProperty element per
            ' entry; when the array is Nothing no element is written, and an instance read back
            ' from that XML also has Nothing here.
            Return Me.customPropertiesField
        End Get
        Set(ByVal value As CustomPropertyType())
            Me.customPropertiesField = value
        End Set
    End Property

    'Add properties for new meta data here
    'for metadata on levels above control - form, development, application

    Private fieldNameField As String = ""
    Private nameField As String = ""
    Private indexField As Integer = 0 'when set 0, means unassigned
    Private parentNameField As String = ""
    Private tableNameField As String = ""
    ''' <summary>
    ''' These field initializers are the values a newly constructed or deserialized instance starts
    ''' with, and any member missing from loaded XML keeps them; for example, a button is shown
    ''' unless the XML sets IsShown to false.
    ''' </summary>
    Private isShownField As Boolean = True

    ''' <summary>
    ''' Has no initializer, so it starts at the default value of ButtonActionName.
    ''' </summary>
    Private buttonActionTypeField As ButtonActionName
    Private causesValidationField As Boolean = False
    Private imageURLField As String = ""

    Private commandNameField As String = ""
    Private consumersField As String = ""
    Private redirectURLField As String = ""
    Private onmouseoverField As String = ""
    Private onmouseoutField As String = ""
    Private toolTipField As String = ""
    Private textField As String = ""
    ''' <summary>
    ''' Starts as Nothing; CreateOrUpdateCustomProperty allocates it on its first call.
    ''' </summary>
    Private customPropertiesField() As CustomPropertyType


    'Add new fields here
    'remember to edit the Initialise method below(if needed, eg for all simple types)
    '''''MetaData level Method, but Button is at its lowest Level

    Friend Sub Initialise(ByVal bctrl As ButtonControl)

        ' A Nothing source leaves this instance unchanged.
        If IsNothing(bctrl) Then
            Return
        End If

        Dim s As String
        Dim t As Boolean
        Dim i As Integer
        Dim ba As ButtonActionName

        ba = bctrl.ButtonActionType
        If Not IsNothing(ba) Then
            Me.ButtonActionType = ba
        End If

        ' A Boolean is boxed when passed to IsNothing and never tests as Nothing, so this copy
        ' always happens, False included; the same holds for Index and IsShown below.
        t = bctrl.CausesValidation
        If Not IsNothing(t) Then
            Me.CausesValidation = t
        End If

        ' String members are copied only when the source's value is not Nothing, so a Nothing on
        ' the source keeps this instance's current string, while an empty string still overwrites
        ' it.
        s = bctrl.CommandName
        If Not IsNothing(s) Then
            Me.CommandName = s
        End If

        s = bctrl.Consumers
        If Not IsNothing(s) Then
            Me.Consumers = s
        End If

        s = bctrl.FieldName
        If Not IsNothing(s) Then
            Me.FieldName = s
        End If

        s = bctrl.ImageURL
        If Not IsNothing(s) Then
            Me.ImageURL = s
        End If

        ' An Index of 0 on the source is copied too, which resets this instance to the unassigned
        ' value.
        i = bctrl.Index
        If Not IsNothing(i) Then
            Me.Index = i
        End If

        t = bctrl.IsShown
        If Not IsNothing(t) Then
            Me.IsShown = t
        End If

        s = bctrl.Name
        If Not IsNothing(s) Then
            Me.Name = s
        End If

        s = bctrl.Onmouseout
        If Not IsNothing(s) Then
            Me.Onmouseout = s
        End If

        s = bctrl.Onmouseover
        If Not IsNothing(s) Then
            Me.Onmouseover = s
        End If

        s = bctrl.ParentName
        If Not IsNothing(s) Then
            Me.ParentName = s
        End If

        s = bctrl.RedirectURL
        If Not IsNothing(s) Then
            Me.RedirectURL = s
        End If

        s = bctrl.TableName
        If Not IsNothing(s) Then
            Me.TableName = s
        End If

        s = bctrl.ToolTip
        If Not IsNothing(s) Then
            Me.ToolTip = s
        End If

    End Sub


    ''' <summary>
    ''' Serializes this whole instance through its public read/write properties, including the
    ''' CustomProperties array; GeButtonlControlFromString reverses the process.
    ''' </summary>
    Friend Function GetXMLstring() As String

        'add any more attributes to XML node as desired

        Dim template As Type = GetType(ButtonControl)
        Dim xmlser As Xml.Serialization.XmlSerializer
        xmlser = New Xml.Serialization.XmlSerializer(template)

        Dim sw As System.IO.StringWriter = New System.IO.StringWriter()

        ' Writing through a StringWriter makes the XML declaration give utf-16 as its encoding.
        xmlser.Serialize(sw, Me)
        Dim xmlstr As String = sw.ToString()
        sw.Close()
        Return xmlstr


    End Function

    'can add clone function instead of doing in metadataUtil and compareObject failure is not an option
    Friend Function Clone() As ButtonControl
        ' The copy is made by serializing this instance and deserializing the text, so every
        ' serialized property, arrays included, ends up in new objects that this instance does not
        ' share.
        Dim srcBtnctrl As ButtonControl = New ButtonControl()

        Dim srcbtnStr As String = Me.GetXMLstring()

        ' If parsing fails, the parser returns Nothing, and Clone returns Nothing as well.
        srcBtnctrl = ButtonControl.GeButtonlControlFromString(srcbtnStr)
        Return srcBtnctrl

    End Function

    ''''StringToButtonTemplate . 
    'assume that xmlisSingle valid - single xmlButtonTemplat node

    Friend Shared Function GeButtonlControlFromString(ByVal pnlCtrlInStr As String) As ButtonControl

        'add any more attributes to XML node as desired

        Dim sr As System.IO.StringReader

        ' Any exception during reading or deserializing is caught below and turned into a Nothing
        ' result, for example malformed XML, a root element other than ButtonControl, or a Nothing
        ' input string.
        Try

            sr = New System.IO.StringReader(pnlCtrlInStr)

            Dim tr As Xml.XmlTextReader
            tr = New Xml.XmlTextReader(sr)
            ' Clearing the resolver stops the reader from fetching external resources, such as
            ' DTDs, that the text refers to.
            tr.XmlResolver = Nothing

            Dim xmlser As Xml.Serialization.XmlSerializer
            xmlser = New Xml.Serialization.XmlSerializer(GetType(ButtonControl))

            ' The serializer builds the result with the parameterless constructor, so elements
            ' missing from the text leave the field-initializer defaults in place.
            Dim ButtonCtrl_cpy As ButtonControl = CType(xmlser.Deserialize(tr), ButtonControl)

            Return ButtonCtrl_cpy

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Friend Sub CreateOrUpdateCustomProperty(ByVal propertyName As String, ByVal value As String)

        ' First entry: allocates a one-element array that holds the new name and value.
        If CustomProperties Is Nothing Then
            ReDim CustomProperties(0)
            CustomProperties(0) = New CustomPropertyType
            CustomProperties(0).Name = propertyName
            CustomProperties(0).Value = value
            Exit Sub
        End If

        ' Updates the value of the first entry whose name matches under
        ' StringUtils.InvariantEquals with its flag set to True, then stops, so a later entry with
        ' the same name is left unchanged.
        For Each item As CustomPropertyType In CustomProperties
            If BaseClasses.Utils.StringUtils.InvariantEquals(propertyName, item.Name, True) Then

                item.Value = value
                Exit Sub
            End If
        Next

        ' No match: grows the array by one and keeps the existing entries; for example, a length
        ' of 2 gives an upper bound of 2 and a length of 3, and the new entry goes in slot 2.
        ReDim Preserve CustomProperties(CustomProperties.Length)
        CustomProperties(CustomProperties.Length - 1) = New CustomPropertyType
        CustomProperties(CustomProperties.Length - 1).Name = propertyName
        CustomProperties(CustomProperties.Length - 1).Value = value
    End Sub

End Class

#End Region

End Namespace
