' Describes a designer-side button component for a property grid: it extends the shared
' UserControl base with a nested ASP.NET button, a summary of configured email actions and a
' postback flag. The attribute group passed to the constructor goes to the base class, is kept
' here, and is given to the nested button, so all three read the same group.
Namespace DesignerUI.Controls
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class Button
    Inherits UserControl

    Private comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup
    Public Sub New(ByVal comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup)
        MyBase.New(comp)
        Me.comp = comp
        ' The nested button is created during construction, so the read-only Button property has a
        ' value from the start.
        _Button = New ButtonOfThemeButton(comp)
    End Sub


    Dim _Button As ButtonOfThemeButton
    <System.ComponentModel.Category("[Application generation]"), _
    System.ComponentModel.Description("Button"), _
    System.ComponentModel.DisplayName("Button")> _
    public ReadOnly Property Button() As ButtonOfThemeButton
        Get
            Return _Button
        End Get
    End Property

    <System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    System.ComponentModel.Category("[Application generation]"), _
    System.ComponentModel.Description("The particular commands to execute upon button click."), _
    System.ComponentModel.DisplayName("Button actions")> _
    Public Property ButtonAction() As Object
        Get
            ' Starts at 1 and adds one for each passthrough key that begins with "SendEmail" and
            ' ends with "To", ignoring case. For example, keys SendEmail1To, sendemail2to and
            ' SendEmail1Subject give "3 selected", and a missing list gives "1 selected".
            Dim count As Integer = 1
            If Not comp.PassthroughList Is Nothing Then
                For Each key As String In comp.PassthroughList.Keys
                    If key.StartsWith("SendEmail", StringComparison.InvariantCultureIgnoreCase) AndAlso key.EndsWith("To", StringComparison.InvariantCultureIgnoreCase) Then
                        count += 1
                    End If
                Next
            End If
            Return count.ToString() & " selected"
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property

    Dim _PostBack As Object = ""

  
    <System.ComponentModel.DisplayName("Postback"), _
    System.ComponentModel.Description("Specifies whether certain controls inside an Ajax-enabled update panel trigger a traditional post back."), _
    System.ComponentModel.Category("[Application generation]"), _
    System.ComponentModel.DefaultValue("True"), _
    System.ComponentModel.TypeConverterAttribute(GetType(System.ComponentModel.BooleanConverter))> _
    Public Property PostBack() As Object
        Get
            ' An empty stored value, which is the initial "", reads back as the string "False".
            ' Any other value is returned exactly as it was set.
            If _PostBack.ToString() = "" Then
                Return "False"
            Else
                Return _PostBack
            End If
        End Get
        Set(ByVal Value As Object)
            _PostBack = Value
        End Set
    End Property
End Class
End Namespace
