' Wraps a designer component's ComponentAttributeGroup in objects whose public properties a
' property grid can show, with one class for each kind of generated web control. Each class
' receives the group in its constructor and keeps it in comp. Its getters read that group again on
' every call, either directly or through PropertyGridUtils and TableNamingManager, so the grid
' shows the group's current values. Many setters are empty, so assigning those properties changes
' nothing. The required-validator properties write back into the group's passthrough attributes,
' and a few auto-properties simply hold whatever the grid assigns.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design

Namespace DesignerUI.Controls
#Region "Control Properties"

    ''' <summary>
    ''' Descriptor for a hyperlink. Because it inherits the web HyperLink, the base control's public
    ''' properties are exposed alongside the generation properties declared here.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class HyperLink
        Inherits System.Web.UI.WebControls.HyperLink

        ''' <summary>
        ''' The component whose settings this descriptor reads. Only the constructor assigns it.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        ''' <summary>
        ''' Stores the group to display. Security reads from it on each get rather than copying a
        ''' value here.
        ''' </summary>
        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp

        End Sub


        ''' <summary>
        ''' Read-only tag naming the generated control kind. It returns the same text as its
        ''' DefaultValue, so the grid treats it as unmodified.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
                Description("The type of control to display."), _
                DisplayName("Control type"), _
                DefaultValue("HyperLink")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "HyperLink"
            End Get
        End Property


        ''' <summary>
        ''' Shows the role-list text that PropertyGridUtils builds from comp. The setter is empty,
        ''' so assigning a value here leaves comp unchanged.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
        System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
        Description("A semi-colon (';') separated list of permitted security role names."), _
        DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property


        ''' <summary>
        ''' Always reads as an empty string, and the empty setter keeps nothing. Editing is offered
        ''' through the PropertyUITypeEditor named on the property.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
           System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
           Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
           DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Descriptor for a literal. It has the same comp-backed trio as HyperLink: a fixed control
    ''' type, security text and an empty custom-properties entry.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Literal
        Inherits System.Web.UI.WebControls.Literal

        ''' <summary>
        ''' Group read by Security; set once in the constructor.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' The constant "Literal" equals the DefaultValue, so the grid never shows it as changed.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
                Description("The type of control to display."), _
                DisplayName("Control type"), _
                DefaultValue("Literal")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "Literal"
            End Get
        End Property


        ''' <summary>
        ''' Role text is recomputed from comp on every read; the assigned value is discarded.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
        System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
        Description("A semi-colon (';') separated list of permitted security role names."), _
        DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Empty text both before and after any assignment, because the setter stores nothing.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
                System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
                Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
                DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Descriptor for an image button. Besides the common trio, it adds a count of button actions,
    ''' two JavaScript event texts and a postback flag held in this object.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class ImageButton
        Inherits System.Web.UI.WebControls.ImageButton

        ''' <summary>
        ''' Group read by Security and ButtonAction.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Fixed control-type text that matches its DefaultValue.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
                Description("The type of control to display."), _
                DisplayName("Control type"), _
                DefaultValue("ImageButton")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "ImageButton"
            End Get
        End Property

        ''' <summary>
        ''' Security text comes from PropertyGridUtils and comp; the setter ignores its argument.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
        System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
        Description("A semi-colon (';') separated list of permitted security role names."), _
        DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Reads as "" whatever is assigned.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
            DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Summarises the button's actions as a count. Counting starts at 1, then adds one for each
        ''' passthrough key that starts with "SendEmail" and ends with "To", compared
        ''' case-insensitively under the invariant culture. For example, keys "SendEmail1To",
        ''' "sendemail2TO" and "SendEmail1Subject" give 1 + 2 = 3, shown as "3 selected".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            DisplayName("Button actions"), _
            Description("The particular commands to execute upon button click.")> _
        Public Property ButtonAction() As Object
            Get
                Dim numActions As Integer = 1
                ' With no passthrough list, the loop is skipped and the base count of 1 stands,
                ' giving "1 selected".
                If Not comp.PassthroughList Is Nothing Then
                    Dim key As String
                    For Each key In comp.PassthroughList.Keys
                        ' Both tests must pass: "SendEmail1From" fails the suffix test, and
                        ' "NotifyTo" fails the prefix test.
                        If key.StartsWith("SendEmail", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                            key.EndsWith("To", StringComparison.InvariantCultureIgnoreCase) Then
                            numActions = numActions + 1
                        End If
                    Next
                End If
                ' The integer's text plus a suffix; a count of 2 becomes "2 selected".
                Return numActions.ToString + " selected"
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Auto-property that keeps the JavaScript text assigned in the grid; it starts empty.
        ''' </summary>
        <CategoryAttribute("[Events]"), _
            Description("JavaScript executed when your mouse leaves the button."), _
            DisplayName("OnMouseOut")> _
        Public Property OnMouseOut() As String = ""

        ''' <summary>
        ''' Same as OnMouseOut: stored as typed and starts empty.
        ''' </summary>
        <CategoryAttribute("[Events]"), _
            Description("JavaScript executed when your mouse is over the button."), _
            DisplayName("OnMouseOver")> _
        Public Property OnMouseOver() As String = ""

        ''' <summary>
        ''' Postback flag offered as True/False by BooleanConverter. Before any assignment the
        ''' backing field is empty, and the getter reports "False".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
         TypeConverter(GetType(System.ComponentModel.BooleanConverter)), _
        DefaultValue("True"), _
        DisplayName("Postback"), _
        Description("Specifies whether certain controls inside an Ajax-enabled update panel trigger a traditional post back.")> _
        Public Property PostBack() As Object
            Get
                ' An empty text maps to "False"; any other stored object is returned as it is, for
                ' example a Boolean True.
                If _PostBack.ToString = "" Then
                    Return "False"
                End If
                Return _PostBack
            End Get
            Set(ByVal Value As Object)
                ' Stores the object without conversion; only the getter turns it into text for the
                ' empty test.
                _PostBack = Value
            End Set
        End Property
        ''' <summary>
        ''' Backing field for PostBack. It starts as "", so the getter's "False" fallback applies
        ''' until the grid assigns a value.
        ''' </summary>
        Private _PostBack As Object = ""
    End Class

    ''' <summary>
    ''' Descriptor for a label, with only the common trio of control type, security and custom
    ''' properties.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Public Class Label
        Inherits System.Web.UI.WebControls.Label

        ''' <summary>
        ''' Group read by Security.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Constant "Label", equal to the DefaultValue.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
         Description("The type of control to display."), _
         DisplayName("Control type"), _
         DefaultValue("Label")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "Label"
            End Get
        End Property


        ''' <summary>
        ''' Security text is recomputed from comp on each get; the setter stores nothing.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
        System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
        Description("A semi-colon (';') separated list of permitted security role names."), _
        DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Always "", since assignments are dropped.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
            DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Descriptor for a link button. It carries the same button-action count and postback flag as
    ''' ImageButton, but has no mouse event texts.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Public Class LinkButton
        Inherits System.Web.UI.WebControls.LinkButton

        ''' <summary>
        ''' Group read by Security and ButtonAction.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Constant "LinkButton", equal to the DefaultValue.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
                Description("The type of control to display."), _
                DisplayName("Control type"), _
                DefaultValue("LinkButton")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "LinkButton"
            End Get
        End Property


        ''' <summary>
        ''' Role text from PropertyGridUtils; the empty setter leaves comp unchanged.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
        System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
        Description("A semi-colon (';') separated list of permitted security role names."), _
        DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Reads as an empty string regardless of assignment.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
            DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Starts at 1 and adds one per passthrough key beginning "SendEmail" and ending "To",
        ''' ignoring case. For example, keys "SendEmailTo" and "SendEmail2To" give "3 selected".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            DisplayName("Button actions"), _
            Description("The particular commands to execute upon button click.")> _
        Public Property ButtonAction() As Object
            Get
                Dim numActions As Integer = 1
                ' A Nothing passthrough list leaves the count at 1.
                If Not comp.PassthroughList Is Nothing Then
                    Dim key As String
                    For Each key In comp.PassthroughList.Keys
                        ' Invariant-culture, case-insensitive prefix and suffix tests; a key must
                        ' satisfy both to be counted.
                        If key.StartsWith("SendEmail", StringComparison.InvariantCultureIgnoreCase) AndAlso _
                          key.EndsWith("To", StringComparison.InvariantCultureIgnoreCase) Then
                            numActions = numActions + 1
                        End If
                    Next
                End If
                ' Formats the count as, for example, "1 selected".
                Return numActions.ToString + " selected"
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' True/False flag held in this object. Until assigned, it reads "False".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
         TypeConverter(GetType(System.ComponentModel.BooleanConverter)), _
        DefaultValue("True"), _
        DisplayName("Postback"), _
        Description("Specifies whether certain controls inside an Ajax-enabled update panel trigger a traditional post back.")> _
        Public Property PostBack() As Object
            Get
                ' Empty text falls back to "False"; anything else is returned unchanged.
                If _PostBack.ToString = "" Then
                    Return "False"
                End If
                Return _PostBack
            End Get
            Set(ByVal Value As Object)
                ' Keeps the grid's value as given.
                _PostBack = Value
            End Set
        End Property
        ''' <summary>
        ''' Starts as "" so the fallback in the getter is used first.
        ''' </summary>
        Private _PostBack As Object = ""
    End Class

    ''' <summary>
    ''' Descriptor for a data-bound text box. It adds an editor type, an Enter-key target, the bound
    ''' database field, date and spin-button options, required-field validator settings and the
    ''' display format.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_TextBox
        Inherits System.Web.UI.WebControls.TextBox

        ''' <summary>
        ''' Group read by most getters here and written by the validator setters.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        ''' <summary>
        ''' Keeps the group. The validator properties both read from it and write to it through this
        ''' reference.
        ''' </summary>
        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Unlike the read-only ControlType on the simpler descriptors, this one has an editor and
        ''' an empty setter. The grid offers editing, but the getter still always returns "TextBox".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
                DisplayName("Control type"), _
                DefaultValue("TextBox"), _
                Description("The type of control to display."), _
                System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property ControlType() As Object
            Get
                Return "TextBox"
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property


        ''' <summary>
        ''' Role text from comp; assignments are discarded.
        ''' </summary>
        <System.ComponentModel.Category("[Application generation]"), _
         System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         System.ComponentModel.Description("A semi-colon (';') separated list of permitted security role names."), _
         System.ComponentModel.DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Always reads as "".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
            DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Reads "RichTextEditorType" from comp, passing "Default" as the third argument, the same
        ''' text as the DefaultValue. The setter is empty.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            DefaultValue("Default"), _
            Description("The type of editor."), _
            DisplayName("Editor type")> _
        Public Property RichTextEditorType() As Object
            Get
                Return comp.GetPropertyString("RichTextEditorType", True, "Default")
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Auto-property holding the button ID as typed; starts empty.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            Description("ID of the button to execute when the ‘Enter’ key is pressed."), _
            DisplayName("Enter key button ID")> _
        Public Property EnterKeyCaptureToButton() As String = ""

        ''' <summary>
        ''' Shows "&lt;Please Select&gt;" until both names are set. VB string equality treats
        ''' Nothing as equal to "", so a Nothing TableName or FieldName also gives the placeholder.
        ''' Otherwise TableNamingManager formats the pair of names.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
          Description("The database field to be displayed."), _
          DisplayName("Database field"), _
           System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property TableField() As Object
            Get
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Choices come from DateSelectorTypeConverter. The backing value starts as "", not as the
        ''' "Default" named by DefaultValue.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
           TypeConverter(GetType(DateSelectorTypeConverter)), _
         DefaultValue("Default"), DisplayName("Date selector type"), _
         Description("The type of calendar date selector control displayed in date fields.")> _
        Public Property DateSelectorType() As Object = ""

        ''' <summary>
        ''' Choices come from AdvanceBooleanConverter. The value starts at "Default", equal to its
        ''' DefaultValue.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            TypeConverter(GetType(AdvanceBooleanConverter)), _
         DefaultValue("Default"), DisplayName("Increment/decrement buttons"), _
           Description("Specifies whether increment and decrement buttons are displayed.")> _
          Public Property EnableIncrementDecrementButtons() As Object = "Default"

        ''' <summary>
        ''' The validator properties share one key pattern: comp.Name, then
        ''' "RequiredFieldValidator:", then the setting. For example, comp.Name "txtEmail" gives
        ''' "txtEmailRequiredFieldValidator:Display". Get and set build the same key, so a value
        ''' round-trips through comp.
        ''' </summary>
        <CategoryAttribute("[Validator]"), _
        Description("The display behavior for the validation control."), _
        SpecialNaming(), _
        DisplayName("Display"), System.ComponentModel.TypeConverter(GetType(RequiredValidatorDisplayConverter))> _
        Public Property RequiredDisplay() As Object
            Get
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Display", True, "")
            End Get
            Set(ByVal Value As Object)
                ' CStr turns the converter's chosen value into the text stored under the
                ' passthrough key.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Display", CStr(Value))
            End Set
        End Property
        ''' <summary>
        ''' BooleanConverter lets the grid supply True or False. CStr(True) is "True", so the flag
        ''' is stored as text under the "...RequiredFieldValidator:Enabled" key.
        ''' </summary>
        <CategoryAttribute("[Validator]"), _
        Description("Indicates that the field is required and an application user must provide a value for the field."), _
        SpecialNaming(), _
        DisplayName("Required"), System.ComponentModel.TypeConverter(GetType(System.ComponentModel.BooleanConverter))> _
        Public Property RequiredValidator() As Object
            Get
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Enabled", True, "")
            End Get
            Set(ByVal Value As Object)
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Enabled", CStr(Value))
            End Set
        End Property

        ''' <summary>
        ''' Typed as String, so the message is stored under the "...RequiredFieldValidator:Text" key
        ''' without conversion.
        ''' </summary>
        <CategoryAttribute("[Validator]"), _
        Description("Message displayed on the web page when an incorrect value is entered."), _
        SpecialNaming(), _
        DisplayName("Text")> _
        Public Property RequiredText() As String
            Get
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Text", True, "")
            End Get
            Set(ByVal Value As String)
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Text", Value)
            End Set
        End Property

         ''' <summary>
         ''' Display text built by PropertyGridUtils from comp; the empty setter leaves comp
         ''' unchanged.
         ''' </summary>
         <CategoryAttribute("[Formatting]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("The display format of the data displayed in the control."), _
            DisplayName("Display format")> _
        Public Property DataFormat() As Object
            Get
                Return PropertyGridUtils.GetDisplayFormatString(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Descriptor for a data-bound radio button list. It has the bound field, an item limit, the
    ''' required-field Enabled and Text settings and the display format, but no Display setting.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_RadioButtonList
        Inherits System.Web.UI.WebControls.RadioButtonList

        ''' <summary>
        ''' Group read by the getters and written by the validator setters.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Always returns "RadioButtonList". It is editable in the grid, but the setter is empty.
        ''' </summary>
        <System.ComponentModel.Category("[Application generation]"), _
                 System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
                 System.ComponentModel.Description("The type of control to display."), _
                 System.ComponentModel.DefaultValue("RadioButtonList"), _
                 System.ComponentModel.DisplayName("Control type")> _
        Public Property ControlType() As Object
            Get
                Return "RadioButtonList"
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property


        ''' <summary>
        ''' Role text from comp; the setter keeps nothing.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("A semi-colon (';') separated list of permitted security role names."), _
            DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Always reads as "".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
            DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

         ''' <summary>
         ''' Placeholder "&lt;Please Select&gt;" when either name is empty or Nothing; otherwise
         ''' TableNamingManager's display text for the table and field.
         ''' </summary>
         <CategoryAttribute("[Application generation]"), _
          Description("The database field to be displayed."), _
          DisplayName("Database field"), _
           System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property TableField() As Object
            Get
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Item limit kept in this object. It starts as "", unlike its "Default" DefaultValue.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
         DefaultValue("Default"), DisplayName("Maximum generated items"), _
         Description("The maximum number of database query values automatically populated in the control.")> _
        Public Property MaxGeneratedItems() As String = ""

        ''' <summary>
        ''' Key is comp.Name plus "RequiredFieldValidator:Enabled", for example
        ''' "rblGenderRequiredFieldValidator:Enabled". Get and set use the same key.
        ''' </summary>
        <CategoryAttribute("[Validator]"), _
        Description("Indicates that the field is required and an application user must provide a value for the field."), _
        SpecialNaming(), _
        DisplayName("Required"), System.ComponentModel.TypeConverter(GetType(System.ComponentModel.BooleanConverter))> _
        Public Property RequiredValidator() As Object
            Get
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Enabled", True, "")
            End Get
            Set(ByVal Value As Object)
                ' CStr stores a Boolean from the converter as "True" or "False".
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Enabled", CStr(Value))
            End Set
        End Property

        ''' <summary>
        ''' Same key scheme with ":Text". The string is written unchanged.
        ''' </summary>
        <CategoryAttribute("[Validator]"), _
        Description("Message displayed on the web page when an incorrect value is entered."), _
        SpecialNaming(), _
        DisplayName("Text")> _
        Public Property RequiredText() As String
            Get
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Text", True, "")
            End Get
            Set(ByVal Value As String)
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Text", Value)
            End Set
        End Property

         ''' <summary>
         ''' Format text from PropertyGridUtils.GetDisplayFormatString(comp); assignments are
         ''' dropped.
         ''' </summary>
         <CategoryAttribute("[Formatting]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("The display format of the data displayed in the control."), _
            DisplayName("Display format")> _
        Public Property DataFormat() As Object
            Get
                Return PropertyGridUtils.GetDisplayFormatString(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Descriptor for an HTML block. It inherits no web control, so only the properties declared
    ''' here are exposed, and its control type reads "HTML".
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Html
        ''' <summary>
        ''' Group read by Security.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Constant "HTML", equal to the DefaultValue.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            DefaultValue("HTML"), DisplayName("Control type"), _
            Description("The type of control to display.")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "HTML"
            End Get
        End Property


        ''' <summary>
        ''' Role text recomputed from comp; the setter stores nothing.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("A semi-colon (';') separated list of permitted security role names."), _
            DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Reads as "" regardless of assignment.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
           DisplayName("Custom properties"), _
            Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Text kept in this object under the Appearance category; starts empty.
        ''' </summary>
        <CategoryAttribute("Appearance"), _
         DisplayName("Text"), _
        Description("The text to display.")> _
       Public Property Text() As String = ""

        ''' <summary>
        ''' True/False choice from BooleanConverter. The backing value starts as "" rather than a
        ''' Boolean.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
               TypeConverter(GetType(System.ComponentModel.BooleanConverter)), _
        Description("Specifies whether to HTML encode white space, limiting word-wrapping."), _
        DisplayName("HTML encode white space")> _
        Public Property HtmlEncodeWhiteSpace() As Object = ""
    End Class

#End Region
End Namespace
