' These classes write ASP.NET server-control markup for filter and selection inputs through the
' uiWriter inherited from ImlBaseComponent. Each one uses the same sequence. RenderPrimaryTag
' calls RenderPredecessor, which adds the id and runat, copies passthrough attributes and opens a
' tag named after BaseClassType. It then calls RenderSuccessor, which closes a tag built from that
' same BaseClassType, so the type must not change between the two calls. The date filter also
' writes an optional image button and a calendar extender after its text box, chosen by the
' CalendarControl app option; the mobile option is used when the master layout's device size is
' Small. Properties set explicitly in cdfAttributes suppress the defaults generated here.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Web

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data

Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.PageBuilder

#End Region

Namespace Designer.CodeGenerator
#Region "ImlFieldValueFilter class"

''' <summary>
''' Generates a value filter whose control type comes from the FieldDisplayStyle attribute, rendered
''' as an empty element with nothing between its opening and closing tags.
''' </summary>
Class ImlFieldValueFilter
    Inherits ImlBaseComponent

    'control generator for ImlFieldValueFilter

#Region "Constructor"
    Friend Sub New()
        MyBase.New()
        ' DropDownList is only the starting value, because RenderPredecessor replaces it with
        ' FieldDisplayStyle whenever that lookup succeeds.
        Me.BaseClassType = "DropDownList"
    End Sub

#End Region

#Region "RenderPrimaryTag method"

    ''' <summary>
    ''' Opens and then closes the tag with no child content between them, so the filter gets no
    ''' child markup from here.
    ''' </summary>
    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor(Nothing)
        RenderSuccessor()
    End Sub

#End Region

#Region "RenderPredecessor method"

    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing,
                                           Optional ByVal generateRecordControl As Boolean = True)
        ' The current BaseClassType is passed as the lookup default, and any exception is
        ' swallowed, so a missing or unreadable FieldDisplayStyle keeps DropDownList.
        Try
            BaseClassType = cdfAttributes.GetAttribute("FieldDisplayStyle", BaseClassType)
        Catch ex As Exception
        End Try

        AddIdAndRunat(controlId)
        ' Passthrough filtering uses the inherited Exclusions member, not the parameter of this
        ' method.
        ProcessPrimaryTagPassthroughAttributes(Exclusions, Nothing)
        Dim htmlTagName As String = "asp:"
        ' QuickSelector is the only type placed under the BaseClasses: prefix. For example, a
        ' style of "QuickSelector" opens "BaseClasses:QuickSelector", while "ListBox" opens
        ' "asp:ListBox".
        If BaseClassType = "QuickSelector" Then
            htmlTagName = "BaseClasses:"
        End If
        uiWriter.RenderBeginTag(htmlTagName & BaseClassType, False)
    End Sub
#End Region

#Region "RenderSuccessor"

    ''' <summary>
    ''' Repeats the prefix choice made in RenderPredecessor so the closing tag matches the opening
    ''' one. This relies on BaseClassType being unchanged since that call.
    ''' </summary>
    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        Dim htmlTagName As String = "asp:"
        If BaseClassType = "QuickSelector" Then
            htmlTagName = "BaseClasses:"
            ' The quick selector page is created only for the QuickSelector type, and only when
            ' its element is closed.
            CreateQuickSelectorPage()
        End If
        uiWriter.WriteEndTag(htmlTagName & BaseClassType)

    End Sub
#End Region

