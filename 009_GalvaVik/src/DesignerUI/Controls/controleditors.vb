' Builds property-grid objects for rich text editors, a workflow panel, and selection check boxes
' and drop-down lists. Each object is built around a ComponentAttributeGroup that is passed to its
' constructor and kept for the object's lifetime. The System.ComponentModel attributes on the
' properties give the grid each entry's category, caption, help text and default, plus, where
' named, the PropertyUITypeEditor or a type converter. A getter returns one of three things: a
' fixed control-type string, display text computed from the stored group through PropertyGridUtils
' or TableNamingManager on every read, or a value held in a private field. Nothing in these
' classes writes back to the group, so values kept in fields last only as long as the object.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
Imports System.Web.UI

Namespace DesignerUI.Controls
    ''' <summary>
    ''' Grid object for an FCKeditor field, combining values derived from the group with three
    ''' editor settings held locally.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class FCKEditor

        ''' <summary>
        ''' The group supplies the security text, editor type and table/field names that several
        ''' getters read afresh on each call.
        ''' </summary>
        Dim comp As ComponentAttributeGroup
        ''' <summary>
        ''' Local settings start as empty strings, not the "Default" text named by their
        ''' DefaultValue attributes.
        ''' </summary>
        Private _RichTextEditorShowToolbar As String = ""
        Private _RichTextEditorHeight As String = ""
        Private _RichTextEditorWidth As String = ""

        ''' <summary>
        ''' The group must be non-null, because the Security, RichTextEditorType and TableField
        ''' getters dereference it without a check.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' The Control type entry is a fixed value for this class, and the grid routes edits
        ''' through PropertyUITypeEditor.
        ''' </summary>
        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The type of control to display."), _
         DisplayName("Control type"), _
         DefaultValue("TextBox")> _
        Public Property ControlType() As Object
            Get
                ' The same literal as the DefaultValue attribute, so the grid shows this entry as
                ' unmodified.
                Return "TextBox"
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Security text is never cached, so a change made to the group elsewhere shows on the next
        ''' repaint of the grid.
        ''' </summary>
        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security")> _
        Public Property Security() As Object
            Get
                ' PropertyGridUtils builds the role text straight from the group.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
         DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                ' An empty string is always returned, whatever the PropertyUITypeEditor does with
                ' the entry.
                Return ""
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The type of editor."), DisplayName("Editor type"), DefaultValue("Default")> _
        Public Property RichTextEditorType() As Object
            Get
                ' Reads the "RichTextEditorType" entry from the group, with "Default" as the
                ' fallback text, which matches the DefaultValue attribute.
                Return comp.GetPropertyString("RichTextEditorType", True, "Default")
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The database field to be displayed."), DisplayName("Database field")> _
        Public Property TableField() As Object
            Get
                ' Both names must be set before any lookup is tried. For example, a table "Orders"
                ' with an empty field name shows "<Please Select>" instead of calling
                ' TableNamingManager. A name that is Nothing also compares equal to "" under VB
                ' string rules.
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    ' TableNamingManager turns the raw table and field names into the text the
                    ' grid shows.
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Typed as String, so it can hold the "Default" text from DefaultValue as well as the
        ''' values that AdvanceBooleanConverter supplies to the grid.
        ''' </summary>
        <Category("[FCKeditor]"), _
         Description("Specifies whether editor’s menu toolbar should be shown when the page is opened for editing."), _
         DisplayName("Display tool bar"), DefaultValue("Default"), _
         TypeConverter(GetType(AdvanceBooleanConverter))> _
        Public Property RichTextEditorShowToolbar() As String
            Get
                Return _RichTextEditorShowToolbar
            End Get
            Set(ByVal Value As String)
                ' The value is stored as given, with no check against the converter's choices.
                _RichTextEditorShowToolbar = Value
            End Set
        End Property

        ''' <summary>
        ''' Although the help text says pixels, the value is held as free text, so "Default" or an
        ''' empty string are both accepted as they are.
        ''' </summary>
        <Category("[FCKeditor]"), _
         Description("The height of the editor control window, in pixels."), _
         DisplayName("Editor height"), DefaultValue("Default")> _
        Public Property RichTextEditorHeight() As String
            Get
                Return _RichTextEditorHeight
            End Get
            Set(ByVal Value As String)
                _RichTextEditorHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored the same way as the height: free text in a field local to this object.
        ''' </summary>
        <Category("[FCKeditor]"), _
         Description("The width of the editor control window, in pixels."), _
         DisplayName("Editor width"), DefaultValue("Default")> _
        Public Property RichTextEditorWidth() As String
            Get
                Return _RichTextEditorWidth
            End Get
            Set(ByVal Value As String)
                _RichTextEditorWidth = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Grid object for an AJAX HTML editor field. It inherits AjaxControlToolkit's Editor, so the
    ''' grid also lists that control's own public browsable properties next to the ones declared
    ''' here.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class HTMLEditor
        Inherits AjaxControlToolkit.HTMLEditor.Editor

        ''' <summary>
        ''' Kept in a field so the derived getters below can read the group.
        ''' </summary>
        Dim comp As ComponentAttributeGroup

        ''' <summary>
        ''' The parameter is spelled Comp and the field comp; VB is case-insensitive, so Me.comp is
        ''' needed to tell the field from the parameter.
        ''' </summary>
        Public Sub New(ByVal Comp As ComponentAttributeGroup)
            Me.comp = Comp
        End Sub

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The type of control to display."), _
         DisplayName("Control type"), _
         DefaultValue("TextBox")> _
        Public Property ControlType() As Object
            Get
                ' Fixed control type that matches DefaultValue, as in the other editor classes.
                Return "TextBox"
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security")> _
        Public Property Security() As Object
            Get
                ' Role text is rebuilt from the group on every read.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Same always-empty getter as the other classes, although the help text here differs.
        ''' </summary>
        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Add customer properties for the charts."), _
         DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
             Description("The type of editor."), _
             DisplayName("Editor type"), DefaultValue("Default")> _
        Public Property RichTextEditorType() As Object
            Get
                ' Same lookup and "Default" fallback as in FCKEditor, so both classes report the
                ' same editor type for the same group.
                Return comp.GetPropertyString("RichTextEditorType", True, "Default")
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
            Description("The database field to be displayed."), DisplayName("Database field")> _
        Public Property TableField() As Object
            Get
                ' Unlike the other classes, names are trimmed first, so whitespace-only names
                ' count as unset. For example, a TableName of "  " gives "<Please Select>" here,
                ' while FCKEditor would pass it on to GetFieldDisplayText.
                If (Trim(comp.TableName) = "") OrElse (Trim(comp.FieldName) = "") Then
                    Return "<Please Select>"
                Else
                    ' The untrimmed names are passed on, so any surrounding spaces reach
                    ' TableNamingManager unchanged.
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value As Object)

            End Set
        End Property
    End Class

    ''' <summary>
    ''' Grid object for a Cute Editor field. It has the same derived entries as FCKEditor, plus
    ''' height and width but no toolbar setting.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class CuteEditor

        Dim comp As ComponentAttributeGroup
        ''' <summary>
        ''' Height and width start empty and are kept only in this object.
        ''' </summary>
        Private _RichTextEditorHeight As String = ""
        Private _RichTextEditorWidth As String = ""

        ''' <summary>
        ''' Stores the group that the derived getters depend on; it must not be Nothing for those
        ''' getters to work.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The type of control to display."), _
         DisplayName("Control type"), _
         DefaultValue("TextBox")> _
        Public Property ControlType() As Object
            Get
                ' Constant control type, equal to its DefaultValue.
                Return "TextBox"
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security")> _
        Public Property Security() As Object
            Get
                ' Computed from the group on each read, never stored.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
         DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                ' An empty string is always returned for the custom properties entry.
                Return ""
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The type of editor."), DisplayName("Editor type"), DefaultValue("Default")> _
        Public Property RichTextEditorType() As Object
            Get
                ' Falls back to "Default" when the group gives no editor type.
                Return comp.GetPropertyString("RichTextEditorType", True, "Default")
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The database field to be displayed."), DisplayName("Database field")> _
        Public Property TableField() As Object
            Get
                ' Plain comparison with no trimming, so only empty or Nothing names show the
                ' placeholder.
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    ' Display text comes from TableNamingManager, built from both names.
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Listed under the "[Cute Editor]" category, so it is grouped apart from the
        ''' application-generation entries.
        ''' </summary>
        <Category("[Cute Editor]"), _
         Description("The height of the editor control window, in pixels."), _
         DisplayName("Editor height"), DefaultValue("Default")> _
        Public Property RichTextEditorHeight() As String
            Get
                Return _RichTextEditorHeight
            End Get
            Set(ByVal Value As String)
                ' Accepts any text, including "Default" or an empty string.
                _RichTextEditorHeight = Value
            End Set
        End Property

        <Category("[Cute Editor]"), _
         Description("The width of the editor control window, in pixels."), _
         DisplayName("Editor width"), DefaultValue("Default")> _
        Public Property RichTextEditorWidth() As String
            Get
                ' Returns the last width set on this object, or "" if none was set.
                Return _RichTextEditorWidth
            End Get
            Set(ByVal Value As String)
                _RichTextEditorWidth = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Grid object for a CKeditor field, with the same shape as CuteEditor but listed under its own
    ''' grid category.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class CKEditor

        ''' <summary>
        ''' Group read by the Security, RichTextEditorType and TableField getters.
        ''' </summary>
        Dim comp As ComponentAttributeGroup
        ''' <summary>
        ''' Local height and width fields, initially empty.
        ''' </summary>
        Private _RichTextEditorHeight As String = ""
        Private _RichTextEditorWidth As String = ""

        ''' <summary>
        ''' Keeps the group for later reads; nothing is read from it here.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The type of control to display."), _
         DisplayName("Control type"), _
         DefaultValue("TextBox")> _
        Public Property ControlType() As Object
            Get
                ' Fixed "TextBox" type, as for the other rich text editors.
                Return "TextBox"
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security")> _
        Public Property Security() As Object
            Get
                ' Role text is derived from the group each time the grid asks.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
         DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                ' The custom properties entry is always empty.
                Return ""
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Same attributes as in the other editor classes, only written in a different order, which
        ''' does not change grid behaviour.
        ''' </summary>
        <Category("[Application generation]"), _
         DefaultValue("Default"), Description("The type of editor."), DisplayName("Editor type"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property RichTextEditorType() As Object
            Get
                ' Reads "RichTextEditorType" with "Default" as the fallback.
                Return comp.GetPropertyString("RichTextEditorType", True, "Default")
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         Description("The database field to be displayed."), DisplayName("Database field")> _
        Public Property TableField() As Object
            Get
                ' An empty table or field name leads to the placeholder, without any lookup.
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                Else
                    ' Builds the display text from both names through TableNamingManager.
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Grouped under "[CKeditor]" in the grid, apart from the generation entries.
        ''' </summary>
        <Category("[CKeditor]"), _
         Description("The height of the editor control window, in pixels."), _
         DisplayName("Editor height"), DefaultValue("Default")> _
        Public Property RichTextEditorHeight() As String
            Get
                Return _RichTextEditorHeight
            End Get
            Set(ByVal Value As String)
                ' Stored unchecked, just as entered.
                _RichTextEditorHeight = Value
            End Set
        End Property
        ''' <summary>
        ''' The width is free text, stored like the height.
        ''' </summary>
        <Category("[CKeditor]"), _
         Description("The width of the editor control window, in pixels."), _
         DisplayName("Editor width"), DefaultValue("Default")> _
        Public Property RichTextEditorWidth() As String
            Get
                Return _RichTextEditorWidth
            End Get
            Set(ByVal Value As String)
                _RichTextEditorWidth = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Grid object for a workflow panel. It mixes a read-only type and table, derived security
    ''' text, and several settings kept in fields.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Workflow

        Dim comp As ComponentAttributeGroup
        ''' <summary>
        ''' Typed as Object and starting as "", while DefaultValue and BooleanConverter refer to
        ''' "False".
        ''' </summary>
        Private _HideDataUntilSearched As Object = ""
        ''' <summary>
        ''' Holds the value shown and edited as "(ID)".
        ''' </summary>
        Private _Name As String = ""
        ''' <summary>
        ''' Button ID text for the Enter key entry, initially empty.
        ''' </summary>
        Private _EnterKeyCaptureToButton As String = ""
        ''' <summary>
        ''' Initially empty. The help text describes it as a primary key parameter name, not a full
        ''' address.
        ''' </summary>
        Private _URL As String = ""

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Read-only, so the grid shows the type without letting it be edited.
        ''' </summary>
        <Category("[Application generation]"), _
         Description("The type of control to display."), DefaultValue("Workflow"), DisplayName("Control type")> _
        Public ReadOnly Property ControlType() As Object
            Get
                ' Matches DefaultValue("Workflow").
                Return "Workflow"
            End Get
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security")> _
        Public Property Security() As Object
            Get
                ' Security text built from the group on each read.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
         DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                ' Always returns an empty string.
                Return ""
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Read-only entry showing which table feeds the panel.
        ''' </summary>
        <Category("[Application generation]"), _
         Description("Data Source Table"), _
         DisplayName("Data source table")> _
        Public ReadOnly Property Table() As Object
            Get
                ' Two steps: the group's TableName is first turned into a unique name, and that
                ' unique name is then turned into database-and-table display text.
                Return TableNamingManager.GetDatabaseAndTableDisplayText(TableNamingManager.GetTableUniqueName(comp.TableName))
            End Get
        End Property

        ''' <summary>
        ''' BooleanConverter lets the grid offer True/False choices, while the backing field is an
        ''' Object holding whatever was last assigned.
        ''' </summary>
        <Category("[Application generation]"), _
         DisplayName("Hide until searched"), _
         Description("Controls whether the table’s data grid is initially displayed when the panel is rendered on the screen."), _
         TypeConverter(GetType(BooleanConverter)), _
         DefaultValue("False")> _
        Public Property HideDataUntilSearched() As Object
            Get
                Return _HideDataUntilSearched
            End Get
            Set(ByVal value As Object)
                ' The assigned object is kept as it is, with no conversion to Boolean.
                _HideDataUntilSearched = value
            End Set
        End Property

        ''' <summary>
        ''' The grid shows a fixed placeholder, not an actual query; edits go through
        ''' PropertyUITypeEditor.
        ''' </summary>
        <Category("[Application generation]"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), _
         DisplayName("SQL query"), _
         Description("The SQL query used to generate the panel’s displayed results.")> _
        Public Property WhereClause As Object
            Get
                ' A constant text, whatever the group holds.
                Return "SELECT ..."
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Has no Category, so the grid lists it in its default group; the parentheses in "(ID)"
        ''' sort it ahead of letter-named entries when sorting is alphabetical.
        ''' </summary>
        <DisplayName("(ID)"), _
         Description("Programmatic name of the control.")> _
        Public Property ID() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                ' Any name is accepted, with no check for uniqueness or valid characters.
                _Name = value
            End Set
        End Property

        ''' <summary>
        ''' A button ID held as plain text and not checked against any existing control.
        ''' </summary>
        <Category("[Application generation]"), _
         DisplayName("Enter key button ID"), _
         Description("ID of the button to execute when the ‘Enter’ key is pressed.")> _
        Public Property EnterKeyCaptureToButton() As String
            Get
                Return _EnterKeyCaptureToButton
            End Get
            Set(ByVal value As String)
                ' Stored as given, including an empty string.
                _EnterKeyCaptureToButton = value
            End Set
        End Property

        ''' <summary>
        ''' Name of the URL parameter, held locally as text.
        ''' </summary>
        <Category("[Application generation]"), _
         DisplayName("URL"), _
         Description("The name of the primary key parameter passed in the URL and used to fetch a record for display.")> _
        Public Property URL() As String
            Get
                Return _URL
            End Get
            Set(ByVal value As String)
                ' Kept as typed, with no checks on format.
                _URL = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Grid object for a per-row selection check box. It inherits the ASP.NET CheckBox, so that
    ''' control's public properties show in the grid as well.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class RowSelection
        Inherits System.Web.UI.WebControls.CheckBox

        ''' <summary>
        ''' Private here, unlike the Dim fields of the editor classes, although the access level is
        ''' the same.
        ''' </summary>
        Private comp As ComponentAttributeGroup
        ''' <summary>
        ''' Click script, empty until set, while DefaultValue names "moveToThisTableRow(this);".
        ''' </summary>
        Private _OnClick As String = ""

        ''' <summary>
        ''' Stores the group for the Security getter.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Read-only type, fixed at "CheckBox".
        ''' </summary>
        <DefaultValue("CheckBox"), Category("[Application generation]"), DisplayName("Control type"), Description("The type of control to display.")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "CheckBox"
            End Get
        End Property

        ''' <summary>
        ''' Uses PropertyUITypeEditor for edits; the shown value is always derived from the group.
        ''' </summary>
        <Category("[Application generation]"), _
         Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security"), _
         EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property Security() As Object
            Get
                ' Role text is recomputed from the group.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)

            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
         DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                ' An empty string for the custom properties entry.
                Return ""
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Listed under "[Events]"; the value is a JavaScript snippet held as text.
        ''' </summary>
        <Category("[Events]"), _
         DefaultValue("moveToThisTableRow(this);"), Description("JavaScript executed when the control is clicked or selected."), _
         DisplayName("OnClick")> _
        Public Property OnClick() As String
            Get
                Return _OnClick
            End Get
            Set(ByVal Value As String)
                ' Any script text is kept as it is, with no parsing or checks.
                _OnClick = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Grid object for a selection check box. Unlike RowSelection, its control type has a setter
    ''' and the class has no click script.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Selection_CheckBox
        Inherits System.Web.UI.WebControls.CheckBox

        ''' <summary>
        ''' Group read only by the Security getter.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        ''' <summary>
        ''' Keeps the group for later security lookups.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("The type of control to display."), DefaultValue("CheckBox"), DisplayName("Control type")> _
        Public Property ControlType() As Object
            Get
                ' Always returns "CheckBox", the same as DefaultValue.
                Return "CheckBox"
            End Get
            Set(ByVal Val As Object)
            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("A semi-colon (';') separated list of permitted security role names."), DisplayName("Security")> _
        Public Property Security() As Object
            Get
                ' Security text comes from the group on each read.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Val As Object)
            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                ' The custom properties entry is always empty.
                Return ""
            End Get
            Set(ByVal Val As Object)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Grid object for a selection drop-down list that inherits the ASP.NET DropDownList, so the
    ''' grid lists that control's properties too.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class Selection_DropDownList
        Inherits System.Web.UI.WebControls.DropDownList

        ''' <summary>
        ''' Group used for security text only.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        ''' <summary>
        ''' Saves the group for the Security getter.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("The type of control to display."), DefaultValue("DropDownList"), DisplayName("Control type")> _
        Public Property ControlType() As Object
            Get
                ' Fixed "DropDownList" type, the same as its DefaultValue.
                Return "DropDownList"
            End Get
            Set(ByVal Val As Object)
            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("A semi-colon (';') separated list of permitted security role names."), DisplayName("Security")> _
        Public Property Security() As Object
            Get
                ' Role text is built from the group whenever the grid reads it.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Val As Object)
            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                ' An empty string is always returned.
                Return ""
            End Get
            Set(ByVal Val As Object)
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Grid object for a check box that toggles all rows, built like RowSelection but with its own
    ''' default click script.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class ToggleAll
        Inherits System.Web.UI.WebControls.CheckBox

        Private comp As ComponentAttributeGroup
        ''' <summary>
        ''' Starts empty, while DefaultValue names "toggleAllCheckboxes(this);".
        ''' </summary>
        Private _OnClick As String = ""

        ''' <summary>
        ''' Stores the group for security lookups.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Read-only type that cannot be changed from the grid.
        ''' </summary>
        <DefaultValue("CheckBox"), Category("[Application generation]"), Description("The type of control to display."), DisplayName("Control type")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "CheckBox"
            End Get
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("A semi-colon (';') separated list of permitted security role names."), DisplayName("Security")> _
        Public Property Security() As Object
            Get
                ' Derived from the group each time it is read.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Val As Object)
            End Set
        End Property

        <Category("[Application generation]"), EditorAttribute(GetType(PropertyUITypeEditor), GetType(UITypeEditor)), Description("Additional user-defined properties passed through to the generated ASP.NET controls."), DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                ' Custom properties are always reported as empty.
                Return ""
            End Get
            Set(ByVal Val As Object)
            End Set
        End Property

        ''' <summary>
        ''' A JavaScript snippet listed under "[Events]" and held as text.
        ''' </summary>
        <Category("[Events]"), _
         DefaultValue("toggleAllCheckboxes(this);"), Description("JavaScript executed when the control is clicked or selected."), _
         DisplayName("OnClick")> _
        Public Property OnClick() As String
            Get
                Return _OnClick
            End Get
            Set(ByVal Value As String)
                ' Stores the script text with no checks.
                _OnClick = Value
            End Set
        End Property

    End Class

End Namespace
