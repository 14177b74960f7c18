' Gives the property grid a view of a master page component definition. Its single read-only
' PageType always reports "MasterPage", and that matches its DefaultValue, so the grid shows the
' value as unmodified.
Imports System.ComponentModel
Imports System.Reflection

Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
<Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class MasterPage
    Private _compDef As ComponentDefinition

    Public Sub New(ByVal compDef As ComponentDefinition)
        _compDef = compDef
    End Sub

    <Category("[Application generation]"), DefaultValue("MasterPage"), DisplayName("Page type"), [Description]("Indicates the type of page to generate.")> _
    Public ReadOnly Property PageType() As [Object]
        Get
            Return "MasterPage"
        End Get
    End Property


End Class
End Namespace
