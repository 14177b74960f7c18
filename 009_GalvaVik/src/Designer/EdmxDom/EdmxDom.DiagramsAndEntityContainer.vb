' XmlSerializer maps these classes to and from the designer section of an edmx document and to
' entity-container members of the model schema. TDesigner is the root here: it holds a
' TConnection, a TOptions and a list of TDiagram. Each TDiagram holds shapes and connectors, and
' the two property-set classes hold TDesignerProperty name/value pairs. The container classes keep
' their name-reference strings alongside XmlAnyElement and XmlAnyAttribute lists, so unknown
' content survives a read and write. Each optional value-type attribute is paired with an
' XxxSpecified flag, and that flag decides whether the attribute is written at all.
Namespace Designer.EdmxDom

    ''' <summary>
    ''' Position, size and expansion state of one entity type on a diagram. Each numeric or Boolean
    ''' attribute is written only while its matching Specified flag is True.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class TEntityTypeShape

        ''' <summary>
        ''' Name of the entity type this shape draws; when it is Nothing, XmlSerializer writes no
        ''' EntityType attribute.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private entityTypeField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private pointXField As Double

        ''' <summary>
        ''' Presence flag for pointXField. XmlSerializer sets it to True when it reads a PointX
        ''' attribute and checks it before writing one, so a default of 0 stays distinguishable from
        ''' an absent value.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private pointXFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private pointYField As Double

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private pointYFieldSpecified As Boolean

        ''' <summary>
        ''' Shape width, written and read as a double attribute under the same Specified rule as the
        ''' coordinates.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private widthField As Double

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private widthFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private heightField As Double

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private heightFieldSpecified As Boolean

        ''' <summary>
        ''' Stored expansion state. Because a Boolean cannot be absent, isExpandedFieldSpecified is
        ''' what shows whether the file actually carried it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private isExpandedField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private isExpandedFieldSpecified As Boolean

        ''' <summary>
        ''' Nothing is preset, so a new shape holds zero sizes and all flags False, and it
        ''' serializes only EntityType, if one has been set.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property EntityType() As String
            Get
                Return Me.entityTypeField
            End Get
            Set(ByVal value As String)
                Me.entityTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Setting PointX alone has no effect on the output. With PointX = 1.5 and PointXSpecified
        ''' False, no attribute appears; once PointXSpecified is True, PointX="1.5" is written.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property PointX() As Double
            Get
                Return Me.pointXField
            End Get
            Set(ByVal value As Double)
                Me.pointXField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag out of the document; XmlSerializer uses it only through the
        ''' naming convention that pairs it with PointX.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property PointXSpecified() As Boolean
            Get
                Return Me.pointXFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.pointXFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Vertical coordinate; on read, an absent attribute leaves it at 0 with PointYSpecified
        ''' False.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property PointY() As Double
            Get
                Return Me.pointYField
            End Get
            Set(ByVal value As Double)
                Me.pointYField = value
            End Set
        End Property

        ''' <summary>
        ''' Must be set to True together with PointY for the attribute to be written.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property PointYSpecified() As Boolean
            Get
                Return Me.pointYFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.pointYFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Written only while WidthSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Width() As Double
            Get
                Return Me.widthField
            End Get
            Set(ByVal value As Double)
                Me.widthField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for Width, using the same pairing as the other Specified properties.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property WidthSpecified() As Boolean
            Get
                Return Me.widthFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.widthFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Written only while HeightSpecified is True; an absent attribute reads back as 0.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Height() As Double
            Get
                Return Me.heightField
            End Get
            Set(ByVal value As Double)
                Me.heightField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for Height.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property HeightSpecified() As Boolean
            Get
                Return Me.heightFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.heightFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as "true" or "false"; left unwritten unless IsExpandedSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property IsExpanded() As Boolean
            Get
                Return Me.isExpandedField
            End Get
            Set(ByVal value As Boolean)
                Me.isExpandedField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for IsExpanded. Without it, a False value could not be told apart from a
        ''' missing attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property IsExpandedSpecified() As Boolean
            Get
                Return Me.isExpandedFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.isExpandedFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One named diagram: a mixed list of shapes and connectors, plus optional zoom and grid
    ''' settings, each guarded by a Specified flag.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    Public Class TDiagram

        ''' <summary>
        ''' Holds objects of three unrelated element types in document order; List(Of Object) is
        ''' what allows them to share one list.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private itemsField As List(Of Object)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private zoomLevelField As Integer

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private zoomLevelFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private showGridField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private showGridFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private snapToGridField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private snapToGridFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private displayTypeField As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private displayTypeFieldSpecified As Boolean

        ''' <summary>
        ''' Creates the item list up front, so reading code can add shapes and connectors without a
        ''' null check and an empty diagram writes no child elements.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.itemsField Is Nothing) Then
                Me.itemsField = New List(Of Object)()
            End If
        End Sub

        ''' <summary>
        ''' Each XmlElement mapping ties an element name to a runtime type. On read, an
        ''' AssociationConnector element becomes a TAssociationConnector; on write, a
        ''' TEntityTypeShape item is emitted as EntityTypeShape. Items of any type not listed here
        ''' cannot be serialized.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("AssociationConnector", GetType(TAssociationConnector)), _
         System.Xml.Serialization.XmlElementAttribute("InheritanceConnector", GetType(TInheritanceConnector)), _
         System.Xml.Serialization.XmlElementAttribute("EntityTypeShape", GetType(TEntityTypeShape))> _
        Public Property Items() As List(Of Object)
            Get
                Return Me.itemsField
            End Get
            Set(ByVal value As List(Of Object))
                Me.itemsField = value
            End Set
        End Property

        ''' <summary>
        ''' Diagram name, written as an attribute when it is not Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Integer zoom attribute; written only while ZoomLevelSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ZoomLevel() As Integer
            Get
                Return Me.zoomLevelField
            End Get
            Set(ByVal value As Integer)
                Me.zoomLevelField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for ZoomLevel. An absent attribute reads back as 0 with this flag False.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ZoomLevelSpecified() As Boolean
            Get
                Return Me.zoomLevelFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.zoomLevelFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Grid visibility attribute, written only while ShowGridSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ShowGrid() As Boolean
            Get
                Return Me.showGridField
            End Get
            Set(ByVal value As Boolean)
                Me.showGridField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for ShowGrid.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ShowGridSpecified() As Boolean
            Get
                Return Me.showGridFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.showGridFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Grid snapping attribute, governed by SnapToGridSpecified.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property SnapToGrid() As Boolean
            Get
                Return Me.snapToGridField
            End Get
            Set(ByVal value As Boolean)
                Me.snapToGridField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for SnapToGrid.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property SnapToGridSpecified() As Boolean
            Get
                Return Me.snapToGridFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.snapToGridFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' A Boolean attribute, written only while DisplayTypeSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property DisplayType() As Boolean
            Get
                Return Me.displayTypeField
            End Get
            Set(ByVal value As Boolean)
                Me.displayTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for DisplayType.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property DisplayTypeSpecified() As Boolean
            Get
                Return Me.displayTypeFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.displayTypeFieldSpecified = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the designer option entries as a list of name/value properties.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class TOptions

        ''' <summary>
        ''' Backing list for the DesignerProperty children; the constructor fills it so callers
        ''' never start from Nothing.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private designerInfoPropertySetField As List(Of TDesignerProperty)

        ''' <summary>
        ''' Creates an empty list, so new options write an empty wrapper element and adding entries
        ''' needs no null check.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.designerInfoPropertySetField Is Nothing) Then
                Me.designerInfoPropertySetField = New List(Of TDesignerProperty)()
            End If
        End Sub

        ''' <summary>
        ''' XmlArrayItem nests the list under a wrapper element named after the property, with each
        ''' entry as a DesignerProperty child. IsNullable:=False means no xsi:nil placeholder is
        ''' written for an entry.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("DesignerProperty", IsNullable:=False)> _
        Public Property DesignerInfoPropertySet() As List(Of TDesignerProperty)
            Get
                Return Me.designerInfoPropertySetField
            End Get
            Set(ByVal value As List(Of TDesignerProperty))
                Me.designerInfoPropertySetField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A single name/value pair, both stored and written as plain string attributes.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class TDesignerProperty

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private valueField As String

        ''' <summary>
        ''' Both strings start as Nothing, and an unset one is left out of the output.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Inside this setter, value resolves to the setter parameter rather than to the property
        ''' of the same name, because Visual Basic ignores case and the parameter is the nearer
        ''' scope.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set(ByVal value As String)
                Me.valueField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Has the same layout as TOptions but is a separate type, so the two lists map to different
    ''' elements under TDesigner.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx")> _
    Public Class TConnection

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private designerInfoPropertySetField As List(Of TDesignerProperty)

        ''' <summary>
        ''' Starts with an empty property list, so connection entries can be appended immediately.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.designerInfoPropertySetField Is Nothing) Then
                Me.designerInfoPropertySetField = New List(Of TDesignerProperty)()
            End If
        End Sub

        ''' <summary>
        ''' Serialized as a wrapper element holding DesignerProperty children, matching the layout
        ''' that TOptions uses.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("DesignerProperty", IsNullable:=False)> _
        Public Property DesignerInfoPropertySet() As List(Of TDesignerProperty)
            Get
                Return Me.designerInfoPropertySetField
            End Get
            Set(ByVal value As List(Of TDesignerProperty))
                Me.designerInfoPropertySetField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root of the designer section. It ties together the connection settings, the option settings
    ''' and every diagram.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://schemas.microsoft.com/ado/2007/06/edmx"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    Public Class TDesigner

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private connectionField As TConnection

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private optionsField As TOptions

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private diagramsField As List(Of TDiagram)

        ''' <summary>
        ''' Pre-creates all three members. Because XmlSerializer writes any non-null object as an
        ''' element, a new TDesigner already produces empty Connection, Options and Diagrams
        ''' elements.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.diagramsField Is Nothing) Then
                Me.diagramsField = New List(Of TDiagram)()
            End If
            If (Me.optionsField Is Nothing) Then
                Me.optionsField = New TOptions()
            End If
            If (Me.connectionField Is Nothing) Then
                Me.connectionField = New TConnection()
            End If
        End Sub

        ''' <summary>
        ''' Without a mapping attribute, this is written as a child element named Connection;
        ''' setting it to Nothing drops that element.
        ''' </summary>
        Public Property Connection() As TConnection
            Get
                Return Me.connectionField
            End Get
            Set(ByVal value As TConnection)
                Me.connectionField = value
            End Set
        End Property

        ''' <summary>
        ''' Written as a child element named Options, under the same null rule as Connection.
        ''' </summary>
        Public Property Options() As TOptions
            Get
                Return Me.optionsField
            End Get
            Set(ByVal value As TOptions)
                Me.optionsField = value
            End Set
        End Property

        ''' <summary>
        ''' Each TDiagram is written as a Diagram element inside a Diagrams wrapper, and
        ''' IsNullable:=False suppresses nil entries.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Diagram", IsNullable:=False)> _
        Public Property Diagrams() As List(Of TDiagram)
            Get
                Return Me.diagramsField
            End Get
            Set(ByVal value As List(Of TDiagram))
                Me.diagramsField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' An association set in an entity container. It names its association and lists its ends, and
    ''' it captures unknown child elements and attributes so they are written back unchanged.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm")> _
    Public Class EntityContainerAssociationSet1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        ''' <summary>
        ''' The association set's ends; the End property maps each one to an End element placed
        ''' directly inside the set.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private endField As List(Of EntityContainerAssociationSetEnd1)

        ''' <summary>
        ''' Receives any child element that no other member maps; it is the reason foreign content
        ''' survives a read followed by a write.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private associationField As String

        ''' <summary>
        ''' Receives attributes that no other property maps, for example ones from other namespaces.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Fills all three lists, so deserialized or new sets can be appended to or enumerated
        ''' without null checks.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
            If (Me.endField Is Nothing) Then
                Me.endField = New List(Of EntityContainerAssociationSetEnd1)()
            End If
        End Sub

        ''' <summary>
        ''' Optional documentation child; it is written only when not Nothing.
        ''' </summary>
        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        ''' <summary>
        ''' Bracketed because End is a Visual Basic keyword. The list is written as repeated End
        ''' elements with no wrapper, unlike the XmlArrayItem lists.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("End")> _
        Public Property [End]() As List(Of EntityContainerAssociationSetEnd1)
            Get
                Return Me.endField
            End Get
            Set(ByVal value As List(Of EntityContainerAssociationSetEnd1))
                Me.endField = value
            End Set
        End Property

        ''' <summary>
        ''' With no element name given, this catches every unmapped child element, whatever its name
        ''' or namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Reference to the association by name, held as a plain string; nothing here checks that
        ''' it resolves.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Association() As String
            Get
                Return Me.associationField
            End Get
            Set(ByVal value As String)
                Me.associationField = value
            End Set
        End Property

        ''' <summary>
        ''' Unmapped attributes collected on read are emitted again on write, next to Name and
        ''' Association.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One end of an association set, pairing a role name with the entity set that fills it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    Public Class EntityContainerAssociationSetEnd1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        ''' <summary>
        ''' Collects unmapped child elements of the End element for round-tripping.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyField As List(Of System.Xml.XmlElement)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private roleField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private entitySetField As String

        ''' <summary>
        ''' Only the element list is pre-created, because this class has no any-attribute member.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyField Is Nothing) Then
                Me.anyField = New List(Of System.Xml.XmlElement)()
            End If
        End Sub

        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        ''' <summary>
        ''' Any unrecognized child elements of End are stored here and written back out.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()> _
        Public Property Any() As List(Of System.Xml.XmlElement)
            Get
                Return Me.anyField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlElement))
                Me.anyField = value
            End Set
        End Property

        ''' <summary>
        ''' Role name, kept as an attribute string and written when it is not Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Role() As String
            Get
                Return Me.roleField
            End Get
            Set(ByVal value As String)
                Me.roleField = value
            End Set
        End Property

        ''' <summary>
        ''' Name of the entity set playing this role; it is not cross-checked against the container
        ''' here.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property EntitySet() As String
            Get
                Return Me.entitySetField
            End Get
            Set(ByVal value As String)
                Me.entitySetField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' An entity set declaration: a name, the entity type it holds, and an optional getter access
    ''' level from a separate namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    Public Class EntityContainerEntitySet1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private entityTypeField As String

        ''' <summary>
        ''' Enum access level. Because it is a value type, getterAccessFieldSpecified records
        ''' whether the file supplied it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private getterAccessField As TAccess

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private getterAccessFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Pre-creates only the attribute list; Documentation stays Nothing until it is read or
        ''' assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
        End Sub

        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        ''' <summary>
        ''' Entity set name, written as an unqualified attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Name of the entity type for this set, held as a string reference.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property EntityType() As String
            Get
                Return Me.entityTypeField
            End Get
            Set(ByVal value As String)
                Me.entityTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Qualified form means the attribute is written with a namespace prefix, in a namespace
        ''' separate from the element's own. It is also emitted only while GetterAccessSpecified is
        ''' True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property GetterAccess() As TAccess
            Get
                Return Me.getterAccessField
            End Get
            Set(ByVal value As TAccess)
                Me.getterAccessField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for GetterAccess. Because of it, an unset enum is omitted rather than
        ''' written as its default member.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property GetterAccessSpecified() As Boolean
            Get
                Return Me.getterAccessFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.getterAccessFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Collects every other unmapped attribute on the element for round-tripping.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A function import with its parameters, return type, target entity set and an optional method
    ''' access level.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/edm"), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    Public Class EntityContainerFunctionImport

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private documentationField As TDocumentation1

        ''' <summary>
        ''' Parameters in document order, each written as a Parameter element.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private parameterField As List(Of TFunctionImportParameter)

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private nameField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private returnTypeField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private entitySetField As String

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private methodAccessField As TAccess

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private methodAccessFieldSpecified As Boolean

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private anyAttrField As List(Of System.Xml.XmlAttribute)

        ''' <summary>
        ''' Pre-creates the attribute and parameter lists, so a function with no parameters writes
        ''' no Parameter elements.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If (Me.anyAttrField Is Nothing) Then
                Me.anyAttrField = New List(Of System.Xml.XmlAttribute)()
            End If
            If (Me.parameterField Is Nothing) Then
                Me.parameterField = New List(Of TFunctionImportParameter)()
            End If
        End Sub

        Public Property Documentation() As TDocumentation1
            Get
                Return Me.documentationField
            End Get
            Set(ByVal value As TDocumentation1)
                Me.documentationField = value
            End Set
        End Property

        ''' <summary>
        ''' Written as repeated Parameter elements directly inside the function import, with no
        ''' wrapper element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Parameter")> _
        Public Property Parameter() As List(Of TFunctionImportParameter)
            Get
                Return Me.parameterField
            End Get
            Set(ByVal value As List(Of TFunctionImportParameter))
                Me.parameterField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Return type, held as a plain string attribute and left unparsed here.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property ReturnType() As String
            Get
                Return Me.returnTypeField
            End Get
            Set(ByVal value As String)
                Me.returnTypeField = value
            End Set
        End Property

        ''' <summary>
        ''' Entity set that the function's results belong to; it is written only when not Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property EntitySet() As String
            Get
                Return Me.entitySetField
            End Get
            Set(ByVal value As String)
                Me.entitySetField = value
            End Set
        End Property

        ''' <summary>
        ''' Qualified attribute in the same separate namespace as GetterAccess, emitted only while
        ''' MethodAccessSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, [Namespace]:="http://schemas.microsoft.com/ado/2006/04/codegeneration")> _
        Public Property MethodAccess() As TAccess
            Get
                Return Me.methodAccessField
            End Get
            Set(ByVal value As TAccess)
                Me.methodAccessField = value
            End Set
        End Property

        ''' <summary>
        ''' Presence flag for MethodAccess; on read, it becomes True only when the qualified
        ''' attribute is present.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property MethodAccessSpecified() As Boolean
            Get
                Return Me.methodAccessFieldSpecified
            End Get
            Set(ByVal value As Boolean)
                Me.methodAccessFieldSpecified = value
            End Set
        End Property

        ''' <summary>
        ''' Unmapped attributes on the function import are held here and written back on output.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()> _
        Public Property AnyAttr() As List(Of System.Xml.XmlAttribute)
            Get
                Return Me.anyAttrField
            End Get
            Set(ByVal value As List(Of System.Xml.XmlAttribute))
                Me.anyAttrField = value
            End Set
        End Property
    End Class

End Namespace
