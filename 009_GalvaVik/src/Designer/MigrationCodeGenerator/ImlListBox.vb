' Generates a list box filter control. RenderPrimaryTag switches the tag type to ListBox before
' writing, so the DropDownList set in the constructor never reaches the output. It then writes the
' ID, the passthrough attributes and the asp:ListBox tag. The file also holds a renderer for a
' date selector hyperlink and a check of the CalendarControl app option.
Imports System
Imports System.Collections
Imports System.Web.UI
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Globalization
Imports GalvaVik.Designer.Globalization

Namespace Designer.MigrationCodeGenerator
Class ImlListBox
   Inherits ImlComponent

   Friend Sub New()
      MyBase.new()
      Me.BaseClassType = "DropDownList"
   End Sub

   Protected Overrides Sub RenderPrimaryTag()
      Try
         Me.BaseClassType = "ListBox"
      Catch ex As Exception
      End Try

      AddIdAndRunat(Me.controlId)
      ProcessPrimaryTagPassthroughAttributes(Me.Exclusions, Nothing)
      If (Me.BaseClassType = "DropDownList") AndAlso _
               Not Me.cdfAttributes.IsPropertyExists("AutoPostBack", False) Then
         uiWriter.AddAttribute("AutoPostBack", "True", False)

      End If
      uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)

      If Me.cdfAttributes.IsPropertyExists("Field", False) AndAlso _
                  Me.cdfAttributes.IsPropertyExists("InternalUse:Table", False) Then
         Dim tableName As String = Me.cdfAttributes.GetPropertyString("InternalUse:Table", False, Nothing)
         Dim colName As String = Me.cdfAttributes.GetPropertyString("Field", False, Nothing)
         Dim xmlColumnDef As SchemaManagement.ColumnDefinition = _
                  SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedColumnDefinition(tableName, colName)

         If Not (xmlColumnDef.Type = "Date") Then
            If xmlColumnDef.Type = "Credit Card Date" Then
            End If
         End If
      End If

   End Sub

   Private Sub RenderStandardDateSelectorLink()
      ' The hyperlink ID is controlId plus "FvDsHyperLink", and ControlToUpdate points the link at
      ' the list box's own ID.
      Dim controlId As String = Me.GetDateSelectorLinkId()

      AddIdAndRunat(controlId)
      uiWriter.AddAttribute("ControlToUpdate", Me.controlId, False)
      If Not cdfAttributes.IsPropertyExists(controlId & ":Text", True) Then
         Dim defaultText As String = G10NRoutines.GetLocalizedString("DS:Text", New Hashtable)
         ' Len treats Nothing as zero, so a missing localized DS:Text also falls back to "select".
         If Len(defaultText) < 1 Then defaultText = "select"
         uiWriter.AddAttribute("Text", defaultText, True)
      End If

      ' Visibility is copied only when no link-specific Visible property exists; the general
      ' Visible property is preferred over controlId:Visible.
      If Not Me.cdfAttributes.IsPropertyExists(controlId & ":Visible", True) Then
         Dim visibleValue As String = Nothing
         If Me.cdfAttributes.IsPropertyExists("Visible", True) Then
            visibleValue = Me.cdfAttributes.GetPropertyString("Visible", True, Nothing)
         ElseIf Me.cdfAttributes.IsPropertyExists(Me.controlId & ":Visible", True) Then
            visibleValue = Me.cdfAttributes.GetPropertyString(Me.controlId & ":Visible", True, Nothing)
         End If
         If Not IsNothing(visibleValue) Then
            ' Only "false", in any letter case, writes Visible False; every other value leaves the
            ' default.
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

      ' Written as a Selectors:FvDsHyperLink tag after the passthrough attributes for the link ID
      ' are added.
      uiWriter.RenderBeginAndEndTags("Selectors:FvDsHyperLink", False)

   End Sub

   '
   'RenderWithStandardDateSelectorLink: if the app is configured to generate an 
   'date-selector link, the 'CalendarControl' app option is non-NULL and not 'None'
   '
   Friend Overridable Function IsRendersWithDateSelectorLink() As Boolean
      Dim calendarControlValue As String
      calendarControlValue = CType(AppInfoSettings.Current.GetOptionValue("CalendarControl", "GeneralAppOptions/WebPageOptions/PageControls", False), String)
      ' Example: an option of "NONE" returns False, while a missing option or "Calendar With
      ' Button" returns True.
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
      Return Me.controlId & "FvDsHyperLink"
   End Function

End Class
End Namespace
