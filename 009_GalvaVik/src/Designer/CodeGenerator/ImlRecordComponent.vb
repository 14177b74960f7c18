' Generates the server-control markup for several designer components: a record, a template, a
' panel, plain text, a search filter, a label, a literal and a sort link. Each derives from
' ImlBaseComponent and writes through the shared uiWriter. Every component except the template
' overrides RenderPrimaryTag to call RenderPredecessor and then RenderSuccessor, so attributes
' queued and tags opened in the first call are closed in the second. Label, literal and sort-link
' text is passed through ImlLiteral.ParseFieldLabelText, which turns a marker-prefixed table and
' column reference into a column label or a formula expression.
#Region "Imports statements"

Imports System.Collections.Generic
Imports System.Management
Imports System.Linq
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports GalvaVik.Parser
Imports System.Collections
Imports BaseClasses.Web
Imports GalvaVik.Designer.CodeGenerator.ImlComponentConstants
Imports GalvaVik.CodeGenerator

#End Region ' Imports statements

Namespace Designer.CodeGenerator

#Region "ImlRecord Class"
  ''' <summary>
  ''' ImlRecordComponent class. 
  ''' 
  ''' </summary>
  Friend Class ImlRecordComponent
    Inherits ImlBaseComponent

#Region "Member variables"
    Private table As String = ""
    Private noOfBeginTagsRendered As Integer = 0
#End Region

#Region "Constructor"
    Friend Sub New()
      MyBase.New()
      Me.baseClassType = "Row"
    End Sub
#End Region

