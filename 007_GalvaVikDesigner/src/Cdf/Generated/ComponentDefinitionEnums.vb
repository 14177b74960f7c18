' Enumerations of the component definition schema, which the XmlSerializer maps to simple types in
' the designer's XML namespace. No member carries XmlEnumAttribute, so the serializer writes and
' reads each member's exact, case-sensitive name. Renaming or recasing a member therefore stops
' files that hold the old text from loading. No member has an explicit value, so each takes its
' position counted from zero. The first member of each enum is therefore the value a field of that
' type holds before anything is assigned.
Option Strict On
Option Explicit On

Namespace Cdf.Generated

    ''' <summary>
    ''' The enums of the component definition schema. Without XmlEnum, a member's name is its XML
    ''' text, so each member spells a value that component definition files hold.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum ComponentType
        ''' <summary>
        ''' Unspecified is 0, the value a ComponentType field has until it is read or set. Inserting
        ''' a member anywhere but the end changes the number of every member after it, while the XML
        ''' text of each stays the same.
        ''' </summary>
        Unspecified
        Page
        Master
        MasterPage
        Composite
        Panel
        Group
        ItemTemplate
        Template
        Button
        ImageButton
        LinkButton
        PushButton
        Any
        Header
        Footer
        Menu
        MultiLevelMenu
        Pagination
        DatePagination
        PagingControl
        Filter
        RangeFilter
        Search
        Table
        GridView
        UserControl
        CustomControl
        SharePointDefault
        SharePointNested
        DotNet
        DataSource
        FieldValue
        CategoryFilter
        DateFilter
        FieldFilter
        FieldLabel
        FieldSort
        SearchFilter
        Html
        HyperLink
        Image
        Label
        Literal
        Text
        TextBox
        FileUpload
        FileDownload
        Record
        OrderSort
        FieldStatistic
        Selection
        TableStatistic
        ParameterBinding
        TabContainer
        TabPanel
        UpdatePanel
        Aspx
        ''' <summary>
        ''' Types of earlier designer versions, read when a definition is migrated.
        ''' </summary>
        Listbox
        ''' <summary>
        ''' The mixed case is part of the XML text. The serializer matches it exactly, so
        ''' differently cased text in a file does not parse as this member.
        ''' </summary>
        SINGLECOLUMNoptionlist
        outputlabel
        outputliteral
        headerandfooter
        HeaderPanel
        FooterPanel
        MenuPanel
        ButtonPanel
        PaginationPanel
        RangeFilterPanel
        SearchPanel
        PageTitlePanel
    End Enum

    ''' <summary>
    ''' The numbering runs from Family at 0. This MasterPage is a different member from
    ''' ComponentType.MasterPage, although both are written as the same text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum ComponentSubType
        Family
        Modern
        ContentPage
        MasterPage
        TopMasterPage
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum SQLOperationType
        ''' <summary>
        ''' None is 0, so a field of this type that is never set holds None.
        ''' </summary>
        None
        CountOf
        Sum
        Average
        Maximum
        Minimum
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum PassThroughValueType
        InlineHtmlEncoded
        Text
        ''' <summary>
        ''' The brackets only escape the String keyword. The member's name, and so its XML text, is
        ''' String.
        ''' </summary>
        [String]
        Literal
        LiteralString
        DoubleQuotedString
        Expression
        Resource
        Model
        RuntimeValue
        DependsOnLanguage
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum OperandValueType
        ''' <summary>
        ''' Field is 0, the value a new operand value type field starts with.
        ''' </summary>
        Field
        TextConstant
        Formula
        UniqueField
        PageParameter
        URL
        CurrentRecord
        SignedInUser
        ''' <summary>
        ''' Earlier spelling of SignedInUser, read when a definition is migrated.
        ''' </summary>
        User
        SimpleDirectLink
        SimpleString
        ''' <summary>
        ''' Null is an ordinary member name, written as the text Null, and is not a null reference.
        ''' </summary>
        Null
    End Enum

    ''' <summary>
    ''' DisplayStyle, FieldValueStyle, PaginationType, FieldStatisticType and FieldStatisticScope
    ''' hold the values Cdf.Constants names for them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum DisplayStyleType
        ''' <summary>
        ''' Editable is 0 and so the default of a DisplayStyleType field.
        ''' </summary>
        Editable
        NonEditable
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum FieldValueStyleType
        CheckBox
        DropDownList
        OrderSort
        FileUpload
        Label
        ListBox
        Literal
        RadioButtonList
        QuickSelector
        TextBox
        Image
        ImageButton
        LinkButton
        PushButton
        HyperLink
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum PaginationType
        CurrentPage
        FirstItem
        FirstPage
        LastItem
        LastPage
        NextPage
        PageSize
        PreviousPage
        TotalItems
        TotalPages
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum FieldStatisticType
        ''' <summary>
        ''' Sum is the only member and so also 0, the default. A field of this type can hold no
        ''' other named value.
        ''' </summary>
        Sum
    End Enum

    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
     System.SerializableAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
    Public Enum FieldStatisticScope
        ''' <summary>
        ''' AllPages is 0, the scope a FieldStatisticScope field holds until it is read or set.
        ''' </summary>
        AllPages
        CurrentPage
    End Enum

End Namespace
