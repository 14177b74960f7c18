' Gives a property grid a view of a page's ComponentDefinition. PageType, Display and Security
' read from the definition or return fixed text, and their setters are empty, so assigning to them
' changes nothing. Editing them goes through PropertyUITypeEditor. PopupCssClass is the only value
' stored here.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Reflection
Imports System.Drawing.Design

Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
<Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Page
    Private _compDef As ComponentDefinition

    Public Sub New(ByVal compDef As ComponentDefinition)
        _compDef = compDef
    End Sub

    <Category("[Application generation]"), Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), DefaultValue("Page"), [Description]("Indicates the type of page to generate."), DisplayName("Page type")> _
    Public Property PageType() As [Object]
        Get
            ' The page type is read from the definition's "Type" attribute, with Nothing as the
            ' second argument.
            Return _compDef.GetSelfAttribute("Type", Nothing)
        End Get
        Set(ByVal Value As [Object])
        End Set

    End Property

    <Category("[Application generation]"), [Description]("Specifies the page’s title and master page."), DisplayName("Display"), Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property Display() As [Object]
        Get
            ' Display always reads as an empty string.
            Return ""
        End Get
        Set(ByVal Value As [Object])
        End Set
    End Property

    <Category("[Application generation]"), [Description]("A semi-colon (';') separated list of permitted security role names."), DisplayName("Security"), Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
    Public Property Security() As [Object]
        Get
            ' The security text is built from the definition by PropertyGridUtils.GetSecurityText.
            Return PropertyGridUtils.GetSecurityText(_compDef)
        End Get
        Set(ByVal Value As [Object])
        End Set
    End Property

    ''' <summary>
    ''' The field starts as "QPageSize", the same as its DefaultValue, so the grid shows an
    ''' untouched value as unmodified.
    ''' </summary>
    Private _PopupCssClass As String = "QPageSize"
    <Category("[Application generation]"), [Description]("CSS class name to be applied with width and height when the page is pop-up."), DefaultValue("QPageSize"), DisplayName("Pop-up CSS class")> _
    Public Property PopupCssClass() As String
        Get
            Return _PopupCssClass
        End Get
        Set(ByVal value As String)
            ' In VB, Nothing compares equal to "", so both an empty string and Nothing throw here.
            ' The previous class name stays in place.
            If value = "" Then
                Throw New Exception("Pop-up CSS class is required.")
            End If
            _PopupCssClass = value
        End Set

    End Property
End Class
End Namespace
