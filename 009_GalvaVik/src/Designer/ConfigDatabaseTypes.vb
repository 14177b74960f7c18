' Defines the XML-serializable object model for a tree of database formula entries, with no logic
' beyond storing property values. The root DatabaseFormulaTab holds DatabaseNode elements, and
' each node carries one DatabaseFormulaTabType that holds category nodes and formula nodes side by
' side. Each category node holds its own formula nodes, so a formula node sits either directly
' under a tab or one level down inside a category. XmlSerializer drives everything through the
' attributes: XmlElement names repeated child elements, XmlAttribute maps scalars to attributes,
' and DefaultValue("") lets empty strings be left out on write.
Imports System.Xml.Serialization
Imports System.ComponentModel

Namespace Designer
''' <summary>
''' One entry under the root: its formula tab is written as a child element, while the category,
''' validation type and record-grid values are written as attributes.
''' </summary>
<Serializable(), DebuggerStepThrough(), CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), ComponentModel.DesignerCategoryAttribute("code")> _
Public Class DatabaseNodeType

    Private databaseFormulaTabField As DatabaseFormulaTabType
    Private databaseNodeCategoryField As String
    ''' <summary>
    ''' Starting at "" matches the DefaultValue below, so a missing attribute reads back as an empty
    ''' string rather than Nothing, and an empty value is left out again on write.
    ''' </summary>
    Private validationTypeField As String = ""
    Private databaseInsideRecordGridField As String = ""

    Public Property DatabaseFormulaTab() As DatabaseFormulaTabType
        Get
            Return Me.databaseFormulaTabField

        End Get
        Set(ByVal value As DatabaseFormulaTabType)
            Me.databaseFormulaTabField = value

        End Set
    End Property

    <XmlAttribute()> _
    Public Property DatabaseNodeCategory() As String
        Get
            Return Me.databaseNodeCategoryField

        End Get
        Set(ByVal value As String)
            Me.databaseNodeCategoryField = value

        End Set
    End Property

    <XmlAttribute(), DefaultValue("")> _
    Public Property ValidationType() As String
        Get
            Return Me.validationTypeField

        End Get
        Set(ByVal value As String)
            Me.validationTypeField = value

        End Set
    End Property

    <XmlAttribute(), DefaultValue("")> _
    Public Property DatabaseInsideRecordGrid() As String
        Get
            Return Me.databaseInsideRecordGridField

        End Get
        Set(ByVal value As String)
            Me.databaseInsideRecordGridField = value

        End Set
    End Property

End Class
''' <summary>
''' Groups formula nodes under a caption; the array's items appear as repeated DatabaseFormulaNode
''' elements directly inside this element, with no wrapping container element.
''' </summary>
<Serializable(), DebuggerStepThrough(), CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), ComponentModel.DesignerCategoryAttribute("code")> _
Public Class DatabaseCategoryNodeType

    Private databaseFormulaNodeField() As DatabaseFormulaNodeType

    Private databaseTextField As String

    <XmlElement("DatabaseFormulaNode")> _
    Public Property DatabaseFormulaNode() As DatabaseFormulaNodeType()
        Get
            Return Me.databaseFormulaNodeField

        End Get
        Set(ByVal value() As DatabaseFormulaNodeType)
            Me.databaseFormulaNodeField = value

        End Set
    End Property

    <XmlAttribute()> _
    Public Property DatabaseText() As String
        Get
            Return Me.databaseTextField

        End Get
        Set(ByVal value As String)
            Me.databaseTextField = value

        End Set
    End Property

End Class
''' <summary>
''' Content of one tab. Categories and uncategorized formula nodes live in separate arrays, so on
''' write all category nodes come before all formula nodes, following property order.
''' </summary>
<Serializable(), DebuggerStepThrough(), CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), ComponentModel.DesignerCategoryAttribute("code")> _
Public Class DatabaseFormulaTabType

    Private databaseCategoryNodeField() As DatabaseCategoryNodeType

    Private databaseFormulaNodeField() As DatabaseFormulaNodeType

    Private databaseTextField As String

    <XmlElement("DatabaseCategoryNode")> _
    Public Property DatabaseCategoryNode() As DatabaseCategoryNodeType()
        Get
            Return Me.databaseCategoryNodeField

        End Get
        Set(ByVal value() As DatabaseCategoryNodeType)
            Me.databaseCategoryNodeField = value

        End Set
    End Property

    <XmlElement("DatabaseFormulaNode")> _
    Public Property DatabaseFormulaNode() As DatabaseFormulaNodeType()
        Get
            Return Me.databaseFormulaNodeField

        End Get
        Set(ByVal value() As DatabaseFormulaNodeType)
            Me.databaseFormulaNodeField = value

        End Set
    End Property

    <XmlAttribute()> _
    Public Property DatabaseText() As String
        Get
            Return Me.databaseTextField

        End Get
        Set(ByVal value As String)
            Me.databaseTextField = value

        End Set
    End Property

End Class
''' <summary>
''' Leaf of the tree: display text plus the name of a panel control class, both kept as attributes
''' and not checked here.
''' </summary>
<Serializable(), DebuggerStepThrough(), CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), ComponentModel.DesignerCategoryAttribute("code")> _
Public Class DatabaseFormulaNodeType

    Private databaseTextField As String

    Private databasePanelControlClassField As String

    <XmlAttribute()> _
    Public Property DatabaseText() As String
        Get
            Return Me.databaseTextField

        End Get
        Set(ByVal value As String)
            Me.databaseTextField = value

        End Set
    End Property

    <XmlAttribute()> _
    Public Property DatabasePanelControlClass() As String
        Get
            Return Me.databasePanelControlClassField

        End Get
        Set(ByVal value As String)
            Me.databasePanelControlClassField = value

        End Set
    End Property

End Class
''' <summary>
''' Document root, distinct from DatabaseFormulaTabType despite the similar name; it is the only
''' type in this file marked with XmlRoot.
''' </summary>
<Serializable(), DebuggerStepThrough(), CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), ComponentModel.DesignerCategoryAttribute("code")> _
<XmlRoot([Namespace]:="", IsNullable:=True)> _
Public Class DatabaseFormulaTab

    Private databaseNodeField() As DatabaseNodeType
    Private tempStringField As String = ""

    <XmlElement("DatabaseNode")> _
    Public Property DatabaseNode() As DatabaseNodeType()
        Get
            Return Me.databaseNodeField

        End Get
        Set(ByVal value() As DatabaseNodeType)
            Me.databaseNodeField = value

        End Set
    End Property

    ''' <summary>
    ''' Unlike the other scalars, this has no XmlAttribute, so it is written as a child element and
    ''' left out when it is empty.
    ''' </summary>
    <DefaultValue("")> _
    Public Property TempString() As String
        Get
            Return Me.tempStringField

        End Get
        Set(ByVal value As String)
            Me.tempStringField = value

        End Set
    End Property

End Class
End Namespace