#Region "Render Methods"
    ''' <summary>
    ''' Writes nothing unless the component has a Table attribute or a TableName property.
    ''' RenderPredecessor and RenderSuccessor repeat this check, so callers that invoke them
    ''' directly also get no output for a table-less record.
    ''' </summary>
    Protected Overrides Sub RenderPrimaryTag()
      If (Me.cdfAttributes.IsAttributePresent("Table") = False) AndAlso (Me.cdfAttributes.IsPropertyExists("TableName", False) = False) Then
        Return
      End If

      RenderPredecessor()

      RenderSuccessor()
    End Sub

    ''' <summary>
    ''' Opens the record control in this order: an optional Ajax update panel, then queued id, runat
    ''' and passthrough attributes, then the application-prefixed begin tag, the tag's own markup
    ''' and a postback-tracker hidden field. RenderSuccessor closes these in reverse order.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

      If (Me.cdfAttributes.IsAttributePresent("Table") = False) AndAlso (Me.cdfAttributes.IsPropertyExists("TableName", False) = False) Then
        Return
      End If
      Dim isSmoothPanelUpdate As Boolean
      Dim isSmoothPanlePresent As Boolean = Me.cdfAttributes.IsPropertyExists("SmoothPanelUpdate", True)
      ' The web-page option is the default. The mobile option below replaces it only when the
      ' instance's MasterLayout resolves to a small device size.
      isSmoothPanelUpdate = CBool(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", DeviceSizeEnum.Large))
      Dim masterLayout As String
      Dim masterLayoutAttributeValue As String = ""
      masterLayout = Me.InstanceDefinition.GetMasterLayout()
      If (Me.InstanceDefinition.IsSelfAttributeExisting("MasterLayout")) Then

        masterLayoutAttributeValue = Me.InstanceDefinition.GetSelfAttribute("MasterLayout", Nothing)
        masterLayoutAttributeValue.Replace("/", "\")
        ' Strips the relative folder prefix before the device-size lookup, e.g. "../Master
        ' Pages/Phone.master" becomes "Phone.master".
        Dim mobilemasterPageName As String = masterLayoutAttributeValue.Replace("../Master Pages/", "")
        Dim deviceSize As Cdf.Constants.DeviceSizeEnum
        deviceSize = PageUtils.GetMasterPageDeviceSize(mobilemasterPageName, False)
        If (deviceSize = Cdf.Constants.DeviceSizeEnum.Small) Then
          isSmoothPanelUpdate = CBool(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/MobilePageOptions/PageControls", DeviceSizeEnum.Large))
        End If
      End If

      If isSmoothPanelUpdate = True Then
        ' Both conditions must hold: the application option is on, and the component has a
        ' SmoothPanelUpdate property whose value is anything but "false" in any letter case. A
        ' missing property means no panel even when the option is on.
        If isSmoothPanlePresent AndAlso Not StringUtils.InvariantUCase((Me.cdfAttributes.GetPropertyString("SmoothPanelUpdate", True, Nothing))).Equals(StringUtils.InvariantUCase("false")) Then
          Me.RenderStartAjaxUpdatePanel()
        End If
      End If

      ' The id and runat attributes, and then the passthrough attributes, are queued on the writer
      ' and land on the begin tag emitted next.
      AddIdAndRunat(Me.controlId)

      ProcessPrimaryTagPassthroughAttributes(Me.Exclusions, Nothing)

      ' The tag name is the application name, a colon and the control class name derived from
      ' ComponentName, so the record renders as a custom control rather than an asp: control.
      uiWriter.RenderBeginTag(ApplicationFunctions.GetApplicationName() & ":" & NamingPolicy.GetControlClassName(Me.ComponentName), False)

      uiWriter.WriteLine(Me.currentTag.GetFullTagValueWithoutChild())

      ' For controlId "OrdersRecord" this emits a hidden field with id
      ' "OrdersRecord_PostbackTracker", placed inside the record's begin tag so it belongs to the
      ' control.
      uiWriter.WriteLine("<asp:hiddenfield id=" & Chr(34) & Me.controlId & "_PostbackTracker" & Chr(34) & " runat=""server"" />")

    End Sub

    ''' <summary>
    ''' Closes what RenderPredecessor opened. The record end tag comes first, and the update-panel
    ''' end comes last, so the panel wraps the whole control.
    ''' </summary>
    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)

      If (Me.cdfAttributes.IsAttributePresent("Table") = False) AndAlso (Me.cdfAttributes.IsPropertyExists("TableName", False) = False) Then
        Return
      End If

      Dim isSmoothPanelUpdate As Boolean
      Dim isSmoothPanlePresent As Boolean = Me.cdfAttributes.IsPropertyExists("SmoothPanelUpdate", True)

      ' This step and the second indent reduction below undo the indentation added while the
      ' record tag and its content were written.
      Me.uiWriter.Indent -= 1
      Me.uiWriter.WriteEndTag(ApplicationFunctions.GetApplicationName() & ":" & NamingPolicy.GetControlClassName(Me.ComponentName))

      Me.uiWriter.WriteLine()


      Me.uiWriter.Indent -= 1

      ' This recomputes the same panel decision as RenderPredecessor from the same options and
      ' property. Any change to one copy must be made to the other, or an opened update panel is
      ' left unclosed, or an unopened one gets an end tag.
      isSmoothPanelUpdate = CBool(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", DeviceSizeEnum.Large))
      Dim masterLayout As String
      Dim masterLayoutAttributeValue As String = ""
      masterLayout = Me.InstanceDefinition.GetMasterLayout()
      If (Me.InstanceDefinition.IsSelfAttributeExisting("MasterLayout")) Then

        masterLayoutAttributeValue = Me.InstanceDefinition.GetSelfAttribute("MasterLayout", Nothing)
        masterLayoutAttributeValue.Replace("/", "\")
        Dim mobilemasterPageName As String = masterLayoutAttributeValue.Replace("../Master Pages/", "")
        Dim deviceSize As Cdf.Constants.DeviceSizeEnum
        deviceSize = PageUtils.GetMasterPageDeviceSize(mobilemasterPageName, False)
        If (deviceSize = Cdf.Constants.DeviceSizeEnum.Small) Then
          isSmoothPanelUpdate = CBool(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/MobilePageOptions/PageControls", DeviceSizeEnum.Large))
        End If
      End If

      If isSmoothPanelUpdate = True Then
        If isSmoothPanlePresent AndAlso Not StringUtils.InvariantUCase((Me.cdfAttributes.GetPropertyString("SmoothPanelUpdate", True, Nothing))).Equals(StringUtils.InvariantUCase("false")) Then
          Me.RenderEndAjaxUpdatePanel()
        End If
      End If

    End Sub

    ''' <summary>
    ''' Writes nothing when the Ajax licence feature is off or when the configured framework is V3_5
    ''' or V4_0. Otherwise it closes ContentTemplate and then asp:UpdatePanel, stepping the indent
    ''' back one level after each.
    ''' </summary>
    Protected Overrides Sub RenderEndAjaxUpdatePanel()
      If (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) = False) Then
        Return
      End If
      If (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.V3_5) Then
        Return
      End If
      If (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.V4_0) Then
        Return
      End If
      Me.uiWriter.WriteLine()
      Me.uiWriter.WriteEndTag("ContentTemplate")
      Me.uiWriter.WriteLine()
      Me.uiWriter.Indent -= 1
      Me.uiWriter.WriteEndTag("asp:UpdatePanel")
      Me.uiWriter.Indent -= 1
      Me.uiWriter.WriteLine()
    End Sub
