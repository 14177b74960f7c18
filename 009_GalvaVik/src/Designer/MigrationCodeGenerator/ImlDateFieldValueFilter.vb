' Generates a date filter text box and, for date columns, the calendar markup that goes with it.
' RenderPrimaryTag writes the text box with default Columns, AutoPostback and style values unless
' the component sets its own. It then asks IsFieldDateType and IsRendersWithDateSelectorLink
' whether a calendar is wanted. IsFieldDateType resolves the bound column through GetTableObject
' and GetColumnObject, using the Table or InternalUse:Table property and the Field property.
' RenderAjaxDateSelectorLink reads the CalendarControl app option to choose between no calendar,
' an extender alone, or an extender tied to an image button.
Imports System
Imports System.Collections
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Designer.Globalization
Imports GalvaVik.Designer.SchemaManagement.Common

Namespace Designer.MigrationCodeGenerator
Class ImlDateFieldValueFilter
   Inherits ImlComponent

   Friend Sub New()
      MyBase.new()
      Me.BaseClassType = "TextBox"
   End Sub

   Protected Overrides Sub RenderPrimaryTag()
      ' The calling function (e.g. RenderTableContentDataControls) will take care of the
      'validator
      AddIdAndRunat(Me.controlId)
      ' Passthrough attributes are added before the defaults below, which are checked against the
      ' component's properties rather than against the writer.
      ProcessPrimaryTagPassthroughAttributes(Me.Exclusions, Nothing)

      If Not Me.cdfAttributes.IsPropertyExists("Columns", True) Then
         uiWriter.AddAttribute("Columns", "14", False)
      End If

      If Not Me.cdfAttributes.IsPropertyExists("AutoPostback", True) Then
         uiWriter.AddAttribute("AutoPostback", "False", False)
      End If

      If Not Me.cdfAttributes.IsPropertyExists("style", True) Then
         uiWriter.AddAttribute("style", "vertical-align:middle", True)
      End If

      ' With the BaseClassType set in the constructor, this writes an asp:TextBox tag.
      uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)

      ' Okay, now that the Textbox has been rendered, we also need to generate the date-selector
      ' link in the standard GalvaVik style: a hyperlink with the calendar image in a GIF file.
      If Me.IsFieldDateType() AndAlso Me.IsRendersWithDateSelectorLink() Then
         ' Puts the calendar markup on its own line after the text box tag.
         uiWriter.WriteLine()
         RenderAjaxDateSelectorLink()
      End If
   End Sub

   Private Sub RenderStandardDateSelectorLink()
      ' Unlike the calendar IDs, this link ID carries no control name prefix.
      Dim controlId As String = Me.GetDateSelectorLinkId()

      AddIdAndRunat(controlId)
      uiWriter.AddAttribute("ControlToUpdate", Me.controlId, False)
      ' The default link text comes from the localized DS:Text string; Len treats Nothing as zero,
      ' so an empty or missing string falls back to "select".
      If Not cdfAttributes.IsPropertyExists(controlId & ":Text", True) Then
         Dim defaultText As String = G10NRoutines.GetLocalizedString("DS:Text", New Hashtable)
         If Len(defaultText) < 1 Then defaultText = "select"
         uiWriter.AddAttribute("Text", defaultText, True)
      End If

      ' A link-specific Visible property takes precedence and is left to passthrough processing;
      ' otherwise the general Visible property decides, then controlId:Visible.
      If Not Me.cdfAttributes.IsPropertyExists(controlId & ":Visible", True) Then
         Dim visibleValue As String = Nothing
         If Me.cdfAttributes.IsPropertyExists("Visible", True) Then
            visibleValue = Me.cdfAttributes.GetPropertyString("Visible", True, Nothing)
         ElseIf Me.cdfAttributes.IsPropertyExists(Me.controlId & ":Visible", True) Then
            visibleValue = Me.cdfAttributes.GetPropertyString(Me.controlId & ":Visible", True, Nothing)
         End If
         If Not IsNothing(visibleValue) Then
            ' Only "false", in any letter case, hides the link; "true" and every other value write
            ' nothing.
            Select Case StringUtils.InvariantLCase(visibleValue)
               Case "true"
                  ' Don't need to write out some huge token here.
               Case "false"
                  uiWriter.AddAttribute("Visible", "False", False)
               Case Else
                  ' Don't need to write out some huge token here.
            End Select
         End If
      End If

      ProcessPassthroughAttributes(controlId, Me.Exclusions, Nothing)

      uiWriter.RenderBeginAndEndTags("Selectors:FvDsHyperLink", False)

   End Sub

   Private Sub RenderAjaxDateSelectorLink()

      ' When the app targets framework v2.0, no calendar markup is written.
      If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v2_0 Then Exit Sub
      If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v2_0 Then Exit Sub

      Dim calendarControlValue As String
      Dim CalendarExtendarId As String, CalendarImageButtonId As String
      Dim rendersPopupButton As Boolean = False

      CalendarExtendarId = GetAjaxDateSelectorLinkId()
      CalendarImageButtonId = GetAjaxDateSelectorImageButtonId()

      calendarControlValue = CType(AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls", False), String)
      If Not IsNothing(calendarControlValue) Then
         ' Example: "None" exits with nothing written; "Calendar With Button" writes an image
         ' button and links it through PopupButtonID; any other value, or a missing option, writes
         ' the extender alone.
         Select Case StringUtils.InvariantLCase(calendarControlValue)
            Case "none"
               Exit Sub
            Case "calendar with button"
               uiWriter.WriteBeginTag("asp:ImageButton")
               uiWriter.WriteAttribute("runat", "server")
               uiWriter.WriteAttribute("ID", CalendarImageButtonId)
               uiWriter.WriteAttribute("ImageUrl", "~/Images/DateSelector.gif")
               uiWriter.WriteAttribute("CausesValidation", "false")
               uiWriter.WriteLine(">"c)      ' end the beginning tag of the ImageButton
               uiWriter.WriteEndTag("asp:ImageButton")
               rendersPopupButton = True
            Case Else
               ' Don't need to write out some huge token here.
         End Select
      End If

      ' Don't render Extender if selection = None
      uiWriter.WriteBeginTag("Selectors:CalendarExtendarClass")
      uiWriter.WriteAttribute("runat", "server")
      uiWriter.WriteAttribute("ID", CalendarExtendarId)
      ' Example: if GetControlNamePrefix returns "Pre" and controlId is "OrderDate", the target is
      ' "PreOrderDate", the extender ID is "PreOrderDateCalenderExtender" and the button ID is
      ' "PreOrderDatePopupButton".
      uiWriter.WriteAttribute("TargetControlID", Me.GetControlNamePrefix() + Me.controlId)
      uiWriter.WriteAttribute("CssClass", "MyCalendar")
      If rendersPopupButton Then
         uiWriter.WriteAttribute("PopupButtonID", CalendarImageButtonId)
      End If
      uiWriter.WriteLine(">"c)      ' end the beginning tag of the CalendarExtendar
      uiWriter.WriteEndTag("Selectors:CalendarExtendarClass")

   End Sub

   '
   'RenderWithStandardDateSelectorLink: if the app is configured to generate an 
   'date-selector link, the 'CalendarControl' app option is non-NULL and not 'None'
   '
   Friend Overridable Function IsRendersWithDateSelectorLink() As Boolean
      ' Returns False only when the CalendarControl option equals "None"; every other value allows
      ' the calendar.
      If AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls", False) = "None" Then
         Return False
      Else
         Return True
      End If
   End Function

   Private Function GetDateSelectorLinkId() As String
      Return Me.controlId & "FvDsHyperLink"
   End Function

   Private Function GetAjaxDateSelectorLinkId() As String
      Return Me.GetControlNamePrefix() + Me.controlId & "CalenderExtender"
   End Function

   Private Function GetAjaxDateSelectorImageButtonId() As String
      Return Me.GetControlNamePrefix() + Me.controlId & "PopupButton"
   End Function
   Private Function GetTableObject() As BaseClasses.Data.TableDefinition
      Dim tableName As String = Nothing
      Try
         ' Table wins over InternalUse:Table; if neither is set, the name is empty, or loading
         ' throws, the result is Nothing.
         If Me.cdfAttributes.IsPropertyExists("Table", False) Then
            tableName = Me.cdfAttributes.GetPropertyString("Table", True, Nothing)
         ElseIf Me.cdfAttributes.IsPropertyExists("InternalUse:Table", False) Then
            tableName = Me.cdfAttributes.GetPropertyString("InternalUse:Table", True, Nothing)
         End If
         If Len(tableName) > 0 Then
            Dim tableLoader As TableDefinitionLoader
            Dim tableDefinition As BaseClasses.Data.TableDefinition
            tableLoader = Me.GetTableLoader()
            tableDefinition = tableLoader.GetTableDefinition(tableName)
            Return tableDefinition
         End If
      Catch
      End Try
      Return Nothing
   End Function

   Private Function GetColumnObject() As BaseClasses.Data.BaseColumn
      Dim tableDefinition As BaseClasses.Data.TableDefinition
      Dim colName As String = Nothing
      Try
         tableDefinition = Me.GetTableObject()
         If Not IsNothing(tableDefinition) Then
            If Me.cdfAttributes.IsPropertyExists("Field", False) Then
               colName = Me.cdfAttributes.GetPropertyString("Field", True, Nothing)
            End If
            ' Look up the internal names and the external names for the columns (prefix)
            ' Note: The internal name hash doesn't contain the clone names. Therefore we look for it in
            '  the external hash.
            Dim dataColumn As BaseClasses.Data.BaseColumn = Nothing
            ' For tables, the any-name lookup is tried only when the internal-name lookup finds
            ' nothing.
            If tableDefinition.TableType <> BaseClasses.Data.TableDefinition.TableTypes.VIEW Then
               dataColumn = tableDefinition.ColumnList.GetByInternalName(colName)
               If IsNothing(dataColumn) Then
                  dataColumn = tableDefinition.ColumnList.GetByAnyName(colName)
               End If
            Else
               ' Views don't have an internal list at all.
               dataColumn = tableDefinition.ColumnList.GetByAnyName(colName)
            End If
            ' Any exception during the lookup yields Nothing, as does a missing table.
            Return dataColumn
         End If
      Catch
      End Try
      Return Nothing
   End Function

   Private Function IsFieldDateType() As Boolean
      ' by the table object and the column object
      Dim dataColumn As BaseClasses.Data.BaseColumn

      dataColumn = GetColumnObject()
      ' True only for a found column whose value type is DateTime and whose database type is not a
      ' time type, so time-only columns get no calendar.
      If Not IsNothing(dataColumn) AndAlso dataColumn.IsColumnValueTypeDateTime() Then
         If BaseClasses.Data.DataTypes.IsDbTypeTime(dataColumn.DbDataType) Then
            Return False
         Else
            Return True
         End If
      End If
      Return False

   End Function
End Class
End Namespace
