' Presents a text-box filter and its date variant in the property grid. Most rows read from the
' ComponentAttributeGroup kept by the constructor, as in the other filter controls.
' IgnoreTimeWhenFilteringDate also writes back to that group: toggling it switches the Type
' attribute between "FieldFilter" and "DateFilter", adds or removes a TimeString passthrough, and
' then refreshes the local TimeString from the group. Its getter rereads Type on every call, so
' the row always matches the group.
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer
Imports System.ComponentModel

Namespace DesignerUI.Controls

    ''' <summary>
    ''' Exposes exactly the same rows as FieldFilter_TextBox and adds nothing but its own
    ''' constructor.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class DateFilter_TextBox
        Inherits FieldFilter_TextBox

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            MyBase.New(comp)
        End Sub

    End Class

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class FieldFilter_TextBox
        Inherits System.Web.UI.WebControls.TextBox

        ''' <summary>
        ''' Attribute group read by the derived rows and modified by IgnoreTimeWhenFilteringDate; it
        ''' must be set before either is used.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' The getter is fixed at "TextBox", and the setter ignores its argument.
        ''' </summary>
        <DisplayName("Control type"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("The type of control to display.")> _
        Public Property ControlType()
            Get
                Return "TextBox"
            End Get
            Set(ByVal value)
            End Set
        End Property

        <DisplayName("Field to filter"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("The database field to filter.")> _
        Public Property TableField()
            Get
                ' Gives "<Please Select>" unless both the table and the field name are non-empty.
                If (comp.TableName = "" OrElse comp.FieldName = "") Then
                    Return "<Please Select>"
                Else
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value)
            End Set
        End Property

        <DisplayName("Security"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("A semi-colon (';') separated list of permitted security role names.")> _
        Public Property Security()
            Get
                ' Recomputed from comp on each read; assignments are dropped.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value)
            End Set
        End Property

        <DisplayName("Custom properties"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        Public Property CustomAttributes()
            Get
                ' Always empty text.
                Return ""
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Starts empty. Besides being shown in the grid, it decides which default time
        ''' IgnoreTimeWhenFilteringDate seeds.
        ''' </summary>
        Dim _FilterOperator As String = ""
        <DefaultValue("="), _
          Category("[Application generation]"), _
          DisplayName("Filter operator"), _
          Description("The filtering operation to apply."), _
          TypeConverter(GetType(FilterOperatorConverter))> _
        Public Property FilterOperator() As String
            Get
                Return _FilterOperator
            End Get
            Set(ByVal value As String)
                _FilterOperator = value
            End Set
        End Property

        <DisplayName("Ignore time when filtering dates"), _
         Category("[Application generation]"), _
         Description("Performs a less precise comparison match on date fields.")> _
        Public Property IgnoreTimeWhenFilteringDate() As Boolean
            Get
                ' True only when the Type attribute equals "DateFilter" exactly. A missing
                ' attribute falls back to "", which reads as False.
                Return (comp.GetAttribute("Type", "") = "DateFilter")
            End Get
            Set(ByVal value As Boolean)
                ' Assigning the current value returns early, so an existing TimeString is neither
                ' overwritten nor removed.
                If (value = IgnoreTimeWhenFilteringDate) Then
                    Exit Property
                End If
                ' Switching off sets Type back to "FieldFilter" and deletes the TimeString
                ' property from the group.
                If (Not value) Then
                    comp.CreateOrUpdateAttribute("Type", "FieldFilter")
                    comp.RemoveProperty("TimeString", True)
                Else
                    comp.CreateOrUpdateAttribute("Type", "DateFilter")
                    ' A default time is seeded only when the local TimeString is empty, which
                    ' keeps a time already entered. The upper-bound operators "<=" and "<" get end
                    ' of day, "23:59:59", so later times on the boundary date still fall inside
                    ' the bound. Any other operator, such as "=" or ">=", gets midnight,
                    ' "00:00:00". The stored value includes the surrounding quote characters.
                    If (Me.TimeString.ToString() = "") Then
                        If (Me.FilterOperator.ToString() = "<=" _
                         OrElse Me.FilterOperator.ToString() = "<") Then
                            comp.CreateOrUpdatePassthroughAttribute("TimeString", """23:59:59""")
                        Else
                            comp.CreateOrUpdatePassthroughAttribute("TimeString", """00:00:00""")
                        End If
                    End If
                End If
                ' Runs on both paths: after a removal it yields the "" default, and after seeding
                ' it picks up the newly stored time.
                TimeString = comp.GetPropertyString("TimeString", True, "")
            End Set
        End Property

        ''' <summary>
        ''' Button ID kept as entered; empty means none.
        ''' </summary>
        Dim _EnterKeyCaptureToButton As String = ""
        <DisplayName("Enter key button ID"), _
          Category("[Application generation]"), _
          Description("ID of the button to execute when the ‘Enter’ key is pressed.")> _
        Public Property EnterKeyCaptureToButton() As String
            Get
                Return _EnterKeyCaptureToButton
            End Get
            Set(ByVal value As String)
                _EnterKeyCaptureToButton = value
            End Set
        End Property


        ''' <summary>
        ''' Local copy of the filter time. The grid sets it directly, and the date toggle resyncs
        ''' it; a direct set is not written to comp by this class.
        ''' </summary>
        Dim _TimeString As String = ""
        <DisplayName("Time"), _
         Category("[Application generation]"), _
         Description("Time of day used when filtering.")> _
        Public Property TimeString() As String
            Get
                Return _TimeString
            End Get
            Set(ByVal value As String)
                _TimeString = value
            End Set
        End Property

    End Class

End Namespace
