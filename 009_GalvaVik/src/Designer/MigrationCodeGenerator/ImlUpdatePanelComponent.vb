' Renders an update panel's children, wrapping them in an asp:UpdateProgress followed by a
' conditional asp:UpdatePanel when smooth panel update applies. The flag is recomputed at the
' start of each RenderPrimaryTag and kept in shared state, so readers of
' ShouldApplySmoothPanelUpdate see the result of the most recent render. Each construction
' replaces the shared postback button list, so names added through AddPostButtonButton last only
' until the next instance is created.
Namespace Designer.MigrationCodeGenerator

  Friend Class ImlUpdatePanelComponent
    Inherits ImlComponent

    Private Shared postbackButtonList As ArrayList

    Friend Sub New()
      postbackButtonList = New ArrayList()
      MyBase.BaseClassType = "UpdatePanel"
    End Sub

    Friend Shared Sub AddPostButtonButton(ByVal buttonName As String)
      ' Before any instance exists the list is Nothing and the name is not recorded.
      If Not IsNothing(postbackButtonList) Then
        postbackButtonList.Add(buttonName)
      End If
    End Sub

    Private Shared _ShouldApplySmoothPanelUpdate As Boolean = False
    Friend Shared ReadOnly Property ShouldApplySmoothPanelUpdate() As Boolean
      Get
        Return _ShouldApplySmoothPanelUpdate
      End Get
    End Property

    ''' <summary>
    ''' Applies only with the Ajax license feature, the page's SmoothPanelUpdate property equal to
    ''' "true" in any letter case, and the application option enabled; an absent option counts as
    ''' off.
    ''' </summary>
    Private Sub DetermineShouldApplySmoothPanelUpdate()
      If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) Then
        _ShouldApplySmoothPanelUpdate = False
        Exit Sub
      End If
      Dim isSmoothUpdatePanelSetInPage As Boolean = False
      Dim isSmoothUpdatePanelEnabledInOption As Boolean = False
      If Me.cdfAttributes.IsPropertyExists("SmoothPanelUpdate", True) AndAlso _
         Me.cdfAttributes.GetPropertyString("SmoothPanelUpdate", True, Nothing).ToLower() = "true" Then
        isSmoothUpdatePanelSetInPage = True
      End If

      If Not AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", False) Is Nothing Then
        isSmoothUpdatePanelEnabledInOption = AppInfoSettings.Current.GetOptionBoolean("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls", True)
      End If
      _ShouldApplySmoothPanelUpdate = (isSmoothUpdatePanelSetInPage AndAlso isSmoothUpdatePanelEnabledInOption)
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
      ' Must run first, because both wrapper checks below read the shared flag it sets.
      Me.DetermineShouldApplySmoothPanelUpdate()

      If ShouldApplySmoothPanelUpdate Then
        Me.uiWriter.WriteBeginTag("asp:UpdateProgress")
        Me.uiWriter.WriteAttribute("runat", "server")
        ' For controlId "Panel1" the progress id is "Panel1_UpdateProgress1", tied to the panel
        ' with id "Panel1" written below.
        Me.uiWriter.WriteAttribute("id", controlId + "_UpdateProgress1")
        Me.uiWriter.WriteAttribute("AssociatedUpdatePanelID", controlId)
        Me.uiWriter.WriteLine(">"C)
        Me.uiWriter.Indent += 1
        Me.uiWriter.WriteBeginTag("ProgressTemplate")
        Me.uiWriter.WriteLine(">"C)
        Me.uiWriter.Indent += 1
        Me.uiWriter.WriteLine("<div class=""ajaxUpdatePanel"">")
        Me.uiWriter.WriteEndTag("div")
        Me.uiWriter.WriteLine()
        Me.uiWriter.WriteLine("<div style="" position:absolute; padding:30px;"">")
        Me.uiWriter.Indent += 1
        Me.uiWriter.WriteBeginTag("img")
        Me.uiWriter.WriteAttribute("src", "../Images/updating.gif")
        Me.uiWriter.WriteAttribute("alt", "Updating")
        Me.uiWriter.Write("/")
        Me.uiWriter.WriteLine(">"C)
        Me.uiWriter.Indent -= 1
        Me.uiWriter.WriteEndTag("div")
        Me.uiWriter.WriteLine()
        Me.uiWriter.Indent -= 1
        Me.uiWriter.WriteEndTag("ProgressTemplate")
        Me.uiWriter.WriteLine()
        Me.uiWriter.Indent -= 1
        Me.uiWriter.WriteEndTag("asp:UpdateProgress")
        Me.uiWriter.WriteLine()
        Me.uiWriter.WriteLine("<asp:UpdatePanel runat=""server"" id=""" + Me.controlId + """ UpdateMode=""Conditional"">")
        ' This indent is undone after the children, when the closing tags are written.
        Me.uiWriter.Indent += 1
        Me.uiWriter.WriteLine("<ContentTemplate>")
      End If
      Me.RenderChildTags()
      If ShouldApplySmoothPanelUpdate Then
        Me.uiWriter.WriteLine("</ContentTemplate>")
        Me.uiWriter.Indent -= 1
        Me.uiWriter.WriteLine("</asp:UpdatePanel>")
      End If
    End Sub

    Protected Overrides Sub RenderUnboundControlTags()
      ' Unbound rendering emits only the children, with no progress or panel wrapper.
      Me.RenderChildTags()
    End Sub


  End Class

End Namespace