#Region "RenderStandardDateSelectorLink method"

    ''' <summary>
    ''' Writes a self-closed Selectors:FvDsHyperLink that points back at this control through
    ''' ControlToUpdate. It supplies a default Text, and a Visible value copied from the control,
    ''' only where no link-specific property is set.
    ''' </summary>
    Private Sub RenderStandardDateSelectorLink()
        Dim dateSelectorLinkId As String = GetDateSelectorLinkId()
        AddIdAndRunat(dateSelectorLinkId)

        uiWriter.AddAttribute("ControlToUpdate", controlId, False)

        ' A property keyed by the link id, such as "Filter1FvDsHyperLink:Text", suppresses the
        ' generated default text.
        If (Not cdfAttributes.IsPropertyExists(dateSelectorLinkId & ":Text", True)) Then
            Dim text As String = GalvaVik.Designer.Globalization.G10NRoutines.GetLocalizedString("DS:Text", New Hashtable, True)
            ' Len of Nothing is 0 in Visual Basic, so both a missing translation and an empty one
            ' fall back to "select".
            If (Len(text) < 1) Then
                text = "select"
            End If
            uiWriter.AddAttribute("Text", text, True)
        End If

        If (Not cdfAttributes.IsPropertyExists(dateSelectorLinkId & ":Visible", True)) Then
            Dim visible As String = Nothing
            ' The control's plain Visible property is checked before the "<controlId>:Visible"
            ' form, so the plain one wins when both exist.
            If (cdfAttributes.IsPropertyExists("Visible", True)) Then
                visible = cdfAttributes.GetPropertyString("Visible", True, Nothing)
            ElseIf (cdfAttributes.IsPropertyExists(controlId & ":Visible", True)) Then
                visible = cdfAttributes.GetPropertyString(controlId & ":Visible", True, Nothing)
            End If
            If (Not IsNothing(visible)) Then
                ' The comparison ignores case. Only "false" emits Visible=False on the link;
                ' "true" and any other text add nothing, which leaves the link at its default
                ' visibility.
                Select Case StringUtils.InvariantLCase(visible)
                    Case "true"
                    Case "false"
                        uiWriter.AddAttribute("Visible", "False", False)
                End Select
            End If
        End If

        ProcessPassthroughAttributes(dateSelectorLinkId, Exclusions, Nothing)

        uiWriter.RenderBeginAndEndTags("Selectors:FvDsHyperLink", False)
    End Sub

    ''' <summary>
    ''' Returns False only when the effective CalendarControl option is "none" in any case; a
    ''' Nothing option or any other value gives True. For example, a web option of "Calendar with
    ''' button" on a Small master layout whose mobile option is "None" returns False.
    ''' </summary>
    Friend Overridable Function IsRendersWithDateSelectorLink() As Boolean
        Dim dateSelector As String = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl",
                                   "GeneralAppOptions/WebPageOptions/PageControls",
                                   Cdf.Constants.DeviceSizeEnum.Large))
        Dim masterlayout As String = InstanceDefinition.GetMasterLayout()    'form layout override
        Dim masterPageName As String = ""
        ' The mobile option replaces the web one only when the instance has its own MasterLayout
        ' attribute and that layout's device size is Small.
        If InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
            masterPageName = InstanceDefinition.GetSelfAttribute("MasterLayout", Nothing)
            masterPageName.Replace("/", "\")
            ' Strips the folder prefix before asking for the device size, so "../Master
            ' Pages/Phone.master" is looked up as "Phone.master".
            Dim relativeMasterLayoutName As String = masterPageName.Replace("../Master Pages/", "")
            Dim usedSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = PageUtils.GetMasterPageDeviceSize(relativeMasterLayoutName, False)
            If usedSize = Cdf.Constants.DeviceSizeEnum.Small Then
                dateSelector = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl",
                               "GeneralAppOptions/MobilePageOptions/PageControls",
                               Cdf.Constants.DeviceSizeEnum.Large))

            End If
        End If
        If (Not IsNothing(dateSelector)) Then
            Select Case StringUtils.InvariantLCase(dateSelector)
                Case "none"
                    Return False
                Case Else
                    Return True
            End Select
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' For a controlId of "Filter1" this gives "Filter1FvDsHyperLink".
    ''' </summary>
    Private Function GetDateSelectorLinkId() As String
        Return controlId & "FvDsHyperLink"
    End Function

#End Region

End Class
#End Region

#Region "ImlListBox class"


''' <summary>
''' Generates a list box filter. The tag type is fixed in RenderPredecessor rather than read from an
''' attribute.
''' </summary>
Class ImlListBox
    Inherits ImlBaseComponent

#Region "Constructor"
    Friend Sub New()
        MyBase.New()
        ' RenderPredecessor overwrites this with "ListBox" on every render, so the emitted tag is
        ' asp:ListBox.
        Me.BaseClassType = "DropDownList"
    End Sub

#End Region

#Region "RenderPrimaryTag method"

    ''' <summary>
    ''' Opens and then closes the tag with no child content between them.
    ''' </summary>
    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor(Nothing)
        RenderSuccessor()
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Renders a standard or ajax date selector
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------