#End Region

    ''' <summary>
    ''' After the base initialisation, copies the value of a PageProlog layout entry into
    ''' _PageProlog. Entries with no Prolog or a null value are skipped. If several entries qualify,
    ''' the last one wins.
    ''' </summary>
    Friend Overrides Sub InitializeState(ByVal GenTag As Parser.Tag, ByVal compDefinition As Cdf.ComponentDefinition)

      MyBase.InitializeState(GenTag, compDefinition)

      If (Not (Me.layoutDef) Is Nothing AndAlso Not (Me.layoutDef.Layout) Is Nothing) Then
        For Each dataLayout As DataLayout In Me.layoutDef.Layout
          If dataLayout.Type = LayoutType.PageProlog Then
            If Not dataLayout.Prolog Is Nothing Then
              If (Not dataLayout.Prolog.Value Is Nothing) Then
                Me._PageProlog = dataLayout.Prolog.Value
              End If
            End If
          End If
        Next
      End If

    End Sub

    ''' <summary>
    ''' Level 0 gives the bare control id. Any other level appends "Row" and the number, e.g.
    ''' controlId "Orders" at level 2 gives "OrdersRow2".
    ''' </summary>
    Private Function GetRecordControlId(ByVal controlNestingLevel As Integer) As String
      If controlNestingLevel = 0 Then
        Return Me.controlId
      Else
        Return Me.controlId & "Row" & controlNestingLevel
      End If
    End Function

    ''' <summary>
    ''' E.g. controlId "Orders" gives "OrdersTableControl".
    ''' </summary>
    Private Function GetTableControlId() As String
      Return Me.controlId & "TableControl"
    End Function

  End Class
#End Region

#Region ""
  ''' <summary>
  ''' Emits no tag of its own and leaves baseClassType as the base constructor sets it. Only its
  ''' children reach the output.
  ''' </summary>
  Friend Class ImlTemplateComponent
    Inherits ImlBaseComponent


    Public Sub New()
      MyBase.New()
    End Sub

    Protected Overrides Sub RenderPrimaryTag()

      RenderChildTags()

    End Sub

  End Class



#End Region

#Region "ImlPanel Class"
  ''' <summary>
  ''' ImlPanelComponent class. 
  ''' 
  ''' </summary>
  Friend Class ImlPanelComponent
    Inherits ImlBaseComponent

#Region "Member variables"
#End Region

#Region "Constructor"
    Friend Sub New()
      MyBase.New()
    End Sub
#End Region

#Region "Render Methods"

    Protected Overrides Sub RenderPrimaryTag()

      RenderPredecessor()

      RenderSuccessor()

    End Sub

    ''' <summary>
    ''' Copies the panel's own tag markup, without children, straight to the writer. No id or runat
    ''' attributes are added, and RenderSuccessor writes nothing after it.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

      uiWriter.WriteLine(Me.currentTag.GetFullTagValueWithoutChild())

    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
      Return
    End Sub

#End Region


    ''' <summary>
    ''' Reads the PageProlog value the same way as the record component's InitializeState, with the
    ''' last qualifying layout entry winning.
    ''' </summary>
    Friend Overrides Sub InitializeState(ByVal GenTag As Parser.Tag, ByVal compDefinition As Cdf.ComponentDefinition)

      MyBase.InitializeState(GenTag, compDefinition)

      If (Not (Me.layoutDef) Is Nothing AndAlso Not (Me.layoutDef.Layout) Is Nothing) Then
        For Each dataLayout As DataLayout In Me.layoutDef.Layout
          If dataLayout.Type = LayoutType.PageProlog Then
            If Not dataLayout.Prolog Is Nothing Then
              If (Not dataLayout.Prolog.Value Is Nothing) Then
                Me._PageProlog = dataLayout.Prolog.Value
              End If
            End If
          End If
        Next
      End If

    End Sub

  End Class
#End Region

#Region "ImlText Class"
  ''' <summary>
  ''' ImlText class. 
  ''' 
  ''' </summary>
  Friend Class ImlText
    Inherits ImlBaseComponent

#Region "Member variables"
#End Region

#Region "Constructor"
    ''' <summary>
    ''' With no base class type, this component stands for raw text rather than an asp: control.
    ''' </summary>
    Friend Sub New()
      MyBase.New()
      Me.baseClassType = Nothing
    End Sub
#End Region

#Region "Render Methods"
    Protected Overrides Sub RenderPrimaryTag()

      RenderPredecessor()

      RenderSuccessor()
    End Sub

    ''' <summary>
    ''' This override and RenderEndComment are empty, so the start and end comments the base class
    ''' would write around the output are suppressed and only the text goes out.
    ''' </summary>
    Protected Overrides Sub RenderStartComment()

    End Sub

    Protected Overrides Sub RenderEndComment()

    End Sub

    ''' <summary>
    ''' Writes the resolved Text property with Write, which adds no tag and no line break, so the
    ''' text joins the surrounding markup inline. Nothing is written when Text is absent.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
      If Me.cdfAttributes.IsPropertyExists("Text", True) Then
        Dim textValue As String = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False)
        uiWriter.Write(textValue)
      End If
    End Sub
    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
      Return
    End Sub
#End Region
  End Class
#End Region

#Region "ImlFilter Class"
  ''' <summary>
  ''' ImlFilter class this is the SearchFilter used in the SearchPanel.
  ''' 
  ''' </summary>
  Friend Class ImlSearchFilter
    Inherits ImlBaseComponent

#Region "Member variables"
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The search filter renders as an asp:TextBox, and an auto-complete extender may follow it.
    ''' </summary>
    Friend Sub New()
      MyBase.New()
      Me.baseClassType = "TextBox"
    End Sub
