' Binds one property, named by Name, to a function parameter, named by ParameterName, with an
' optional Version attribute. It has only attributes and no constructor logic.
Imports System.Xml.Serialization

Namespace Designer.EdmxDom
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="urn:schemas-microsoft-com:windows:storage:mapping:CS")>  _
Public Class TFunctionMappingScalarProperty
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private parameterNameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private nameField As String
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private versionField As TVersion
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Private versionFieldSpecified As Boolean
    
    ''' <summary>
    ''' Written as a plain attribute; Nothing omits it.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ParameterName() As String
        Get
            Return Me.parameterNameField
        End Get
        Set
            Me.parameterNameField = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute(DataType:="token")>  _
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The field always holds a value, so whether it appears in the XML depends on
    ''' VersionSpecified.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Version() As TVersion
        Get
            Return Me.versionField
        End Get
        Set
            Me.versionField = value
        End Set
    End Property
    
    ''' <summary>
    ''' XmlSerializer writes Version only when this is True, and sets this to True when it reads a
    ''' Version attribute. Assigning Version without setting this loses the value on save.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property VersionSpecified() As Boolean
        Get
            Return Me.versionFieldSpecified
        End Get
        Set
            Me.versionFieldSpecified = value
        End Set
    End Property
End Class
End Namespace