#Region "RenderStandardDateSelectorLink method"

    ''' <summary>
    ''' Same link rendering as in ImlFieldValueFilter: the default text comes from "DS:Text" or
    ''' "select", and Visible=False is copied from the control's own Visible setting.
    ''' </summary>
    Private Sub RenderStandardDateSelectorLink()
        Dim dateSelectorLinkId As String = GetDateSelectorLinkId()
        AddIdAndRunat(dateSelectorLinkId)

        uiWriter.AddAttribute("ControlToUpdate", controlId, False)

        If (Not cdfAttributes.IsPropertyExists(dateSelectorLinkId & ":Text", True)) Then
            Dim text As String = GalvaVik.Designer.Globalization.G10NRoutines.GetLocalizedString("DS:Text", New Hashtable, True)
            If (Len(text) < 1) Then
                text = "select"
            End If
            uiWriter.AddAttribute("Text", text, True)
        End If

        If (Not cdfAttributes.IsPropertyExists(dateSelectorLinkId & ":Visible", True)) Then
            Dim visible As String = Nothing
            If (cdfAttributes.IsPropertyExists("Visible", True)) Then
                visible = cdfAttributes.GetPropertyString("Visible", True, Nothing)
            ElseIf (cdfAttributes.IsPropertyExists(controlId & ":Visible", True)) Then
                visible = cdfAttributes.GetPropertyString(controlId & ":Visible", True, Nothing)
            End If
            If (Not IsNothing(visible)) Then
                Select Case StringUtils.InvariantLCase(visible)
                    Case "true"
                    Case "false"
                        uiWriter.AddAttribute("Visible", "False", False)
                End Select
            End If
        End If

        ProcessPassthroughAttributes(dateSelectorLinkId, Exclusions, Nothing)

        uiWriter.RenderBeginAndEndTags("Selectors:FvDsHyperLink", False)
    End Sub

    ''' <summary>
    ''' Returns False only when the effective CalendarControl option, web or mobile by master layout
    ''' size, is "none".
    ''' </summary>
    Friend Overridable Function IsRendersWithDateSelectorLink() As Boolean
        Dim dateSelector As String = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl",
                                   "GeneralAppOptions/WebPageOptions/PageControls",
                                   Cdf.Constants.DeviceSizeEnum.Large))
        Dim masterlayout As String = InstanceDefinition.GetMasterLayout()    'form layout override
        Dim masterPageName As String = ""
        If InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
            masterPageName = InstanceDefinition.GetSelfAttribute("MasterLayout", Nothing)
            masterPageName.Replace("/", "\")
            Dim relativeMasterLayoutName As String = masterPageName.Replace("../Master Pages/", "")
            Dim usedSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = PageUtils.GetMasterPageDeviceSize(relativeMasterLayoutName, False)
            If usedSize = Cdf.Constants.DeviceSizeEnum.Small Then
                dateSelector = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl",
                               "GeneralAppOptions/MobilePageOptions/PageControls",
                               Cdf.Constants.DeviceSizeEnum.Large))

            End If
        End If
        If (Not IsNothing(dateSelector)) Then
            Select Case StringUtils.InvariantLCase(dateSelector)
                Case "none"
                    Return False
                Case Else
                    Return True
            End Select
        Else
            Return True
        End If

    End Function

    Private Function GetDateSelectorLinkId() As String
        Return controlId & "FvDsHyperLink"
    End Function
