' Defines property-grid wrapper objects, one per kind of designer control, each built around a
' ComponentAttributeGroup passed to its constructor. Attributes on each property set its grid
' label, category, help text, default marker, editor or type converter, so the grid can show and
' edit values with no further code. Storage takes three forms. Security and the TextBox validator
' settings go through the component group. ControlType, CustomAttributes and the SQL query return
' fixed values and ignore assignments. The remaining properties keep their value only in a private
' field of the wrapper.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports GalvaVik.Designer.Cdf
Imports System.Web.UI.WebControls
Imports AjaxControlToolkit

Namespace DesignerUI.Controls

''' <summary>
''' Grid view of a table control. comp supplies the security text and the data source table name.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Table
    Private comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub
    ''' <summary>
    ''' Read-only and constant, so the grid shows the control kind but cannot change it. A
    ''' DefaultValue equal to the returned text keeps it drawn as unmodified.
    ''' </summary>
    <DefaultValue("Table"), Category("[Application generation]"), _
DisplayName("Control type"), Description("The type of control to display.")> Public ReadOnly Property ControlType() As Object
        Get
            Return "Table"
        End Get
    End Property

    ''' <summary>
    ''' Reads the role list from comp through PropertyGridUtils each time the grid asks for it. The
    ''' empty setter means a value typed into the grid is not stored here, and the Editor attribute
    ''' attaches PropertyUITypeEditor as the editing UI.
    ''' </summary>
    <Category("[Application generation]"), _
    DisplayName("Security"), Description("A semi-colon (';') separated list of permitted security role names."), _
    Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property Security() As Object
        Get
            Return PropertyGridUtils.GetSecurityText(comp)
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Always reads as an empty string and drops assignments. The attached editor is the only
    ''' editing route the grid offers.
    ''' </summary>
    <Category("[Application generation]"), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
    DisplayName("Custom properties"), _
    Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property CustomAttributes() As Object
        Get
            Return ""
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    ''' <summary>
    ''' Read-only. Turns comp.TableName into a unique table name and then into the
    ''' database-and-table text shown in the grid, both through TableNamingManager.
    ''' </summary>
    <DisplayName("Data source table"), Category("[Application generation]"), Description("Data Source Table")> Public ReadOnly Property bb() As Object
        Get
            Return GalvaVik.Designer.TableNamingManager.GetDatabaseAndTableDisplayText(GalvaVik.Designer.TableNamingManager.GetTableUniqueName(comp.TableName))
        End Get
    End Property

    ''' <summary>
    ''' Held as Object starting at "". Int32Converter turns text typed in the grid into an Int32
    ''' before it reaches the setter, and the value lives only in this wrapper.
    ''' </summary>
    Dim _PageSize As Object = ""
    <DefaultValue("10"), _
     DisplayName("Number of rows"), _
     Description("The default number of rows to display within the table at one time."), _
     Category("[Application generation]"), TypeConverter(GetType(Int32Converter))> _
     Public Property PageSize() As Object
        Get
            Return _PageSize
        End Get
        Set(ByVal value As Object)
            _PageSize = value
        End Set
    End Property

    ''' <summary>
    ''' BooleanConverter gives the grid a True/False choice, and the value stays in this wrapper.
    ''' </summary>
    Dim _HideDataUntilSearched As Object = ""
    <TypeConverter(GetType(BooleanConverter)), Category("[Application generation]"), DefaultValue("False")> <DisplayName("Hide until searched")> <Description("Controls whether the table’s data grid is initially displayed when the panel is rendered on the screen.")> Public Property HideDataUntilSearched() As Object
        Get
            Return _HideDataUntilSearched
        End Get
        Set(ByVal value As Object)
            _HideDataUntilSearched = value
        End Set
    End Property

    Dim _InitialRowDisplayStyle As Object = ""
    ''' <summary>
    ''' InitialRowDisplayStyleConverter supplies the grid's choices and conversions, and the value
    ''' stays in this wrapper.
    ''' </summary>
    <TypeConverter(GetType(GalvaVik.DesignerUI.Controls.InitialRowDisplayStyleConverter)), Category("[Application generation]"), DefaultValue("FirstRowExpanded")> <DisplayName("Initial row display style")> <Description("Specifies how to display table rows when a table panel is first displayed.")> Public Property InitialRowDisplayStyle() As Object
        Get
            Return _InitialRowDisplayStyle
        End Get
        Set(ByVal value As Object)
            _InitialRowDisplayStyle = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns constant text and the setter drops assignments, leaving the attached
    ''' editor as the only way to work with this value in the grid.
    ''' </summary>
    <Category("[Application generation]"), _
     Editor(GetType(GalvaVik.DesignerUI.Controls.PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
     Description("The SQL query used to generate the panel’s displayed results."), _
     DisplayName("SQL query")> _
     Public Property WhereClause() As Object
        Get
            Return "SELECT ..."
        End Get
        Set(ByVal value As Object)
        End Set
    End Property


    ''' <summary>
    ''' Shown in the grid as "(ID)" and kept only in this wrapper.
    ''' </summary>
    Dim _Name As String = ""
    <DisplayName("(ID)"), Description("Programmatic name of the control.")> Public Property ID() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

End Class

''' <summary>
''' Derives from the toolkit tab panel and adds grid-facing members. comp feeds the security text.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class TabPanel
    Inherits AjaxControlToolkit.TabPanel

    Private comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub
    <DisplayName("Control type"), DefaultValue("TabPanel"), _
     Category("[Application generation]"), _
     Description("The type of control to display.")> Public ReadOnly Property ControlType() As Object
        Get
            Return "TabPanel"
        End Get
    End Property

    <DisplayName("Security"), Category("[Application generation]"), Description("A semi-colon (';') separated list of permitted security role names."), Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property Security() As Object
        Get
            Return PropertyGridUtils.GetSecurityText(comp)
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    <DisplayName("Custom properties"), Category("[Application generation]"), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
     Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property CustomAttributes() As Object
        Get
            Return ""
        End Get
        Set(ByVal value As Object)
        End Set
    End Property


    Dim _Text As String = ""
    ''' <summary>
    ''' Overloads hides the inherited Text with a property of the same signature. A value set
    ''' through this type goes into _Text and is not passed to the base control's Text.
    ''' </summary>
    <Description("The panel’s title displayed in the tab."), DisplayName("Title"), Category("[Application generation]")> Public Overloads Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

End Class

''' <summary>
''' Grid view of a static text control. Its bc property carries the text, listed under Appearance
''' with the label "Text".
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Text
    Private comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub
    <DisplayName("Control type"), DefaultValue("Text"), _
     Description("The type of control to display."), Category("[Application generation]")> Public ReadOnly Property ControlType() As Object
        Get
            Return "Text"
        End Get
    End Property

    <DisplayName("Security"), Category("[Application generation]"), Description("A semi-colon (';') separated list of permitted security role names."), _
     Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property Security() As Object
        Get
            Return PropertyGridUtils.GetSecurityText(comp)
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    <DisplayName("Custom properties"), Category("[Application generation]"), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
     Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property CustomAttributes() As Object
        Get
            Return ""
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    Dim _Text As String = ""
    <DisplayName("Text"), Category("Appearance"), _
     Description("The text to display.")> _
    Public Property bc() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property

    Dim _Name As String = ""
    <DisplayName("(ID)"), _
     Description("Programmatic name of the control.")> _
    Public Property ID() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

End Class

''' <summary>
''' Derives from the web TextBox and adds validator settings that are stored in comp rather than in
''' the wrapper.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class TextBox
    Inherits System.Web.UI.WebControls.TextBox
    Private comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub
    <DisplayName("Control type"), DefaultValue("TextBox"), _
    Description("The type of control to display."), Category("[Application generation]")> Public ReadOnly Property ControlType() As Object
        Get
            Return "TextBox"
        End Get
    End Property

    <DisplayName("Security"), Category("[Application generation]"), Description("A semi-colon (';') separated list of permitted security role names."), _
     Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property Security() As Object
        Get
            Return PropertyGridUtils.GetSecurityText(comp)
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    <DisplayName("Custom properties"), Category("[Application generation]"), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
     Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property CustomAttributes() As Object
        Get
            Return ""
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

    ' Validators
    <SpecialNaming(), _
    DisplayName("Display"), Description("The display behavior for the validation control."), Category("[Validator]"), TypeConverter(GetType(RequiredValidatorDisplayConverter))> _
      Public Property RequiredDisplay() As Object
        Get
            ' Validator settings read comp entries keyed by the component name plus a suffix. For
            ' a component named "Name1", this one uses "Name1RequiredFieldValidator:Display".
            Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Display", True, "")
        End Get
        Set(ByVal value As Object)
            ' Writes go back to comp under the same key through
            ' PropertyGridUtils.UpdatePassthroughAttributes, so edits reach the component group
            ' rather than this wrapper.
            PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Display", value)
        End Set
    End Property

    <SpecialNaming(), _
     DisplayName("Required"), Description("Indicates that the field is required and an application user must provide a value for the field."), Category("[Validator]"), TypeConverter(GetType(System.ComponentModel.BooleanConverter))> _
    Public Property RequiredValidator() As Object
        Get
            ' Uses the same key scheme with ":Enabled". BooleanConverter offers True/False in the
            ' grid, while the value itself is read and written through comp.
            Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Enabled", True, "")
        End Get
        Set(ByVal value As Object)
            PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Enabled", value)
        End Set
    End Property

    <SpecialNaming(), _
    DisplayName("Text"), Description("Message displayed on the web page when an incorrect value is entered."), Category("[Validator]")> _
    Public Property RequiredText() As String
        Get
            ' Message text is kept under the ":Text" key of the same validator prefix.
            Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Text", True, "")
        End Get
        Set(ByVal value As String)
            PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Text", value)
        End Set
    End Property


End Class

''' <summary>
''' Grid view of an update panel, and the only wrapper here that checks for a Nothing component
''' group.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class UpdatePanel
    Private comp As ComponentAttributeGroup
    Public Sub New(ByVal comp As ComponentAttributeGroup)
        Me.comp = comp
    End Sub

    <Category("[Application generation]"), Description("The type of control to display."), DisplayName("Control type")> Public ReadOnly Property ControlType() As Object
        Get
            ' With no component group, the control type shows as an empty string instead of
            ' "UpdatePanel".
            If comp Is Nothing Then Return ""
            Return "UpdatePanel"
        End Get
    End Property

    ''' <summary>
    ''' Kept only in this wrapper, with BooleanConverter supplying the True/False choice.
    ''' </summary>
    Dim _SmoothPanelUpdate As Object = ""
    <TypeConverter(GetType(System.ComponentModel.BooleanConverter)), Category("[Application generation]"), DefaultValue("True")> <Description("Specifies whether to generate Ajax-based panel update code for Table and Record controls.")> <DisplayName("Smooth panel update")> Public Property SmoothPanelUpdate() As Object
        Get
            Return _SmoothPanelUpdate
        End Get
        Set(ByVal value As Object)
            _SmoothPanelUpdate = value
        End Set
    End Property


    ''' <summary>
    ''' Like the other wrappers, this reads as an empty string and ignores assignments, leaving
    ''' editing to PropertyUITypeEditor.
    ''' </summary>
    <DisplayName("Custom properties"), Category("[Application generation]"), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
     Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Property CustomAttributes() As Object
        Get
            Return ""
        End Get
        Set(ByVal value As Object)
        End Set
    End Property

End Class

End Namespace