#End Region

#Region "Render Methods"

    Protected Overrides Sub RenderPrimaryTag()

      RenderPredecessor()

      RenderSuccessor()

    End Sub

    ''' <summary>
    ''' Queues id and runat, then the passthrough attributes minus CaseSensitive and Fields, then
    ''' opens the asp:TextBox begin tag.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

      AddIdAndRunat(Me.controlId)
      Dim caseSensitiveExclusions() As String = Nothing
      Dim al As ArrayList
      Dim exclusion As String

      'Exclude CaseSensitive and Fields Attribute generation, remain all.
      Try
        ' The component's own exclusions are copied and the two extra names are appended. If
        ' anything in this block throws, for instance when Exclusions is Nothing,
        ' caseSensitiveExclusions stays Nothing and the passthrough call below gets no exclusion
        ' list.
        al = New ArrayList

        For Each exclusion In Me.Exclusions
          al.Add(exclusion)
        Next

        al.Add("CaseSensitive")
        al.Add("Fields")
        caseSensitiveExclusions = al.ToArray(GetType(String))
      Catch ex As Exception

      End Try

      ProcessPrimaryTagPassthroughAttributes(caseSensitiveExclusions, Nothing)
      uiWriter.RenderBeginTag("asp:" & Me.BaseClassType, False)

    End Sub

    ''' <summary>
    ''' The extender is written after the text box end tag, as a sibling that refers to the text box
    ''' through TargetControlID.
    ''' </summary>
    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)

      uiWriter.WriteEndTag("asp:" & Me.baseClassType)

      Me.RenderAjaxAutoCompleteExtender()

    End Sub

    ''' <summary>
    ''' Returns without output if the AutoTypeAhead licence feature is off, the device size is
    ''' small, the component is not inside a page, or the framework is V3_5 or V4_0. Otherwise the
    ''' extender needs the AutoTypeahead application option, no "true" InsideItemTemplate property,
    ''' and an AutoTypeAhead property equal to "true" in any letter case.
    ''' </summary>
    Protected Overridable Sub RenderAjaxAutoCompleteExtender()

      If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.AutoTypeAhead) = False Then

        Return
      End If
      If (Me.GetDeviceSize() = Cdf.Constants.DeviceSizeEnum.Small) Then
        Return
      End If
      If Not Me.IsInsidePage Then Return

      If (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.V3_5) Then
        Return
      End If
      If (AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.V4_0) Then
        Return
      End If

      Dim checkOptionTypeahead As Boolean = CBool(AppInfoSettings.Current.GetOptionValue("AutoTypeahead", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large))
      Dim checkItemTemplateAttribute As Integer
      ' A filter marked as inside an item template never gets an extender, whatever the other
      ' settings.
      If Me.cdfAttributes.IsPropertyExists("InsideItemTemplate", True) AndAlso StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("InsideItemTemplate", True, Nothing)).Equals(StringUtils.InvariantUCase("true")) Then
        checkItemTemplateAttribute = False
      Else
        checkItemTemplateAttribute = True
      End If
      If checkOptionTypeahead And checkItemTemplateAttribute Then
        If Me.cdfAttributes.IsPropertyExists("AutoTypeAhead", True) AndAlso StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("AutoTypeAhead", True, Nothing)).Equals(StringUtils.InvariantUCase("true")) Then
          Me.uiWriter.WriteLine()
          Me.uiWriter.Indent -= 13
          Me.uiWriter.WriteBeginTag("asp:AutoCompleteExtender")
          Dim extenderIdprefix As String = ""
          Dim extension As String = ""
          Dim cdfPath As String = Me.InstanceDefinition.GetCdfPath()
          If Me.AppCodeLanguage = CodeLanguage.CSharp Then
            extension = ".cs"
          Else
            extension = ".vb"
          End If
          ' The id prefix depends on whether a code-behind file sits beside the definition, e.g.
          ' "Search.xml" is checked as "Search.ascx.vb" in a VB application or "Search.ascx.cs" in
          ' a C# one. If that file is missing, the prefix stays empty.
          cdfPath = cdfPath.Replace(".xml", ".ascx" & extension)
          If (System.IO.File.Exists(cdfPath)) Then
            extenderIdprefix = NamingPolicy.GetAscxControlNamePrefix()
          End If

          ' Extender id and TargetControlID share the prefix, so for ComponentName
          ' "CustomerSearch" with no prefix they are "CustomerSearchAutoCompleteExtender" and
          ' "CustomerSearch".
          Me.uiWriter.WriteAttribute("id", extenderIdprefix & ComponentName & "AutoCompleteExtender")
          Me.uiWriter.WriteAttribute("runat", "server")
          Me.uiWriter.WriteAttribute("TargetControlID", extenderIdprefix & Me.ComponentName)
          ' The service method name is built per component, e.g.
          ' "GetAutoCompletionList_CustomerSearch", so the page must expose a method of exactly
          ' that name.
          Me.uiWriter.WriteAttribute("ServiceMethod", "GetAutoCompletionList_" & Me.ComponentName)

          Dim checkPropvalue As String = ""

          ' Each of the three numeric settings follows the same rule. The property's own string is
          ' written when it is present, is not "Default" in any letter case, and parses to an
          ' integer of at least 1. Otherwise the application option is written. For example, "3"
          ' is written as "3", while "0" or "abc" fall back to the MinimumCharacter option.
          If (Me.cdfAttributes.IsPropertyExists("AutoTypeAheadMinChars", True) And Not StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("AutoTypeAheadMinChars", True, Nothing)).Equals(StringUtils.InvariantUCase("Default"))) Then
            checkPropvalue = Me.cdfAttributes.GetPropertyString("AutoTypeAheadMinChars", True, Nothing)
            Dim intMinimumPrefixLength As Integer = 0

            Try
              intMinimumPrefixLength = CType(checkPropvalue, Integer)
              If intMinimumPrefixLength >= 1 Then
                Me.uiWriter.WriteAttribute("MinimumPrefixLength", (checkPropvalue))
              Else
                Me.uiWriter.WriteAttribute("MinimumPrefixLength", CStr(AppInfoSettings.Current.GetOptionValue("MinimumCharacter", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
              End If
            Catch
              Me.uiWriter.WriteAttribute("MinimumPrefixLength", CStr(AppInfoSettings.Current.GetOptionValue("MinimumCharacter", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
            End Try
          Else
            Me.uiWriter.WriteAttribute("MinimumPrefixLength", CStr(AppInfoSettings.Current.GetOptionValue("MinimumCharacter", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
          End If

          ' Same rule for the delay, with the TypeaheadDelay application option as the fallback.
          If (Me.cdfAttributes.IsPropertyExists("AutoTypeAheadDelay", True) And Not StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("AutoTypeAheadDelay", True, Nothing)).Equals(StringUtils.InvariantUCase("Default"))) Then
            checkPropvalue = Me.cdfAttributes.GetPropertyString("AutoTypeAheadDelay", True, Nothing)
            Dim intCompletionInterval As Integer = 0

            Try
              intCompletionInterval = CType(checkPropvalue, Integer)
              If intCompletionInterval >= 1 Then
                Me.uiWriter.WriteAttribute("CompletionInterval", (checkPropvalue))
              Else
                Me.uiWriter.WriteAttribute("CompletionInterval", CStr(AppInfoSettings.Current.GetOptionValue("TypeaheadDelay", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
              End If
            Catch
              Me.uiWriter.WriteAttribute("CompletionInterval", CStr(AppInfoSettings.Current.GetOptionValue("TypeaheadDelay", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
            End Try
          Else
            Me.uiWriter.WriteAttribute("CompletionInterval", CStr(AppInfoSettings.Current.GetOptionValue("TypeaheadDelay", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
          End If

          ' Same rule for the list size, with the SuggestionListSize application option as the
          ' fallback.
          If (Me.cdfAttributes.IsPropertyExists("AutoTypeAheadListSize", True) And Not StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("AutoTypeAheadListSize", True, Nothing)).Equals(StringUtils.InvariantUCase("Default"))) Then
            checkPropvalue = Me.cdfAttributes.GetPropertyString("AutoTypeAheadListSize", True, Nothing)
            Dim intCompletionSetCount As Integer = 0

            Try
              intCompletionSetCount = CType(checkPropvalue, Integer)
              If intCompletionSetCount >= 1 Then
                Me.uiWriter.WriteAttribute("CompletionSetCount", (checkPropvalue))
              Else
                Me.uiWriter.WriteAttribute("CompletionSetCount", CStr(AppInfoSettings.Current.GetOptionValue("SuggestionListSize", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
              End If
            Catch
              Me.uiWriter.WriteAttribute("CompletionSetCount", CStr(AppInfoSettings.Current.GetOptionValue("SuggestionListSize", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
            End Try
          Else
            Me.uiWriter.WriteAttribute("CompletionSetCount", CStr(AppInfoSettings.Current.GetOptionValue("SuggestionListSize", "GeneralAppOptions/SearchControls", DeviceSizeEnum.Large)))
          End If

          Me.uiWriter.WriteAttribute("CompletionListCssClass", "autotypeahead_completionListElement")
          Me.uiWriter.WriteAttribute("CompletionListItemCssClass", "autotypeahead_listItem" & " ")
          Me.uiWriter.WriteAttribute("CompletionListHighlightedItemCssClass", "autotypeahead_highlightedListItem")
          ' Chr(62) is '>', which ends the begin tag opened by WriteBeginTag once all its
          ' attributes are written. The empty extender is then closed at once.
          Me.uiWriter.WriteLine(Chr(62))

          Me.uiWriter.WriteEndTag("asp:AutoCompleteExtender")
          Me.uiWriter.WriteLine()


        End If
      End If
    End Sub

#End Region

  End Class
#End Region

#Region "ImlLabel Class"
  ''' <summary>
  ''' ImlLabel class. 
  ''' 
  ''' </summary>
  Friend Class ImlLabelComponent
    Inherits ImlBaseComponent

#Region "Constructor"
    Friend Sub New()
      MyBase.New()
      Me.baseClassType = "Label"
    End Sub
#End Region

#Region "Render Methods"
    Protected Overrides Sub RenderPrimaryTag()

      RenderPredecessor()

      RenderSuccessor()
    End Sub

    ''' <summary>
    ''' Resolves the Text property and passes it through ImlLiteral's three-argument
    ''' ParseFieldLabelText, using the component's table name, rather than through this class's own
    ''' two-argument version. A parsing failure therefore yields the raw text instead of an
    ''' exception.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

      Dim lblText As String = Nothing
      If Me.cdfAttributes.IsPropertyExists("Text", True) Then
        lblText = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False)
        lblText = ImlLiteral.ParseFieldLabelText(lblText, Me, Me.cdfAttributes.TableName)
      End If

      AddIdAndRunat(Me.controlId)

      If Not IsNothing(lblText) Then
        ' The Text attribute is queued here, before the passthrough step. Text is also in the
        ' exclusion list given to GetFinalExlusions below, so the passthrough step does not write
        ' it a second time.
        uiWriter.AddAttribute("Text", lblText, True)
      End If


      ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text", "CommandName"}), Nothing)
      uiWriter.RenderBeginTag("asp:" & Me.BaseClassType, False)

    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)

      uiWriter.WriteEndTag("asp:" & Me.BaseClassType)
    End Sub
