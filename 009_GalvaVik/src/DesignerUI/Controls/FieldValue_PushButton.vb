' Describes a push-button field for the designer's property grid, deriving most entries from the
' ComponentAttributeGroup supplied at construction. The button-actions summary is built by
' scanning the group's passthrough keys, so it changes as e-mail actions are added or removed
' elsewhere. Only the postback flag is stored on this object, and its getter substitutes "False"
' while nothing has been set. Properties with empty setters are display-only here.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Resources
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.Controls
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_PushButton
        Inherits System.Web.UI.WebControls.Button

        ''' <summary>
        ''' Read by every derived getter and set once in the constructor.
        ''' </summary>
        Private comp As ComponentAttributeGroup
        <Category("[Application generation]"), _
         Description("The type of control to display."), _
         DefaultValue("PushButton"), _
         DisplayName("Control type"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property ControlType() As Object
            Get
                Return "PushButton"
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <Category("[Application generation]"), _
        Description("The particular commands to execute upon button click."), _
         DisplayName("Button actions"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property ButtonAction() As Object
            Get

                ' Starts at 1, so the summary counts one action even when no e-mail keys exist.
                Dim numAction As Integer = 1

                ' A missing list is treated like an empty one, leaving the count at 1.
                If Not comp.PassthroughList Is Nothing Then
                    ' Each key that begins with "SendEmail" and ends with "To", compared
                    ' case-insensitively, adds one action. For example, keys "SendEmailTo",
                    ' "sendemail2to" and "SendEmailFrom" give 1 + 2 = 3.
                    For Each sKey As String In comp.PassthroughList.Keys
                        If sKey.StartsWith("SendEmail", StringComparison.InvariantCultureIgnoreCase) AndAlso sKey.EndsWith("To", StringComparison.InvariantCultureIgnoreCase) Then
                            numAction = numAction + 1
                        End If
                    Next
                End If

                ' Produces text such as "3 selected". The value is a summary, not the actions
                ' themselves.
                Return numAction.ToString() + " selected"

            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <Category("[Application generation]"), _
        Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <Category("[Application generation]"), _
        Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
         DisplayName("Custom properties"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        <Category("[Application generation]"), _
       Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
       DisplayName("Database field"), _
       Description("The database field to be displayed.")> _
        Public Overloads Property [TableField]() As Object
            Get
                ' Shows the prompt until both the table and the field name are non-empty.
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                End If
                Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        <Description("The display format of the data displayed in the control."), _
        Category("[Formatting]"), _
        Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
        DisplayName("Display format")> _
        Public Property DataFormat() As Object
            Get
                Return PropertyGridUtils.GetDisplayFormatString(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        
        Private _PostBack As Object = ""
        <Category("[Application generation]"), _
         DefaultValue("True"), Description("Specifies whether certain controls inside an Ajax-enabled update panel trigger a traditional post back."), _
         TypeConverter(GetType(BooleanConverter)), DisplayName("Postback")> _
         Public Property PostBack() As Object
            Get
                ' An empty backing value reads as "False". Once anything is assigned, that object
                ' is returned as is, so a Boolean from BooleanConverter comes back as a Boolean
                ' rather than text.
                If _PostBack.ToString = "" Then
                    Return "False"
                Else
                    Return _PostBack
                End If
            End Get
            Set(ByVal value As Object)
                _PostBack = value
            End Set
        End Property

        ''' <summary>
        ''' Requires a non-null group, because the derived getters use it directly.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub
    End Class

End Namespace