#End Region

#Region "RenderPredecessor method"

    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing,
                                           Optional ByVal generateRecordControl As Boolean = True)
        Try
            ' Forces the ListBox type regardless of any style attribute.
            BaseClassType = "ListBox"
        Catch ex As Exception
        End Try
        AddIdAndRunat(controlId)

        ProcessPrimaryTagPassthroughAttributes(Exclusions, Nothing)
        ' AutoPostBack=True is added only for the DropDownList type, and only when AutoPostBack is
        ' not set explicitly.
        If (BaseClassType = "DropDownList") AndAlso _
                (Not cdfAttributes.IsPropertyExists("AutoPostBack", False)) Then
            uiWriter.AddAttribute("AutoPostBack", "True", False)
        End If
        uiWriter.RenderBeginTag("asp:" & BaseClassType, False)
    End Sub

#End Region

#Region "RenderSuccessor"

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)

        ' Closes with the BaseClassType set in RenderPredecessor, so it must run after that call.
        uiWriter.WriteEndTag("asp:" & BaseClassType)

    End Sub
#End Region

End Class
#End Region

#Region "ImlDateFieldValueFilter class"

''' <summary>
''' Generates a text box date filter. When the bound column holds dates, a calendar extender follows
''' the box, with an optional popup image button.
''' </summary>
Class ImlDateFieldValueFilter
    Inherits ImlBaseComponent

    'control generator for ImlDateFieldValueFilter

#Region "Constructor"
    Friend Sub New()
        MyBase.New()
        ' TextBox is never replaced in this class, so the tag opened and closed is always
        ' asp:TextBox.
        Me.BaseClassType = "TextBox"
    End Sub

#End Region

#Region "RenderPrimaryTag method"

    ''' <summary>
    ''' The calendar markup is written inside RenderSuccessor, after the closing tag, so it comes
    ''' out as sibling markup rather than as a child of the text box.
    ''' </summary>
    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor(Nothing)
        RenderSuccessor()
    End Sub

#End Region


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Renders a standard or ajax date selector
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
#Region "RenderStandardDateSelectorLink method"

    ''' <summary>
    ''' Same link rendering as in the other classes: the default text, then Visible=False copied
    ''' from the control, then passthrough for the link id.
    ''' </summary>
    Private Sub RenderStandardDateSelectorLink()
        Dim dateSelectorLinkId As String = GetDateSelectorLinkId()
        AddIdAndRunat(dateSelectorLinkId)

        uiWriter.AddAttribute("ControlToUpdate", controlId, False)

        If (Not cdfAttributes.IsPropertyExists(dateSelectorLinkId & ":Text", True)) Then
            Dim text As String = GalvaVik.Designer.Globalization.G10NRoutines.GetLocalizedString("DS:Text", New Hashtable, True)
            If (Len(text) < 1) Then
                text = "select"
            End If
            uiWriter.AddAttribute("Text", text, True)
        End If

        If (Not cdfAttributes.IsPropertyExists(dateSelectorLinkId & ":Visible", True)) Then
            Dim visible As String
            If (cdfAttributes.IsPropertyExists("Visible", True)) Then
                visible = cdfAttributes.GetPropertyString("Visible", True, Nothing)
            ElseIf (cdfAttributes.IsPropertyExists(controlId & ":Visible", True)) Then
                visible = cdfAttributes.GetPropertyString(controlId & ":Visible", True, Nothing)
            End If
            If (Not IsNothing(visible)) Then
                Select Case StringUtils.InvariantLCase(visible)
                    Case "true"
                    Case "false"
                        uiWriter.AddAttribute("Visible", "False", False)
                End Select
            End If
        End If

        ProcessPassthroughAttributes(dateSelectorLinkId, Exclusions, Nothing)

        uiWriter.RenderBeginAndEndTags("Selectors:FvDsHyperLink", False)
    End Sub
