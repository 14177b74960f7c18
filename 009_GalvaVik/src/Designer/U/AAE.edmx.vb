' Defines two XML-serializable classes for anonymous element types in the 2006/04 EDM schema
' namespace, each with one public string property that XmlSerializer maps to an XML attribute.
' Their other state sits in Friend fields hidden from editor listings. XmlSerializer handles only
' public members, so those fields take no part in reading or writing XML and must be set or read
' by code in the same assembly.
Imports System.Xml.Serialization

Namespace Designer.U
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
	 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm", AnonymousType:=true),  _
	 System.Diagnostics.DebuggerStepThroughAttribute()>  _
	Public Class AAH
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend documentation As Y
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend firstValue As String
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend secondValue As String
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend setting As AF
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend settingSpecified As Boolean
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend anyAttributes As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
		
		<System.Xml.Serialization.XmlAttributeAttribute()>  _
		Public Property V As String
		
	End Class
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://schemas.microsoft.com/ado/2006/04/edm", AnonymousType:=true)>  _
	Public Class AAI
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend documentation As Y
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend entries As System.Collections.Generic.List(Of AC)
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend firstValue As String
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend secondValue As String
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend thirdValue As String
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend setting As AF
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend settingSpecified As Boolean
		
		<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
		Friend anyAttributes As System.Collections.Generic.List(Of System.Xml.XmlAttribute)
		
		<System.Xml.Serialization.XmlAttributeAttribute()>  _
		Public Property W As String
		
	End Class
	
End Namespace
