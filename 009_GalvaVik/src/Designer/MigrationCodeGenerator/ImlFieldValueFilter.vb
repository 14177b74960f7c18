' Generates a field value filter control whose ASP.NET tag type comes from the FieldDisplayStyle
' attribute, with DropDownList as the starting type. Drop-down lists get AutoPostBack True unless
' the component sets AutoPostBack itself. The file also holds a renderer for a date selector
' hyperlink and a check of the CalendarControl app option.
Imports System
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Globalization
Imports GalvaVik.Designer.Globalization

Namespace Designer.MigrationCodeGenerator
Class ImlFieldValueFilter
   Inherits ImlComponent

   Friend Sub New()
      MyBase.new()
      Me.BaseClassType = "DropDownList"
   End Sub
   Protected Overrides Sub RenderPrimaryTag()
      Try
         ' If reading FieldDisplayStyle throws, the type set by the constructor or by an earlier
         ' render is kept.
         Me.BaseClassType = Me.cdfAttributes.GetAttribute("FieldDisplayStyle", Nothing)

      Catch ex As Exception
      End Try

      AddIdAndRunat(Me.controlId)
      ProcessPrimaryTagPassthroughAttributes(Me.Exclusions, Nothing)
      ' The comparison is exact, so a display style spelled "dropdownlist" gets no AutoPostBack
      ' default.
      If (Me.BaseClassType = "DropDownList") AndAlso _
               Not Me.cdfAttributes.IsPropertyExists("AutoPostBack", False) Then
         uiWriter.AddAttribute("AutoPostBack", "True", False)

      End If
      ' Example: a FieldDisplayStyle of "ListBox" yields an asp:ListBox tag.
      uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)

   End Sub

   Private Sub RenderStandardDateSelectorLink()
      Dim controlId As String = Me.GetDateSelectorLinkId()

      AddIdAndRunat(controlId)
      uiWriter.AddAttribute("ControlToUpdate", Me.controlId, False)
      ' The link text defaults to the localized DS:Text, or to "select" when that string is empty
      ' or missing.
      If Not cdfAttributes.IsPropertyExists(controlId & ":Text", True) Then
         Dim defaultText As String = G10NRoutines.GetLocalizedString("DS:Text", New Hashtable)
         If Len(defaultText) < 1 Then defaultText = "select"
         uiWriter.AddAttribute("Text", defaultText, True)
      End If

      ' A link-specific Visible property skips this block; otherwise only a "false" from the
      ' general or the controlId-scoped Visible property hides the link.
      If Not Me.cdfAttributes.IsPropertyExists(controlId & ":Visible", True) Then
         Dim visibleValue As String = Nothing
         If Me.cdfAttributes.IsPropertyExists("Visible", True) Then
            visibleValue = Me.cdfAttributes.GetPropertyString("Visible", True, Nothing)
         ElseIf Me.cdfAttributes.IsPropertyExists(Me.controlId & ":Visible", True) Then
            visibleValue = Me.cdfAttributes.GetPropertyString(Me.controlId & ":Visible", True, Nothing)
         End If
         If Not IsNothing(visibleValue) Then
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

   '
   'RenderWithStandardDateSelectorLink: if the app is configured to generate an 
   'date-selector link, the 'CalendarControl' app option is non-NULL and not 'None'
   '
   Friend Overridable Function IsRendersWithDateSelectorLink() As Boolean
      Dim calendarControlValue As String
      calendarControlValue = CType(AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls", False), String)
      ' A missing option counts as allowed; only "none", in any letter case, returns False.
      If Not IsNothing(calendarControlValue) Then
         Select Case StringUtils.InvariantLCase(calendarControlValue)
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
      ' Example: controlId "Status" gives the link ID "StatusFvDsHyperLink".
      Return Me.controlId & "FvDsHyperLink"
   End Function

End Class
End Namespace