#End Region

#Region "RenderAjaxDateSelectorLink method"
    ''' <summary>
    ''' Writes nothing for frameworks v1_0 and v1_1. Otherwise it resolves the calendar option and
    ''' device size the same way IsRendersWithDateSelectorLink does. "none" returns before any
    ''' output; "calendar with button" writes an ImageButton and links it as the extender's popup
    ''' button; any other value writes only the extender.
    ''' </summary>
    Private Sub RenderAjaxDateSelectorLink()
        If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_0 Then
            Return
        End If
        If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_1 Then
            Return
        End If
        Dim dateSelectorControlName As String = GetAjaxDateSelectorLinkId()
        Dim dateSelector As String
        Dim bIsShowImageButton As Boolean = False
        Dim imageButtonName As String = GetAjaxDateSelectorImageButtonId()
        dateSelector = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl",
                                   "GeneralAppOptions/WebPageOptions/PageControls",
                                   Cdf.Constants.DeviceSizeEnum.Large))
        Dim masterlayout As String = InstanceDefinition.GetMasterLayout()    'form layout override
        Dim masterPageName As String = ""
        ' Starts at Large, so without a MasterLayout attribute the desktop image and the
        ' MyCalendar class are used.
        Dim usedSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large

        If InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
            masterPageName = InstanceDefinition.GetSelfAttribute("MasterLayout", Nothing)
            masterPageName.Replace("/", "\")
            Dim relativeMasterLayoutName As String = masterPageName.Replace("../Master Pages/", "")
            usedSize = PageUtils.GetMasterPageDeviceSize(relativeMasterLayoutName, False)
            If usedSize = Cdf.Constants.DeviceSizeEnum.Small Then
                dateSelector = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl",
                               "GeneralAppOptions/MobilePageOptions/PageControls",
                               Cdf.Constants.DeviceSizeEnum.Large))

            End If
        End If

        If (Not IsNothing(dateSelector)) Then
            Select Case StringUtils.InvariantLCase(dateSelector)
                Case "none"
                    Return
                Case "calendar with button"
                    uiWriter.WriteBeginTag("asp:ImageButton")
                    uiWriter.WriteAttribute("runat", "server")
                    uiWriter.WriteAttribute("ID", imageButtonName)
                    ' A Small layout uses "../Images/MobileCalendar.png"; every other size uses
                    ' "../Images/DateSelector.gif".
                    If usedSize = Cdf.Constants.DeviceSizeEnum.Small Then
                        uiWriter.WriteAttribute("ImageUrl", "../Images/MobileCalendar.png")
                    Else
                        uiWriter.WriteAttribute("ImageUrl", "../Images/DateSelector.gif")
                    End If
                    uiWriter.WriteAttribute("CausesValidation", "false")
                    ' Writes the ">" that ends the opening tag, which WriteBeginTag left open so
                    ' the attributes could be added first.
                    uiWriter.WriteLine(">"c)
                    uiWriter.WriteEndTag("asp:ImageButton")
                    ' Records that the button exists, so the extender below is given PopupButtonID
                    ' only when a button was actually written.
                    bIsShowImageButton = True
            End Select
        End If

        uiWriter.WriteBeginTag("Selectors:CalendarExtendarClass")
        uiWriter.WriteAttribute("runat", "server")
        uiWriter.WriteAttribute("ID", dateSelectorControlName)

        ' The extender and button ids carry GetControlNamePrefix(), and so does this target. The
        ' text box itself was opened with the bare controlId.
        uiWriter.WriteAttribute("TargetControlID", GetControlNamePrefix() + controlId)
        ' Small layouts get the mobile CSS class, the mobileCalendarShown client handler and a
        ' bottom-left popup; other sizes get only MyCalendar.
        If usedSize = Cdf.Constants.DeviceSizeEnum.Small Then
            uiWriter.WriteAttribute("CssClass", "MyCalendarMobile")
            uiWriter.WriteAttribute("OnClientShown", "mobileCalendarShown")
            uiWriter.WriteAttribute("PopupPosition", "BottomLeft")
        Else
            uiWriter.WriteAttribute("CssClass", "MyCalendar")
        End If
        If bIsShowImageButton Then
            uiWriter.WriteAttribute("PopupButtonID", imageButtonName)
        End If
        uiWriter.WriteLine(">"c)
        uiWriter.WriteEndTag("Selectors:CalendarExtendarClass")
    End Sub

    ''' <summary>
    ''' Same rule as the other classes, written as one condition: False only for a non-null option
    ''' equal to "none" in any case.
    ''' </summary>
    Friend Overridable Function IsRendersWithDateSelectorLink() As Boolean
        Dim dateSelector As String = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl",
                                   "GeneralAppOptions/WebPageOptions/PageControls",
                                   Cdf.Constants.DeviceSizeEnum.Large))
        Dim masterlayout As String = InstanceDefinition.GetMasterLayout()    'form layout override
        Dim masterPageName As String = ""
        If InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
            masterPageName = InstanceDefinition.GetSelfAttribute("MasterLayout", Nothing)
            masterPageName.Replace("/", "\")
            Dim relativeMasterLayoutName As String = masterPageName.Replace("../Master Pages/", "")
            Dim usedSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = PageUtils.GetMasterPageDeviceSize(relativeMasterLayoutName, False)
            If usedSize = Cdf.Constants.DeviceSizeEnum.Small Then
                dateSelector = CStr(AppInfoSettings.Current.GetOptionValue("CalendarControl",
                               "GeneralAppOptions/MobilePageOptions/PageControls",
                               Cdf.Constants.DeviceSizeEnum.Large))

            End If
        End If
        If dateSelector IsNot Nothing AndAlso StringUtils.InvariantLCase(dateSelector) = "none" Then
            Return False
        Else
            Return True
        End If

    End Function

    Private Function GetDateSelectorLinkId() As String
        Return controlId & "FvDsHyperLink"
    End Function

    Private Function GetAjaxDateSelectorLinkId() As String
        ' For a controlId of "Date1" this gives the prefix followed by "Date1CalenderExtender";
        ' the spelling is part of the emitted id.
        Return GetControlNamePrefix() + controlId & "CalenderExtender"
    End Function

    Private Function GetAjaxDateSelectorImageButtonId() As String
        Return GetControlNamePrefix() + controlId & "PopupButton"
    End Function

#End Region

#Region "GetTableObject method"
    ''' <summary>
    ''' Takes the table name from "Table", or from "InternalUse:Table" when "Table" is absent. It
    ''' returns Nothing when neither gives a non-empty name or when the lookup throws.
    ''' </summary>
    Private Function GetTableObject() As TableDefinition
        Try
            Dim tableName As String
            If cdfAttributes.IsPropertyExists("Table", False) Then
                tableName = cdfAttributes.GetPropertyString("Table", True, Nothing)
            ElseIf cdfAttributes.IsPropertyExists("InternalUse:Table", False) Then
                tableName = cdfAttributes.GetPropertyString("InternalUse:Table", True, Nothing)
            End If

            ' Len is 0 for a name that was never assigned, so the loader is not called without a
            ' table name.
            If Len(tableName) > 0 Then
                Dim tableDefLoader As TableDefinitionLoader = GetTableLoader()
                Dim table As TableDefinition = tableDefLoader.GetTableDefinition(tableName)
                Return table
            End If
        Catch ex As Exception
        End Try

        Return Nothing
    End Function
#End Region

#Region "GetColumnObject"
    ''' <summary>
    ''' Finds the filter's column from the "Field" property in the table from GetTableObject.
    ''' Non-virtual tables try the internal name first and then any name. It returns Nothing when
    ''' there is no table, no match, or an exception.
    ''' </summary>
    Private Function GetColumnObject() As BaseColumn
        Try
            Dim table As TableDefinition = GetTableObject()
            If (Not IsNothing(table)) Then
                Dim columnName As String

                If cdfAttributes.IsPropertyExists("Field", False) Then
                    columnName = cdfAttributes.GetPropertyString("Field", True, Nothing)
                End If

                Dim column As BaseColumn = Nothing

                If (table.TableType <> TableDefinition.TableTypes.Virtual) Then
                    column = table.ColumnList.GetByInternalName(columnName)
                    If IsNothing(column) Then
                        column = table.ColumnList.GetByAnyName(columnName)
                    End If
                Else
                    'one column table case - internal and out name are same.
                    column = table.ColumnList.GetByAnyName(columnName)
                End If
                Return column
            End If
        Catch ex As Exception
        End Try

        Return Nothing
    End Function
#End Region

#Region "IsFieldDateType"
    ''' <summary>
    ''' True only for a column whose value type is date/time and whose database type is not a
    ''' time-only type. A missing column gives False.
    ''' </summary>
    Private Function IsFieldDateType() As Boolean
        Dim column As BaseColumn = GetColumnObject()

        'Check db datatype so  
        'dateselector will not be used for rendering the time filed
        If (Not IsNothing(column)) AndAlso (column.IsColumnValueTypeDateTime()) Then
            If (DataTypes.IsDbTypeTime(column.DbDataType)) Then
                Return False
            End If
            Return True
        End If

        Return False
    End Function
#End Region

#Region "RenderPredecessor method"
    ''' <summary>
    ''' Defaults of Columns=14, AutoPostback=False and style "vertical-align:middle" are each added
    ''' only when that property is not set explicitly.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing,
                                         Optional ByVal generateRecordControl As Boolean = True)
        AddIdAndRunat(controlId)
        ProcessPrimaryTagPassthroughAttributes(Exclusions, Nothing)
        If Not cdfAttributes.IsPropertyExists("Columns", True) Then
            uiWriter.AddAttribute("Columns", "14", False)
        End If
        If Not cdfAttributes.IsPropertyExists("AutoPostback", True) Then
            uiWriter.AddAttribute("AutoPostback", "False", False)
        End If
        If Not cdfAttributes.IsPropertyExists("style", True) Then
            uiWriter.AddAttribute("style", "vertical-align:middle", True) 'default to avoid unwanted layout
        End If
        uiWriter.RenderBeginTag("asp:" & BaseClassType, False)
    End Sub
