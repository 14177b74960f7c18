' Supplies the designer's property-grid rows for a drop-down filter control, along with two string
' converters that turn text properties into fixed pick lists. FieldFilter_DropDownList keeps the
' ComponentAttributeGroup it is given and recomputes its control type, security and field rows
' from that group on every read. Its remaining rows are plain strings held on the instance. A
' converter takes effect when a TypeConverter attribute names it. The grid asks it for values each
' time the list opens, so the date-selector choices always reflect the block editor's current
' device size.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main
Imports System.ComponentModel

Namespace DesignerUI.Controls

    ''' <summary>
    ''' Offers the date-selector styles as a closed list whose contents depend on the target device
    ''' size.
    ''' </summary>
    Public Class DateSelectorTypeConverter
        Inherits StringConverter

        ''' <summary>
        ''' Returning True makes the grid show a drop-down of standard values for the property.
        ''' </summary>
        Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' True makes the list exclusive, so the grid accepts only one of the listed strings and no
        ''' free text.
        ''' </summary>
        Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' Reads the block editor's device size on the current design page at call time. Medium
            ' and Small get three choices without "AutomaticPopUp", and every other size gets all
            ' four. For example, switching the editor to Small and reopening the list drops that
            ' entry. MainForm.Instance and its current page must both be set, or this call fails.
            If MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize = Constants.DeviceSizeEnum.Medium _
             OrElse MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize = Constants.DeviceSizeEnum.Small Then
                Return New TypeConverter.StandardValuesCollection(New String() {"Default", "CalendarWithButton", "None"})
            Else
                Return New TypeConverter.StandardValuesCollection(New String() {"Default", "AutomaticPopUp", "CalendarWithButton", "None"})
            End If
        End Function
    End Class

    Public Class FontTypeConverter
        Inherits StringConverter

        Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            Dim arrFont As New List(Of String)
            Dim fontStyle As FontFamily
            ' FontFamily.Families lists the font families installed on the machine. Each Name is
            ' added in the order returned, and the list is rebuilt every time the grid asks.
            For Each fontStyle In FontFamily.Families
                'Extract font name and add it to the list
                arrFont.Add(fontStyle.Name)
            Next
            Return New TypeConverter.StandardValuesCollection(arrFont.ToArray)
        End Function
    End Class

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class FieldFilter_DropDownList
        Inherits System.Web.UI.WebControls.DropDownList

        ''' <summary>
        ''' Attribute group of the component being designed, set once by the constructor. Every
        ''' derived row dereferences it, so it must not be Nothing when the grid reads those rows.
        ''' </summary>
        Dim comp As ComponentAttributeGroup

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' The getter always returns "DropDownList" and the setter discards whatever it is given,
        ''' so assigning this property changes nothing.
        ''' </summary>
        <DisplayName("Control type"), _
         DefaultValue("DropDownList"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("The type of control to display.")> _
        Public Property ControlType()
            Get
                Return "DropDownList"
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' The text is rebuilt from comp by PropertyGridUtils.GetSecurityText on every read, and
        ''' assigned values are dropped.
        ''' </summary>
        <DisplayName("Security"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("A semi-colon (';') separated list of permitted security role names.")> _
        Public Property Security()
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Always shows empty text, and the setter ignores any assigned value.
        ''' </summary>
        <DisplayName("Custom properties"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        Public Property CustomAttributes()
            Get
                Return ""
            End Get
            Set(ByVal value)
            End Set
        End Property

        <DisplayName("Field to filter"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("The database field to filter.")> _
        Public Property TableField()
            Get
                ' If either name is empty, the row shows the "<Please Select>" placeholder. For
                ' example, TableName "Orders" with an empty FieldName still gives the placeholder.
                ' Only when both are set is the display text built by TableNamingManager.
                If (comp.TableName = "" OrElse comp.FieldName = "") Then
                    Return "<Please Select>"
                Else
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Kept as the text "500" and neither parsed nor range-checked here, so any reader of
        ''' MaxGeneratedItems has to convert it.
        ''' </summary>
        Dim _MaxGeneratedItems As String = "500"
        <DisplayName("Maximum generated items"), DefaultValue("500"), _
          Category("[Application generation]"), _
          Description("The maximum number of database query values automatically populated in the control.")> _
        Public Property MaxGeneratedItems() As String
            Get
                Return _MaxGeneratedItems
            End Get
            Set(ByVal value As String)
                _MaxGeneratedItems = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at "=", which matches its DefaultValue, so the grid treats it as unchanged until
        ''' another operator is chosen from FilterOperatorConverter.
        ''' </summary>
        Dim _FilterOperator As String = "="
        <DisplayName("Filter operator"), DefaultValue("="), _
          TypeConverter(GetType(FilterOperatorConverter)), _
          Category("[Application generation]"), _
          Description("The filtering operation to apply.")> _
        Public Property FilterOperator() As String
            Get
                Return _FilterOperator
            End Get
            Set(ByVal value As String)
                _FilterOperator = value
            End Set
        End Property

        ''' <summary>
        ''' Empty until a button ID is entered; the setter stores the text exactly as given.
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

    End Class
End Namespace
