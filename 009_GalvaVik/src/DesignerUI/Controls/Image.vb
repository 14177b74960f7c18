' Extends the standard web Image control so that a designer property grid can show extra
' "[Application generation]" properties for an image component. The constructor stores the
' component's attribute group, and the Security property reads its text from that group. The
' control type is fixed to "Image", and Offset is kept in a field on the control.
Imports System.ComponentModel

Namespace DesignerUI.Controls

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Image
        Inherits System.Web.UI.WebControls.Image

        ''' <summary>
        ''' Attribute group passed to the constructor; the Security getter reads from it on every
        ''' call.
        ''' </summary>
        Private comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup

        Public Sub New(ByVal comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        #Region "[Application generation] properties"

        ''' <summary>
        ''' The getter returns the same "Image" as DefaultValue, so the grid always shows the
        ''' default value; the property has no declared type and is therefore Object.
        ''' </summary>
        <Category("[Application generation]"), Description("The type of control to display."), DisplayName("Control type"), DefaultValue("Image")> _
        Public ReadOnly Property ControlType()
            Get
                Return "Image"
            End Get
        End Property

        <Category("[Application generation]"), Description("A semi-colon (';') separated list of permitted security role names."), DisplayName("Security"), Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Security() As Object
            Get
                ' The text is rebuilt from the attribute group on each read, so the grid shows
                ' what the group holds now.
                Return PropertyGridUtils.GetSecurityText(Me.comp)
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        <Category("[Application generation]"), Description("Additional user-defined properties passed through to the generated ASP.NE" & _
        "T controls."), DisplayName("Custom properties"), Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Int32Converter lets the grid convert typed text to an integer, but until a value is set
        ''' the getter returns an empty string.
        ''' </summary>
        <Category("[Application generation]"), Description("Specifies the width of the image header to be removed when displaying the i" & _
        "mage."), DisplayName("Offset"), TypeConverter(GetType(System.ComponentModel.Int32Converter))> _
        Public Property Offset() As Object
            Get
                Return _Offset
            End Get
            Set(ByVal value As Object)
                _Offset = value
            End Set
        End Property

#End Region

#Region "Misc"

        ''' <summary>
        ''' Starts as an empty string rather than a number.
        ''' </summary>
        Private _Offset As Object = ""

#End Region

    End Class

End Namespace
