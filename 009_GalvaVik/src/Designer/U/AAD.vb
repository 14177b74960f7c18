' Serialization class typed into the EDMX schema namespace by XmlType. It holds a header, a body
' and a List(Of Az) of items, and EditorBrowsable Never hides the three fields from IntelliSense.
' DebuggerStepThrough makes the debugger step over its code.
Imports System.ComponentModel

Namespace Designer.U
    <System.Diagnostics.DebuggerStepThrough(), _
    System.Xml.Serialization.XmlType(Namespace:="http://schemas.microsoft.com/ado/2007/06/edmx"), _
    System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082")> _
    Public Class AAD

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend headerField As AAC

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend bodyField As AAA

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Friend itemsField As List(Of Az)

    End Class
End Namespace