#End Region

#Region "RenderSuccessor method"

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        uiWriter.WriteEndTag("asp:" & BaseClassType)
        ' The calendar is added only for date-typed fields whose calendar option is not "none".
        ' RenderAjaxDateSelectorLink repeats the "none" check and also skips the v1_0 and v1_1
        ' frameworks.
        If IsFieldDateType() AndAlso IsRendersWithDateSelectorLink() Then
            uiWriter.WriteLine()
            RenderAjaxDateSelectorLink()
        End If
    End Sub

#End Region

End Class
#End Region

#Region "ImlImageButton class"


''' <summary>
''' Generates an image button through the base rendering, adding redirect defaults and hiding
''' redirect-related properties from passthrough.
''' </summary>
Class ImlImageButton
    Inherits ImlBaseComponent

#Region "Constructor"
    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "ImageButton"
    End Sub

#End Region

#Region "RenderPrimaryTag method"

    ''' <summary>
    ''' Unlike the other classes here, this one renders child tags between the opening and closing
    ''' tags.
    ''' </summary>
    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor(Nothing)
        RenderChildTags()
        RenderSuccessor()
    End Sub

#End Region

#Region "RenderPredecessor method"
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing,
                                            Optional ByVal generateRecordControl As Boolean = True)

        ' Without an explicit CommandName, the button gets "Redirect".
        If (Not cdfAttributes.IsPropertyExists("CommandName", True)) Then
            uiWriter.AddAttribute("CommandName", "Redirect", False)
        End If
        RenderRedirectStyle()
        Dim attributesToExclude() As String = Nothing
        ' These property names are passed to the base RenderPredecessor as its exclusions. If
        ' building the array throws, Nothing is passed instead.
        Try
            Dim excAttrb As New ArrayList
            excAttrb.Add("Consumers")
            excAttrb.Add("RedirectURL")
            excAttrb.Add("RedirectStyle")
            excAttrb.Add("ConfirmMessage")
            excAttrb.Add("PostBack")
            excAttrb.Add("ControlToUpdate")
            excAttrb.Add("FieldValue")
            excAttrb.Add("Name")
            excAttrb.Add("RowDisplayAction")
            attributesToExclude = DirectCast(excAttrb.ToArray(GetType(String)), String())
        Catch ex As Exception
        End Try
        MyBase.RenderPredecessor(attributesToExclude)
    End Sub