#End Region

#Region "public Function"
    ''' <summary>
    ''' Returns the Parsed Field Label
    ''' Format for this string is    %LANRODEX_DEFAULT%<Table>%<Column Name>%
    ''' </summary>
    Friend Shared Function ParseFieldLabelText(ByVal fieldLabelText As String, ByVal requester As ImlComponent) As String
      ' The expected format is "%LANRODEX_DEFAULT%Table%Column", e.g. "%LANRODEX_DEFAULT%Orders%OrderDate"
      ' splits into "Orders" and "OrderDate". This method catches nothing, so an exception from
      ' short text or a failed lookup reaches the caller. Text without the marker is returned
      ' unchanged.
      If fieldLabelText.StartsWith("%LANRODEX_DEFAULT%") Then
        Dim delimiters() As Char = "%".ToCharArray()
        Dim parsedFieldLabelText As String = fieldLabelText.Substring("%LANRODEX_DEFAULT%".Length)
        ' Only the first two segments after the marker are used, so "A%B%C" looks up column "B" in
        ' table "A".
        Dim tokenizer() As String = parsedFieldLabelText.Split(delimiters)
        Dim tableName As String = tokenizer(0)
        Dim columName As String = tokenizer(1)
        Dim tableLoader As TableDefinitionLoader = requester.GetTableLoader()
        Dim tableDef As BaseClasses.Data.TableDefinition = tableLoader.GetTableDefinition(tableName)
        Dim col As BaseClasses.Data.BaseColumn = tableDef.ColumnList.GetByAnyName(columName)
        Return col.Name
      Else

        Return fieldLabelText
      End If
    End Function
