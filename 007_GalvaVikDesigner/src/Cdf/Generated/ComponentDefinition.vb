' Describes the XML shape of a component definition document for XmlSerializer.
' ComponentDefinition is the document element: it holds a SelfType block of component settings, an
' optional ComposedOf list of contained components, and layout and page definition strings, while
' the other classes hold event bindings, joins, select columns, ordering, clustering, query parts,
' aliases, operands and nested where-clause blocks. All classes share one XML namespace, and each
' public property maps to a child element named after the property unless an attribute renames it.
' Field initializers supply the value when an element is missing on read, and a DefaultValue
' attribute makes the serializer skip an element whose value equals that default, so the two must
' agree. Write order follows property declaration order, so reordering properties changes the
' output.
Option Strict On
Option Explicit On

Imports System.Xml.Serialization

Namespace Cdf.Generated
'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, Namespace:="http://www.galvavik.com/designer"), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.galvavik.com/designer", IsNullable:=False)> _
Public Class ComponentDefinition

    ''' <summary>
    ''' Only this class carries XmlRoot, so it is the one type that maps to the document element;
    ''' IsNullable False means a Nothing root is not written as a nil element.
    ''' </summary>
    Private generatorField As String

    ''' <summary>
    ''' Has no initializer, so a document without a Version element reads back with Nothing here.
    ''' </summary>
    Private versionField As String

    ''' <summary>
    ''' Absent Self element leaves this Nothing; code reading Self.Name or other settings has to
    ''' allow for that.
    ''' </summary>
    Private selfField As SelfType

    ''' <summary>
    ''' Serialized as a ComposedOf wrapper holding one ContainedComponent element per array entry. A
    ''' missing wrapper leaves the array Nothing rather than empty.
    ''' </summary>
    Private composedOfField() As ContainedComponentType

    Private layoutDefinitionField As String

    Private pageDefinitionField As String

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to create instances when reading;
    ''' removing it stops deserialization of the root.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Set on every new instance, so a file without a Generator element still reads back as
        ' "GalvaVik Designer". With no DefaultValue attribute, the value is always written.
        Me.generatorField = "GalvaVik Designer"
    End Sub

    '''<remarks/>
    Public Property Generator() As String
        Get
            Return Me.generatorField
        End Get
        Set(ByVal value As String)
            Me.generatorField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Version() As String
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As String)
            Me.versionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Self() As SelfType
        Get
            Return Me.selfField
        End Get
        Set(ByVal value As SelfType)
            Me.selfField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("ContainedComponent", IsNullable:=False)> _
    Public Property ComposedOf() As ContainedComponentType()
        Get
            Return Me.composedOfField
        End Get
        Set(ByVal value As ContainedComponentType())
            Me.composedOfField = value
        End Set
    End Property

    '''<remarks/>
    Public Property LayoutDefinition() As String
        Get
            ' Held as plain text; nothing in this class checks it or resolves it to a file.
            Return Me.layoutDefinitionField
        End Get
        Set(ByVal value As String)
            Me.layoutDefinitionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property PageDefinition() As String
        Get
            Return Me.pageDefinitionField
        End Get
        Set(ByVal value As String)
            Me.pageDefinitionField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class SelfType

    ''' <summary>
    ''' Flat bag of settings for the component itself. Most members are strings with no initializer,
    ''' so absent elements read back as Nothing; the members listed with initializers below behave
    ''' differently on read and write.
    ''' </summary>
    Private nameField As String

    ''' <summary>
    ''' Enum fields with no initializer start at the enum's zero value and, lacking DefaultValue,
    ''' are always written as the member's name.
    ''' </summary>
    Private typeField As ComponentType

    Private subTypeField As ComponentSubType

    Private menuTypeField As String

    Private menuOrientationField As String

    Private masterLayoutField As String

    Private topMasterLayoutField As String

    Private newWindowMasterLayoutField As String

    Private popupMasterLayoutField As String

    ''' <summary>
    ''' Initialized but without a DefaultValue attribute, so an absent element reads back as
    ''' "QPageSize", and the value is still written even when it equals that.
    ''' </summary>
    Private popupCssClassField As String = "QPageSize"

    Private generateDirectoryField As String

    Private layoutField As String

    Private displayNameField As String

    Private descriptionField As String

    Private menuFileToHiliteField As String

    Private menuHiliteItemField As String

    ''' <summary>
    ''' Paired with DefaultValue(False) on the property, so False is not written and a missing
    ''' element reads back as False.
    ''' </summary>
    Private readOnlyField As Boolean = False

    ''' <summary>
    ''' Kept as text, not Boolean, so whatever the document holds passes through unchanged.
    ''' </summary>
    Private loginRequiredField As String

    Private checkSumField As String

    ''' <summary>
    ''' Serialized as an EventBindings wrapper with one Event element per entry; no wrapper leaves
    ''' Nothing.
    ''' </summary>
    Private eventBindingsField() As EventBindingType

    Private genClassInterfacesField As String

    ''' <summary>
    ''' These GenClass strings carry free text; XmlSerializer escapes markup characters on write and
    ''' restores them on read, so code text survives a round trip.
    ''' </summary>
    Private genClassConstructorCodeField As String

    Private genClassCustomCodeField As String

    Private genClassCustomCodeInSec1Field As String

    ''' <summary>
    ''' Initializer and DefaultValue("Large") match, so "Large" is left out on write and restored on
    ''' read; changing only one of them would make a written value of the other default come back
    ''' wrong.
    ''' </summary>
    Private deviceSizeField As String = "Large"

    '''<remarks/>
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Type() As ComponentType
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As ComponentType)
            Me.typeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SubType() As ComponentSubType
        Get
            Return Me.subTypeField
        End Get
        Set(ByVal value As ComponentSubType)
            Me.subTypeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property MenuType() As String
        Get
            Return Me.menuTypeField
        End Get
        Set(ByVal value As String)
            Me.menuTypeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property MenuOrientation() As String
        Get
            Return Me.menuOrientationField
        End Get
        Set(ByVal value As String)
            Me.menuOrientationField = value
        End Set
    End Property

    '''<remarks/>
    Public Property MasterLayout() As String
        Get
            Return Me.masterLayoutField
        End Get
        Set(ByVal value As String)
            Me.masterLayoutField = value
        End Set
    End Property

    '''<remarks/>
    Public Property TopMasterLayout() As String
        Get
            Return Me.topMasterLayoutField
        End Get
        Set(ByVal value As String)
            Me.topMasterLayoutField = value
        End Set
    End Property

    '''<remarks/>
    Public Property NewWindowMasterLayout() As String
        Get
            Return Me.newWindowMasterLayoutField
        End Get
        Set(ByVal value As String)
            Me.newWindowMasterLayoutField = value
        End Set
    End Property

    '''<remarks/>
    Public Property PopupMasterLayout() As String
        Get
            Return Me.popupMasterLayoutField
        End Get
        Set(ByVal value As String)
            Me.popupMasterLayoutField = value
        End Set
    End Property

    '''<remarks/>
    Public Property PopupCssClass() As String
        Get
            Return Me.popupCssClassField
        End Get
        Set(ByVal value As String)
            Me.popupCssClassField = value
        End Set
    End Property

    '''<remarks/>
    Public Property GenerateDirectory() As String
        Get
            Return Me.generateDirectoryField
        End Get
        Set(ByVal value As String)
            Me.generateDirectoryField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Layout() As String
        Get
            Return Me.layoutField
        End Get
        Set(ByVal value As String)
            Me.layoutField = value
        End Set
    End Property

    '''<remarks/>
    Public Property DisplayName() As String
        Get
            Return Me.displayNameField
        End Get
        Set(ByVal value As String)
            Me.displayNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property MenuFileToHilite() As String
        Get
            Return Me.menuFileToHiliteField
        End Get
        Set(ByVal value As String)
            Me.menuFileToHiliteField = value
        End Set
    End Property

    '''<remarks/>
    Public Property MenuHiliteItem() As String
        Get
            Return Me.menuHiliteItemField
        End Get
        Set(ByVal value As String)
            Me.menuHiliteItemField = value
        End Set
    End Property

    '''<remarks/>
    <System.ComponentModel.DefaultValueAttribute(False)> _
    Public Property [ReadOnly]() As Boolean
        Get
            ' The brackets only escape the ReadOnly keyword; the XML element is still named
            ' ReadOnly.
            Return Me.readOnlyField
        End Get
        Set(ByVal value As Boolean)
            Me.readOnlyField = value
        End Set
    End Property

    '''<remarks/>
    Public Property LoginRequired() As String
        Get
            Return Me.loginRequiredField
        End Get
        Set(ByVal value As String)
            Me.loginRequiredField = value
        End Set
    End Property

    '''<remarks/>
    Public Property CheckSum() As String
        Get
            Return Me.checkSumField
        End Get
        Set(ByVal value As String)
            Me.checkSumField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("Event", IsNullable:=False)> _
    Public Property EventBindings() As EventBindingType()
        Get
            Return Me.eventBindingsField
        End Get
        Set(ByVal value As EventBindingType())
            Me.eventBindingsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property GenClassInterfaces() As String
        Get
            Return Me.genClassInterfacesField
        End Get
        Set(ByVal value As String)
            Me.genClassInterfacesField = value
        End Set
    End Property

    '''<remarks/>
    Public Property GenClassConstructorCode() As String
        Get
            Return Me.genClassConstructorCodeField
        End Get
        Set(ByVal value As String)
            Me.genClassConstructorCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property GenClassCustomCode() As String
        Get
            Return Me.genClassCustomCodeField
        End Get
        Set(ByVal value As String)
            Me.genClassCustomCodeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property GenClassCustomCodeInSec1() As String
        Get
            Return Me.genClassCustomCodeInSec1Field
        End Get
        Set(ByVal value As String)
            Me.genClassCustomCodeInSec1Field = value
        End Set
    End Property

    '''<remarks/>
    <System.ComponentModel.DefaultValueAttribute("Large")> _
    Public Property DeviceSize() As String
        Get
            Return Me.deviceSizeField
        End Get
        Set(ByVal value As String)
            Me.deviceSizeField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class EventBindingType

    ''' <summary>
    ''' One producer/consumer pair, written as an Event element inside SelfType.EventBindings; both
    ''' sides are plain strings.
    ''' </summary>
    Private producerField As String

    Private consumerField As String

    '''<remarks/>
    Public Property Producer() As String
        Get
            Return Me.producerField
        End Get
        Set(ByVal value As String)
            Me.producerField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Consumer() As String
        Get
            Return Me.consumerField
        End Get
        Set(ByVal value As String)
            Me.consumerField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class RecordInfoNVType

    ''' <summary>
    ''' A bare name/value string pair with no defaults; both read back as Nothing when absent.
    ''' </summary>
    Private nameField As String

    Private valueField As String

    '''<remarks/>
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class ControlToFilterType

    ''' <summary>
    ''' XmlElement on the array flattens it: each entry is a JoinList element directly under this
    ''' type, with no wrapper around the list.
    ''' </summary>
    Private joinListField() As JoinsListType

    ''' <summary>
    ''' False by default but with no DefaultValue attribute, so Active is written on every save,
    ''' including when False.
    ''' </summary>
    Private activeField As Boolean = False

    Private controlNameField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("JoinList")> _
    Public Property JoinList() As JoinsListType()
        Get
            ' May return Nothing when the document has no JoinList elements.
            Return Me.joinListField
        End Get
        Set(ByVal value As JoinsListType())
            Me.joinListField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Active() As Boolean
        Get
            Return Me.activeField
        End Get
        Set(ByVal value As Boolean)
            Me.activeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ControlName() As String
        Get
            Return Me.controlNameField
        End Get
        Set(ByVal value As String)
            Me.controlNameField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class JoinsListType

    ''' <summary>
    ''' Entries appear as repeated Join elements directly inside the list element, in array order.
    ''' </summary>
    Private joinField() As JoinType

    ''' <summary>
    ''' The list keeps its own TableToJoin and alias; each JoinType also has a TableToJoin, and
    ''' nothing here keeps the two in step.
    ''' </summary>
    Private tableToJoinField As String

    Private tableToJoinAliasField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Join")> _
    Public Property Join() As JoinType()
        Get
            Return Me.joinField
        End Get
        Set(ByVal value As JoinType())
            Me.joinField = value
        End Set
    End Property

    '''<remarks/>
    Public Property TableToJoin() As String
        Get
            Return Me.tableToJoinField
        End Get
        Set(ByVal value As String)
            Me.tableToJoinField = value
        End Set
    End Property

    '''<remarks/>
    Public Property TableToJoinAlias() As String
        Get
            Return Me.tableToJoinAliasField
        End Get
        Set(ByVal value As String)
            Me.tableToJoinAliasField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class JoinType

    ''' <summary>
    ''' The schema type nonNegativeInteger is bound to a String, so the position stays text and
    ''' callers convert it themselves before comparing or sorting.
    ''' </summary>
    Private positionField As String

    Private tableToJoinField As String

    ''' <summary>
    ''' The two sides of the join condition; either stays Nothing when its element is absent.
    ''' </summary>
    Private leftJoinContentField As JoinContentType

    Private rightJoinContentField As JoinContentType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public Property Position() As String
        Get
            Return Me.positionField
        End Get
        Set(ByVal value As String)
            Me.positionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property TableToJoin() As String
        Get
            Return Me.tableToJoinField
        End Get
        Set(ByVal value As String)
            Me.tableToJoinField = value
        End Set
    End Property

    '''<remarks/>
    Public Property LeftJoinContent() As JoinContentType
        Get
            Return Me.leftJoinContentField
        End Get
        Set(ByVal value As JoinContentType)
            Me.leftJoinContentField = value
        End Set
    End Property

    '''<remarks/>
    Public Property RightJoinContent() As JoinContentType
        Get
            Return Me.rightJoinContentField
        End Get
        Set(ByVal value As JoinContentType)
            Me.rightJoinContentField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class JoinContentType

    Private tableField As String

    ''' <summary>
    ''' Empty string with matching DefaultValue(""), so an empty alias is not written and a missing
    ''' one reads back as "" rather than Nothing.
    ''' </summary>
    Private tableAliasField As String = ""

    Private fieldField As String

    '''<remarks/>
    Public Property Table() As String
        Get
            Return Me.tableField
        End Get
        Set(ByVal value As String)
            Me.tableField = value
        End Set
    End Property

    '''<remarks/>
    <System.ComponentModel.DefaultValueAttribute("")> _
    Public Property TableAlias() As String
        Get
            Return Me.tableAliasField
        End Get
        Set(ByVal value As String)
            Me.tableAliasField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Field() As String
        Get
            Return Me.fieldField
        End Get
        Set(ByVal value As String)
            Me.fieldField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class ClusterType

    ''' <summary>
    ''' Table, Field and SelectAs have no initializer and read back as Nothing when absent, unlike
    ''' TableAlias and FirstStartDate, which read back as "".
    ''' </summary>
    Private tableField As String

    Private fieldField As String

    Private selectAsField As String

    Private tableAliasField As String = ""

    ''' <summary>
    ''' Free text; the class holds it without checking which intervals are valid.
    ''' </summary>
    Private intervalField As String

    ''' <summary>
    ''' Stored as text under the nonNegativeInteger schema type, as with the Position members.
    ''' </summary>
    Private periodsShownField As String

    ''' <summary>
    ''' Held as a string, not a date, so its format is whatever the document holds; empty is omitted
    ''' on write.
    ''' </summary>
    Private firstStartDateField As String = ""

    '''<remarks/>
    Public Property Table() As String
        Get
            Return Me.tableField
        End Get
        Set(ByVal value As String)
            Me.tableField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Field() As String
        Get
            Return Me.fieldField
        End Get
        Set(ByVal value As String)
            Me.fieldField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SelectAs() As String
        Get
            Return Me.selectAsField
        End Get
        Set(ByVal value As String)
            Me.selectAsField = value
        End Set
    End Property

    '''<remarks/>
    <System.ComponentModel.DefaultValueAttribute("")> _
    Public Property TableAlias() As String
        Get
            Return Me.tableAliasField
        End Get
        Set(ByVal value As String)
            Me.tableAliasField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Interval() As String
        Get
            Return Me.intervalField
        End Get
        Set(ByVal value As String)
            Me.intervalField = value
        End Set
    End Property

    '<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public Property PeriodsShown() As String
        Get
            Return Me.periodsShownField
        End Get
        Set(ByVal value As String)
            Me.periodsShownField = value
        End Set
    End Property

    '<remarks/>
    <System.ComponentModel.DefaultValueAttribute("")> _
    Public Property FirstStartDate() As String
        Get
            Return Me.firstStartDateField
        End Get
        Set(ByVal value As String)
            Me.firstStartDateField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class OrderByType

    ''' <summary>
    ''' Position is text, so sorting entries by it as strings would put "10" before "2"; callers
    ''' convert first.
    ''' </summary>
    Private positionField As String

    Private columnNameField As String

    ''' <summary>
    ''' Free text; no set of allowed directions is enforced here.
    ''' </summary>
    Private directionField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public Property Position() As String
        Get
            Return Me.positionField
        End Get
        Set(ByVal value As String)
            Me.positionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ColumnName() As String
        Get
            Return Me.columnNameField
        End Get
        Set(ByVal value As String)
            Me.columnNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Direction() As String
        Get
            Return Me.directionField
        End Get
        Set(ByVal value As String)
            Me.directionField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class SelectType

    ''' <summary>
    ''' Table and Field name the source column; TableAlias defaults to "" and is only written when
    ''' set.
    ''' </summary>
    Private positionField As String

    Private tableField As String

    Private tableAliasField As String = ""

    Private fieldField As String

    Private selectAsField As String

    ''' <summary>
    ''' Starts as SQLOperationType.None, but with no DefaultValue attribute None is still written on
    ''' every save.
    ''' </summary>
    Private sQLOperationField As SQLOperationType = SQLOperationType.None

    Private setDistinctField As Boolean = False

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public Property Position() As String
        Get
            Return Me.positionField
        End Get
        Set(ByVal value As String)
            Me.positionField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Table() As String
        Get
            Return Me.tableField
        End Get
        Set(ByVal value As String)
            Me.tableField = value
        End Set
    End Property

    '''<remarks/>
    <System.ComponentModel.DefaultValueAttribute("")> _
    Public Property TableAlias() As String
        Get
            Return Me.tableAliasField
        End Get
        Set(ByVal value As String)
            Me.tableAliasField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Field() As String
        Get
            Return Me.fieldField
        End Get
        Set(ByVal value As String)
            Me.fieldField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SelectAs() As String
        Get
            Return Me.selectAsField
        End Get
        Set(ByVal value As String)
            Me.selectAsField = value
        End Set
    End Property

    '''<remarks/>
    Public Property SQLOperation() As SQLOperationType
        Get
            Return Me.sQLOperationField
        End Get
        Set(ByVal value As SQLOperationType)
            Me.sQLOperationField = value
        End Set
    End Property

    ''' <summary>
    ''' No DefaultValue attribute, so SetDistinct is written on every save even when False; a
    ''' missing element reads back as False from the initializer.
    ''' </summary>
    Public Property SetDistinct() As Boolean
        Get
            Return Me.setDistinctField
        End Get
        Set(ByVal value As Boolean)
            Me.setDistinctField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class QueryContentType

    ''' <summary>
    ''' Starts as Unknown and, with no DefaultValue, is always written; a missing element reads back
    ''' as Unknown.
    ''' </summary>
    Private typeField As QueryContentTypeType = QueryContentTypeType.Unknown

    ''' <summary>
    ''' Empty string here has no DefaultValue attribute, so unlike TableAlias an empty Prefix or
    ''' Suffix is still written as an empty element.
    ''' </summary>
    Private prefixField As String = ""

    Private suffixField As String = ""

    '''<remarks/>
    Public Property Type() As QueryContentTypeType
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As QueryContentTypeType)
            Me.typeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Prefix() As String
        Get
            Return Me.prefixField
        End Get
        Set(ByVal value As String)
            Me.prefixField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Suffix() As String
        Get
            Return Me.suffixField
        End Get
        Set(ByVal value As String)
            Me.suffixField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class QueryType

    ''' <summary>
    ''' No initializers, so a QueryType read without LeftQueryContent or RightQueryContent leaves
    ''' that side Nothing, and reading its Type then fails.
    ''' </summary>
    Private leftQueryContentField As QueryContentType

    Private rightQueryContentField As QueryContentType

    ''' <summary>
    ''' Empty by default and written even when empty, since no DefaultValue is declared.
    ''' </summary>
    Private foreignKeyNameField As String = ""

    '''<remarks/>
    Public Property LeftQueryContent() As QueryContentType
        Get
            Return Me.leftQueryContentField
        End Get
        Set(ByVal value As QueryContentType)
            Me.leftQueryContentField = value
        End Set
    End Property

    '''<remarks/>
    Public Property RightQueryContent() As QueryContentType
        Get
            Return Me.rightQueryContentField
        End Get
        Set(ByVal value As QueryContentType)
            Me.rightQueryContentField = value
        End Set
    End Property

    '''<remarks/>
    Public Property ForeignKeyName() As String
        Get
            Return Me.foreignKeyNameField
        End Get
        Set(ByVal value As String)
            Me.foreignKeyNameField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class PassThroughNVType

    ''' <summary>
    ''' Name and Value are plain strings; the Type member says how Value is to be treated.
    ''' </summary>
    Private nameField As String

    Private valueField As String

    ''' <summary>
    ''' Initializer and DefaultValue both use InlineHtmlEncoded, so that value is omitted on write
    ''' and restored on read.
    ''' </summary>
    Private typeField As PassThroughValueType = PassThroughValueType.InlineHtmlEncoded

    '''<remarks/>
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property

    '''<remarks/>
    <System.ComponentModel.DefaultValueAttribute(PassThroughValueType.InlineHtmlEncoded)> _
    Public Property Type() As PassThroughValueType
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As PassThroughValueType)
            Me.typeField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class AliasType

    ''' <summary>
    ''' Maps an alias name to a table name; both are Nothing when absent.
    ''' </summary>
    Private aliasNameField As String

    Private tableNameField As String

    '''<remarks/>
    Public Property AliasName() As String
        Get
            Return Me.aliasNameField
        End Get
        Set(ByVal value As String)
            Me.aliasNameField = value
        End Set
    End Property

    '''<remarks/>
    Public Property TableName() As String
        Get
            Return Me.tableNameField
        End Get
        Set(ByVal value As String)
            Me.tableNameField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class OperandType

    ''' <summary>
    ''' No initializer: this starts at the enum's zero value and, with no DefaultValue, is always
    ''' written.
    ''' </summary>
    Private typeField As OperandValueType

    Private valueField As String

    '''<remarks/>
    Public Property Type() As OperandValueType
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As OperandValueType)
            Me.typeField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Value() As String
        Get
            Return Me.valueField
        End Get
        Set(ByVal value As String)
            Me.valueField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class OperatorsType

    Private positionField As String

    ''' <summary>
    ''' The field name starts with a capital letter, unlike the other fields; only the property name
    ''' Operatr reaches the XML.
    ''' </summary>
    Private OperatorField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public Property Position() As String
        Get
            Return Me.positionField
        End Get
        Set(ByVal value As String)
            Me.positionField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public Property Operatr() As String
        Get
            ' With no ElementName given, the element is named after the property, Operatr, and its
            ' content is held as text under the nonNegativeInteger schema type.
            Return Me.OperatorField
        End Get
        Set(ByVal value As String)
            Me.OperatorField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.galvavik.com/designer")> _
Public Class WhereClauseBlockType

    ''' <summary>
    ''' One block can hold where clauses, operators and further blocks, each as repeated elements
    ''' directly inside it with no wrapper.
    ''' </summary>
    Private positionField As String

    Private whereClauseField() As WhereClauseType

    ''' <summary>
    ''' Each entry is written as an Operator element, whose value sits in a child Operatr element.
    ''' </summary>
    Private operatorsField() As OperatorsType

    ''' <summary>
    ''' The type refers to itself, so blocks nest to any depth; code walking the tree needs to
    ''' recurse and allow Nothing at each level.
    ''' </summary>
    Private whereClauseBlockField() As WhereClauseBlockType

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute(DataType:="nonNegativeInteger")> _
    Public Property Position() As String
        Get
            Return Me.positionField
        End Get
        Set(ByVal value As String)
            Me.positionField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("WhereClause")> _
    Public Property WhereClause() As WhereClauseType()
        Get
            Return Me.whereClauseField
        End Get
        Set(ByVal value As WhereClauseType())
            Me.whereClauseField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Operator")> _
    Public Property Operators() As OperatorsType()
        Get
            Return Me.operatorsField
        End Get
        Set(ByVal value As OperatorsType())
            Me.operatorsField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("WhereClauseBlock")> _
    Public Property WhereClauseBlock() As WhereClauseBlockType()
        Get
            Return Me.whereClauseBlockField
        End Get
        Set(ByVal value As WhereClauseBlockType())
            Me.whereClauseBlockField = value
        End Set
    End Property
End Class
End Namespace