#End Region

#Region "RenderSuccessor method"

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        ' Closing is left entirely to the base class.
        MyBase.RenderSuccessor()
    End Sub

#End Region

End Class
#End Region

#Region "ImlSelection class"

''' <summary>
''' Generates a selection control whose type comes from FieldValueStyle, defaulting to CheckBox,
''' with one ListItem child per field value enumeration.
''' </summary>
Class ImlSelection
    Inherits ImlBaseComponent

    'control generator for ImlCheckBox

#Region "Constructor"
    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "CheckBox"
    End Sub
#End Region

#Region "RenderPrimaryTag method"

    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor()
        RenderSuccessor()
    End Sub

#End Region

#Region "RenderPredecessor method"

    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing,
                                           Optional ByVal generateRecordControl As Boolean = True)

        Try
            ' "CheckBox" is the lookup default, and an exception keeps the constructor's CheckBox,
            ' so a missing attribute still yields asp:CheckBox.
            BaseClassType = cdfAttributes.GetAttribute("FieldValueStyle", "CheckBox")
        Catch ex As Exception
        End Try

        AddIdAndRunat(controlId)
        ' No exclusions are passed, so every passthrough property is eligible, unlike the filters
        ' above.
        ProcessPrimaryTagPassthroughAttributes(Nothing, Nothing)
        uiWriter.RenderBeginTag("asp:" & BaseClassType, False)
        ' A list's options are its enumerations (the binder's Show All and Show Included), their {Txt:...} texts translated
        ' as the menu's are; the option its InitializeFormula names (quoted) is the one first chosen.
        For Each enumListEntry As DictionaryEntry In If(cdfAttributes.GetFVEnumerations(), New ArrayList())
            ' A Nothing enumeration list is replaced by an empty one, so no items are written.
            ' Attributes added before RenderBeginAndEndTags apply to that one ListItem only.
            uiWriter.AddAttribute("Value", CStr(enumListEntry.Key))
            ' Strips any outer braces before translation, so "{Txt:Yes}" is looked up as
            ' "Txt:Yes".
            uiWriter.AddAttribute("Text", GalvaVik.Designer.Globalization.G10NRoutines.GetLocalizedStringTranslation(CStr(enumListEntry.Value).Trim("{"c, "}"c)))
            ' The match is exact and case-sensitive against the quoted key. For example, key Yes
            ' is selected only when InitializeFormula is "Yes" including the quote characters.
            If Chr(34) & CStr(enumListEntry.Key) & Chr(34) = cdfAttributes.GetPropertyString("InternalUse:InitializeFormula", True) Then uiWriter.AddAttribute("Selected", "True")
            uiWriter.RenderBeginAndEndTags("asp:ListItem", False)
        Next
    End Sub
#End Region

#Region "RenderSuccessor"

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        ' Closes with the BaseClassType resolved in RenderPredecessor, after the ListItem children
        ' written there.
        uiWriter.WriteEndTag("asp:" & BaseClassType)
    End Sub
#End Region
End Class
#End Region

End Namespace