#End Region ' "public Function"

#Region "private Function"
#End Region ' "private Function"

  End Class
#End Region

#Region "ImlLiteral Class"
  ''' <summary>
  ''' ImlLiteral class. 
  ''' 
  ''' </summary>
  Friend Class ImlLiteral
    Inherits ImlBaseComponent

#Region "Member variables"
#End Region

#Region "Constructor"
    Friend Sub New()
      MyBase.New()
      Me.baseClassType = "Literal"
    End Sub
#End Region

#Region "Render Methods"
    Protected Overrides Sub RenderPrimaryTag()

      RenderPredecessor()

      RenderSuccessor()
    End Sub

    ''' <summary>
    ''' Same text handling as the label component. The passthrough step here is this class's
    ''' shadowing version, which writes only a few selected properties.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

      Dim lblText As String = Nothing
      If Me.cdfAttributes.IsPropertyExists("Text", True) Then
        lblText = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False)
        lblText = ImlLiteral.ParseFieldLabelText(lblText, Me, Me.cdfAttributes.TableName)
      End If

      AddIdAndRunat(Me.controlId)

      If Not IsNothing(lblText) Then
        uiWriter.AddAttribute("Text", lblText, True)
      End If
      ProcessPrimaryTagPassthroughAttributes(Me.GetFinalExlusions(Nothing), Nothing)

      uiWriter.RenderBeginTag("asp:" & Me.BaseClassType, False)

    End Sub

    ''' <summary>
    ''' Shadows the base method so that calls from within this class reach the narrowed
    ''' ProcessPassthroughAttributes override below.
    ''' </summary>
    Protected Overridable Shadows Sub ProcessPrimaryTagPassthroughAttributes(ByVal caseInSensitiveExclusions() As String, ByVal caseSensitiveExclusions() As String)
      Me.ProcessPassthroughAttributes(Nothing, caseInSensitiveExclusions, caseSensitiveExclusions)
    End Sub

    ''' <summary>
    ''' The exclusion arrays are ignored. Only properties whose lower-cased names are
    ''' enableviewstate, visible or mode are written, so any other designer property, including
    ''' Text, never comes out as a passthrough attribute.
    ''' </summary>
    Protected Overrides Overloads Sub ProcessPassthroughAttributes(ByVal controlId As String, ByVal caseInSensitiveExclusions() As String, ByVal caseSensitiveExclusions() As String)
      'As currently only enableviewstate, visible and mode need to be considered.
      Dim caseInSensitiveIncludes As String() = {"enableviewstate", "visible", "mode"}

      If Not IsNothing(cdfAttributes) Then
        Dim ChangedProperties As IDictionary = cdfAttributes.GetSortedProperties
        For Each Property1 As DictionaryEntry In ChangedProperties
          Dim name As String = CType(Property1.Key, String)
          If caseInSensitiveIncludes.Contains(name.ToLower) Then
            Me.ProcessASinglePassthroughAttribute(name, CType(Property1.Value, PassthroughValue))
          End If
        Next
      End If
    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
      uiWriter.WriteEndTag("asp:" & Me.BaseClassType)
      If (Me.ComponentName.ToLower = "copyrightmobile") Then
        uiWriter.WriteLine(GalvaVik.Tools.LicenseManager.GetEpilogue(DeviceSizeEnum.Small))
      ElseIf (Me.ComponentName.ToLower = "copyright") Then
        uiWriter.WriteLine(GalvaVik.Tools.LicenseManager.GetEpilogue(DeviceSizeEnum.Large))
      End If

    End Sub
