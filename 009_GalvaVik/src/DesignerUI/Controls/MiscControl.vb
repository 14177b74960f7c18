' Lets a property grid edit a control's ID, which starts as "" and is stored without checks. The
' parentheses in "(ID)" sort it to the top of an alphabetically ordered grid.
Imports System
Imports System.ComponentModel

Namespace DesignerUI.Controls
<Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class MiscControl

    Private _ID As String = ""

    <DisplayName("(ID)"), [Description]("Programmatic name of the control.")> _
    Public Property ID() As [String]
        Get
            Return _ID
        End Get
        Set(ByVal Value As [String])
            _ID = Value
        End Set
    End Property
End Class
End Namespace
