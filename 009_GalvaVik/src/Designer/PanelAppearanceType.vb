' Holds one serializable on/off flag that XML serialization reads and writes as an Enabled
' attribute rather than a child element.
Namespace Designer
<Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code")>
Public Class PanelAppearanceType

    Private enabledField As Boolean

    <System.Xml.Serialization.XmlAttribute()>
    Public Property Enabled() As Boolean
        Get
            Return Me.enabledField
        End Get
        Set
            Me.enabledField = value
        End Set
    End Property
End Class
End Namespace