#End Region

#Region "public Function"

    ''' <summary>
    ''' With the "%LANRODEX_DEFAULT%" marker, the table comes from cbftablename when it is given.
    ''' Otherwise it is the text before the first "%", or all the text if there is no "%". The field
    ''' is the text after the last "%", e.g. "%LANRODEX_DEFAULT%Orders%OrderDate" gives "Orders" and
    ''' "OrderDate". Any exception returns the input unchanged.
    ''' </summary>
    Friend Shared Overloads Function ParseFieldLabelText(ByVal fieldLabelText As String, ByVal requester As ImlBaseComponent, Optional ByVal cbftablename As String = "") As String
      Try
        If fieldLabelText.StartsWith("%LANRODEX_DEFAULT%") Then
          Dim parsedFieldLabelText As String = fieldLabelText.Substring("%LANRODEX_DEFAULT%".Length)
          Dim fieldName As String
          Dim uniqueTableName As String
          If String.IsNullOrEmpty(cbftablename) Then
            If parsedFieldLabelText.IndexOf("%") < 0 Then
              uniqueTableName = parsedFieldLabelText
            Else
              uniqueTableName = parsedFieldLabelText.Substring(0, parsedFieldLabelText.IndexOf("%"))
            End If
          Else
            uniqueTableName = cbftablename
          End If
          Dim tableName As String = TableNamingManager.GetTableNameFromTableUniqueName(uniqueTableName)
          ' With no "%" after the marker, the result is only the table name converted to a UI
          ' name, e.g. "%LANRODEX_DEFAULT%Orders" gives ConvertDBNameToUIName("Orders", True), and
          ' no column lookup is done.
          If parsedFieldLabelText.IndexOf("%") < 0 Then
            Return CommonUtils.ConvertDBNameToUIName(uniqueTableName, True)
          Else
            fieldName = parsedFieldLabelText.Substring(parsedFieldLabelText.LastIndexOf("%") + 1)
          End If
          ' Passes addDoubleQuote as False, so a plain label comes back without surrounding
          ' quotes.
          Return ParseFieldLabelText2(fieldName, requester, uniqueTableName, False)

        End If
      Catch ex As Exception
      End Try
      ' Text without the marker also reaches this line and is returned unchanged.
      Return fieldLabelText
    End Function

    ''' <summary>
    ''' Returns the column's display name when the column is found, or a UI name built from
    ''' fieldName when it is not. A label starting with "=" is turned into an EvaluateFormula call
    ''' expression in the application's code language. If the table lookup throws, fieldName is
    ''' returned as given.
    ''' </summary>
    Friend Shared Function ParseFieldLabelText2(ByVal fieldName As String, ByVal requester As ImlBaseComponent, ByVal tableUniqueName As String, ByVal addDoubleQuote As Boolean) As String
      Try

        Dim tableLoader As TableDefinitionLoader = requester.GetTableLoader()
        Dim tableDef As BaseClasses.Data.TableDefinition = tableLoader.GetTableDefinition(tableUniqueName)
        Dim col As BaseClasses.Data.BaseColumn = tableDef.ColumnList.GetByAnyName(fieldName)
        Dim label As String = ""
        If col Is Nothing Then
          label = CommonUtils.ConvertDBNameToUIName(fieldName, True)
        Else
          label = col.Name
          ' Only plain labels are truncated. A formula label is kept whole so that the expression
          ' built below stays complete.
          If (Not label.StartsWith("=")) Then
            'Truncate the label in case it is very long, so that ActiveX scripts do not get truncated
            CommonUtils.TruncateLabel(label)
          End If
        End If
        If label.StartsWith("=") Then

          Dim currentCodeLanguage As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
          ' Quotes are escaped for the target language. In C#, =Concat("A") becomes
          ' EvaluateFormula("=Concat(\"A\")", true). In VB it becomes
          ' EvaluateFormula("=Concat(""A"")", True).
          If (currentCodeLanguage = CodeLanguage.CSharp) Then
            label = label.Replace("""", "\""")
            label = "EvaluateFormula(""" & label & """, true)"

          Else
            label = label.Replace("""", """""")
            label = "EvaluateFormula(""" & label & """, True)"
          End If
        Else
          ' With addDoubleQuote, a plain label becomes a string literal, e.g. Order Date becomes
          ' "Order Date" with the quotes included. Formula labels never get the extra quotes.
          If addDoubleQuote Then
            label = """" & label & """"
          End If
        End If
        Return label
      Catch ex As Exception
        Return fieldName
      End Try
    End Function
#End Region


  End Class
#End Region

#Region "ImlFieldSort Class"
  ''' <summary>
  ''' ImlFieldSort class. 
  ''' 
  ''' </summary>
  Friend Class ImlFieldSort
    Inherits ImlBaseComponent

#Region "Constructor"
    Friend Sub New()
      MyBase.New()
      Me.baseClassType = "LinkButton"
    End Sub
#End Region

#Region "Render Methods"

    Protected Overrides Sub RenderPrimaryTag()

      RenderPredecessor()

      RenderSuccessor()
    End Sub


    ''' <summary>
    ''' Attribute order matters here. The passthrough attributes, minus Text, are queued first, then
    ''' the parsed Text, then a default CausesValidation, and all of them go out on the
    ''' asp:LinkButton begin tag.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

      AddIdAndRunat(Me.controlId)


      ProcessPrimaryTagPassthroughAttributes(GetFinalExlusions(New String() {"Text"}), Nothing)

      Dim lblText As String = Nothing
      If Me.cdfAttributes.IsPropertyExists("Text", True) Then
        lblText = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False)
        lblText = ImlLiteral.ParseFieldLabelText(lblText, Me, Me.cdfAttributes.TableName)
      End If

      If Not IsNothing(lblText) Then
        uiWriter.AddAttribute("Text", lblText, True)
      End If

      ' With no CausesValidation property, the sort link gets CausesValidation="False", so
      ' clicking it to sort does not trigger page validation. An explicit property is left to the
      ' passthrough step.
      If Not Me.cdfAttributes.IsPropertyExists("CausesValidation", True) Then
        uiWriter.AddAttribute("CausesValidation", "False", False)
      End If
      uiWriter.RenderBeginTag("asp:" & Me.BaseClassType, False)

    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)

      uiWriter.WriteEndTag("asp:" & Me.BaseClassType)

    End Sub

#End Region

  End Class
#End Region


End Namespace
