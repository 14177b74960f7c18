' Describes the design-time layout of a control as classes that can be serialized to XML. A
' ControlType holds any number of code tabs and one formula tab. The formula tab holds category
' nodes and formula nodes, and each category node holds its own formula nodes. Each formula node
' carries one panel appearance for each of five record and table modes. XmlSerializer maps
' properties marked XmlAttribute to attributes and the rest to child elements, so the nesting of
' properties is the nesting of the XML document.
Namespace Designer

    ''' <summary>
    ''' Serializable allows runtime serialization. DebuggerStepThrough makes the debugger step over
    ''' these simple accessors. DesignerCategory("code") keeps the IDE from trying to open the class
    ''' in a visual designer.
    ''' </summary>
    <System.Serializable(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
    Public Class ControlType

        ''' <summary>
        ''' Stays Nothing until a caller assigns an array or a document with at least one CodeTab
        ''' element is read, so readers of CodeTab must allow for Nothing as well as for an empty
        ''' array.
        ''' </summary>
        Private codeTabField() As CodeTabType

        Private formulaTabField As FormulaTabType

        Private typeField As String

        Private subTypeField As String

        Private insideRecordGridField As String

        ''' <summary>
        ''' Both optional attributes start at "", which is their DefaultValue. A new instance
        ''' therefore writes neither SubType nor InsideRecordGrid, and a document that omits them
        ''' reads back as "" rather than Nothing, because the deserializer sets only the attributes
        ''' it finds.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.subTypeField = ""
            Me.insideRecordGridField = ""
        End Sub

        ''' <summary>
        ''' XmlElement on an array property writes each item as a repeated CodeTab element directly
        ''' under the control element, with no wrapping element. Reading gathers all of these
        ''' elements back into one array.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("CodeTab")> _
        Public Property CodeTab() As CodeTabType()
            Get
                Return Me.codeTabField
            End Get
            Set(ByVal value As CodeTabType())
                Me.codeTabField = value
            End Set
        End Property

        ''' <summary>
        ''' With no XML mapping attribute this becomes a single FormulaTab child element. When the
        ''' value is Nothing, no element is written.
        ''' </summary>
        Public Property FormulaTab() As FormulaTabType
            Get
                Return Me.formulaTabField
            End Get
            Set(ByVal value As FormulaTabType)
                Me.formulaTabField = value
            End Set
        End Property

        ''' <summary>
        ''' Bracketed because Type is a Visual Basic keyword; the XML attribute is still named Type.
        ''' It has no DefaultValue and the constructor does not set it, so it is Nothing whenever
        ''' the attribute is absent.
        ''' </summary>
        <System.Xml.Serialization.XmlAttribute()> _
        Public Property [Type]() As String
            Get
                Return Me.typeField
            End Get
            Set(ByVal value As String)
                Me.typeField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer leaves out an attribute whose value equals its DefaultValue. Assigning ""
        ''' here therefore removes SubType from the written XML instead of writing it as empty.
        ''' </summary>
        <System.ComponentModel.DefaultValue(""), _
         System.Xml.Serialization.XmlAttribute()> _
        Public Property SubType() As String
            Get
                Return Me.subTypeField
            End Get
            Set(ByVal value As String)
                Me.subTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Behaves like SubType: a value of "" is not written, and a missing attribute reads back
        ''' as the constructor's "".
        ''' </summary>
        <System.Xml.Serialization.XmlAttribute(), _
         System.ComponentModel.DefaultValue("")> _
        Public Property InsideRecordGrid() As String
            Get
                Return Me.insideRecordGridField
            End Get
            Set(ByVal value As String)
                Me.insideRecordGridField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A named group inside a formula tab. Its text and pass-through attributes are all Nothing
    ''' unless they are present in the XML, because the constructor sets nothing. Its formula nodes
    ''' appear as repeated FormulaNode elements with no wrapper.
    ''' </summary>
    <System.Serializable(), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
    Public Class CategoryNodeType

        Private formulaNodeField() As FormulaNodeType

        Private textField As String

        ''' <summary>
        ''' The pass-through name and value are kept in two independent attributes. Nothing here
        ''' requires both to be set together.
        ''' </summary>
        Private withPassThroughAttributeNameField As String

        Private withPassThroughAttributeValueField As String

        Public Sub New()
            MyBase.New()
        End Sub

        <System.Xml.Serialization.XmlElement("FormulaNode")> _
        Public Property FormulaNode() As FormulaNodeType()
            Get
                Return Me.formulaNodeField
            End Get
            Set(ByVal value As FormulaNodeType())
                Me.formulaNodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttribute()> _
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set(ByVal value As String)
                Me.textField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttribute()> _
        Public Property WithPassThroughAttributeName() As String
            Get
                Return Me.withPassThroughAttributeNameField
            End Get
            Set(ByVal value As String)
                Me.withPassThroughAttributeNameField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttribute()> _
        Public Property WithPassThroughAttributeValue() As String
            Get
                Return Me.withPassThroughAttributeValueField
            End Get
            Set(ByVal value As String)
                Me.withPassThroughAttributeValueField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The tab's root content. Category nodes and formula nodes sit in separate arrays, and
    ''' XmlSerializer writes them in property order: every CategoryNode element first, then every
    ''' FormulaNode element. Any interleaving of the two kinds in a source document is therefore
    ''' lost on a round trip.
    ''' </summary>
    <System.Serializable(), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
     System.ComponentModel.DesignerCategory("code")> _
    Public Class FormulaTabType

        Private categoryNodeField() As CategoryNodeType

        Private formulaNodeField() As FormulaNodeType

        Private textField As String

        Public Sub New()
            MyBase.New()
        End Sub

        <System.Xml.Serialization.XmlElement("CategoryNode")> _
        Public Property CategoryNode() As CategoryNodeType()
            Get
                Return Me.categoryNodeField
            End Get
            Set(ByVal value As CategoryNodeType())
                Me.categoryNodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("FormulaNode")> _
        Public Property FormulaNode() As FormulaNodeType()
            Get
                Return Me.formulaNodeField
            End Get
            Set(ByVal value As FormulaNodeType())
                Me.formulaNodeField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttribute()> _
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set(ByVal value As String)
                Me.textField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A leaf entry in the formula tree. Each of the five appearance properties is a child element
    ''' named after the property, and any that is Nothing is not written, so a node can define
    ''' appearances for only some of the record and table modes.
    ''' </summary>
    <System.Serializable(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class FormulaNodeType

        Private addRecordField As PanelAppearanceType

        Private editRecordField As PanelAppearanceType

        Private showRecordField As PanelAppearanceType

        Private editTableField As PanelAppearanceType

        Private showTableField As PanelAppearanceType

        Private textField As String

        Private panelControlClassField As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property AddRecord() As PanelAppearanceType
            Get
                Return Me.addRecordField
            End Get
            Set(ByVal value As PanelAppearanceType)
                Me.addRecordField = value
            End Set
        End Property

        Public Property EditRecord() As PanelAppearanceType
            Get
                Return Me.editRecordField
            End Get
            Set(ByVal value As PanelAppearanceType)
                Me.editRecordField = value
            End Set
        End Property

        Public Property ShowRecord() As PanelAppearanceType
            Get
                Return Me.showRecordField
            End Get
            Set(ByVal value As PanelAppearanceType)
                Me.showRecordField = value
            End Set
        End Property

        Public Property EditTable() As PanelAppearanceType
            Get
                Return Me.editTableField
            End Get
            Set(ByVal value As PanelAppearanceType)
                Me.editTableField = value
            End Set
        End Property

        Public Property ShowTable() As PanelAppearanceType
            Get
                Return Me.showTableField
            End Get
            Set(ByVal value As PanelAppearanceType)
                Me.showTableField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttribute()> _
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set(ByVal value As String)
                Me.textField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttribute()> _
        Public Property PanelControlClass() As String
            Get
                Return Me.panelControlClassField
            End Get
            Set(ByVal value As String)
                Me.panelControlClassField = value
            End Set
        End Property
    End Class

End Namespace
