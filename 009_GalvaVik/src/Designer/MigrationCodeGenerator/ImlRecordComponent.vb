' Renders a record component as a nested, application-specific control tag around its child tags,
' optionally wrapped in an AJAX update panel. RenderPrimaryTag reads the table name, then writes
' the panel opening, the record control begin tag, the children, the matching end tags and the
' panel closing, in that order. The field noOfBeginTagsRendered counts the opened record tags so
' the end routine closes exactly that many and restores the indentation.
Imports System

Imports GalvaVik.Designer
Imports GalvaVik.UI
Imports GalvaVik.Ui.Designer.Cdf
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Web.UI

Namespace Designer.MigrationCodeGenerator

	Friend Class ImlRecordComponent 
		Inherits GalvaVik.Designer.MigrationCodeGenerator.ImlComponent
		''' <summary>
		''' Starts empty, so a component without a Table attribute renders nothing.
		''' </summary>
		Private table As String = ""
		Private noOfBeginTagsRendered As Integer = 0

        Friend Sub New()
			BaseClassType = "Row"
		End Sub

		''' <summary>
		''' Render the controls attributes inline.
		''' </summary>
		Protected Overrides Sub RenderPrimaryTag()
            Dim smoothpanelupdate As Boolean
			Dim noTableAttributionErrorMsg As String = ""
			If (Me.cdfAttributes.IsAttributePresent("Table")) Then
				table = cdfAttributes.GetAttribute("Table", Nothing)
			Else
				noTableAttributionErrorMsg += " Table"
			End If
			If (Not IsNothing(table)) Then
				'If the table name is an empty string, don't render anything.
				If (table.Trim() = "") Then
					Return
				End If
				
				' Reset on each render so the end routine closes only the tags opened in this
				' call.
				noOfBeginTagsRendered = 0

				smoothpanelupdate =Me.cdfAttributes.IsPropertyExists("SmoothPanelUpdate", True)
				
				' The update panel is used only when the application option is on and the
				' component's SmoothPanelUpdate property exists and is not "false" in any letter
				' case; the same test is repeated after the children so the opening and closing
				' match.
				If CType(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", False), Boolean) Then
					If (smoothpanelupdate AndAlso (Not StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("SmoothPanelUpdate", True, Nothing)).Equals(StringUtils.InvariantUCase("false"))))
						RenderStartAjaxUpdatePanel()
					End If
				End If

				RenderRecordControlNestingBegin()
                    RenderChildTags()
                RenderRecordControlNestingEnd()
                
                If CType(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", False), Boolean) Then
                    If (smoothpanelupdate AndAlso (Not StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString("SmoothPanelUpdate", True, Nothing)).Equals(StringUtils.InvariantUCase("false"))))
                        RenderEndAjaxUpdatePanel()
                    End If
                End If

            End If
		End Sub

		Protected Overrides Sub RenderEndAjaxUpdatePanel()
			' Without the Ajax license feature nothing is closed.
			If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) Then Return
            ' Writes nothing for the v3_5 and v4_0 frameworks; only other framework values get the
            ' closing ContentTemplate and UpdatePanel tags, each followed by an indent decrease.
            If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                ' Do nothing
            ElseIf AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                Return
            Else
                Me.uiWriter.WriteLine()
                Me.uiWriter.WriteEndTag("ContentTemplate")
                Dim xx As Integer = 0
                Me.uiWriter.WriteLine()
                Me.uiWriter.Indent -= 1
                Me.uiWriter.WriteEndTag("asp:UpdatePanel")
                Me.uiWriter.Indent -= 1
                Me.uiWriter.WriteLine()
            End If
		End Sub
		

		Private Sub RenderRecordControlNestingBegin()
			Dim recordControlId As String = GetRecordControlId(noOfBeginTagsRendered)

			AddIdAndRunat(recordControlId)
			' The outermost level uses the component's own id and therefore its primary
			' passthrough attributes; deeper levels get the attributes keyed by their own id.
			If (recordControlId = Me.controlId) Then
				ProcessPrimaryTagPassthroughAttributes(Me.Exclusions, Nothing)
			Else
				ProcessPassthroughAttributes(recordControlId, Me.Exclusions, Nothing)
			End If

			
			' The tag name is the application name, a colon and the control class name derived
			' from ComponentName.
			uiWriter.RenderBeginTag(ApplicationFunctions.GetApplicationName() + ":" + NamingPolicy.GetControlClassName(Me.ComponentName), True)
			Me.uiWriter.Indent += 1
			noOfBeginTagsRendered += 1

		End Sub


		Private Sub RenderRecordControlNestingEnd()
			' Closes one end tag per counted begin tag, undoing each indent increase.
			While noOfBeginTagsRendered <> 0
				uiWriter.Indent -= 1
				uiWriter.RenderEndTag(True)
				noOfBeginTagsRendered -= 1
			End While
		End Sub

		Private Function GetRecordControlId(controlNestingLevel As Integer) As String
            ' Level 0 returns controlId unchanged; level 2 for controlId "Orders" gives
            ' "OrdersRow2".
            If controlNestingLevel = 0 Then
            	Return controlId 
            Else
            	Return controlId & "Row" & controlNestingLevel
            End If
		End Function

		Private Function GetTableControlId() As String
			Return controlId & "TableControl"
		End Function

	End Class

End Namespace
