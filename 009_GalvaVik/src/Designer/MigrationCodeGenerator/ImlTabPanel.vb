' Renders a tab panel as an asp:TabPanel with a ContentTemplate around its children when its
' parent tab container's layout is Tabbed, and renders the children bare otherwise. The layout
' comes from the parent container's compositor rather than the panel's own attributes, so panel
' and container read the same PanelLayout setting that ImlTabContainer checks.
Imports GalvaVik.Designer.Cdf
Namespace Designer.MigrationCodeGenerator

  Friend Class ImlTabPanel
    Inherits ImlComponent

    Friend Sub New()
      MyBase.BaseClassType = "TabPanel"
    End Sub

    Friend Overrides Sub RenderTags(ByVal writer As BaseClasses.Web.AspxTextWriter)
      uiWriter = writer
      Me.RenderStartComment()
      If Not IsBindingExisting() Then
        RenderPrimaryTag()
      Else
        Me.RenderPrimaryTag()
        If Me.ImlTagType = "SEARCHFILTER" Then ' SearchFilter can have autocomplete ( point query)
          Me.RenderAjaxAutoCompleteExtender()
        End If
      End If
      Me.RenderEndComment()
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
      Dim parentLayout As String = "Stacked"
      If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.TabContainers) OrElse IsNothing(CdfAttributes) Then
        Me.RenderChildTags()
      Else
        If Me.cdfAttributes.IsPropertyExists("ParentTabContainer", True) Then
          ' The ParentTabContainer value is resolved and parsed as label text to get the container
          ' name; if no compositor or PanelLayout is found, the layout stays Stacked.
          Dim TabContainerName As String = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("ParentTabContainer", True), False)
          TabContainerName = ImlLiteral.ParseFieldLabelText(TabContainerName, Me, Me.cdfAttributes.TableName)
          Dim compositor As ComponentAttributeGroup = InstanceDefinition.GetCompositor(TabContainerName, False)
          If Not compositor Is Nothing AndAlso compositor.IsPropertyExists("PanelLayout", True) Then
            parentLayout = compositor.GetPropertyString("PanelLayout", True, Nothing)
          End If
        End If
        If BaseClasses.Utils.StringUtils.InvariantUCase(parentLayout).Equals("TABBED") Then
          Me.uiWriter.Indent += 2
          Me.uiWriter.WriteBeginTag("asp:TabPanel")
          Me.uiWriter.WriteAttribute("runat", "server")
          Me.uiWriter.WriteAttribute("id", Me.ComponentName)
          ' The tab header defaults to the component name and is replaced by the resolved Text
          ' property when present.
          Dim tab_text As String = Me.ComponentName
          If Me.cdfAttributes.IsPropertyExists("Text", False) Then
            tab_text = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False)
          End If
          Me.uiWriter.WriteAttribute("HeaderText", tab_text, True)
          Me.uiWriter.WriteLine(">"C)
          Me.uiWriter.Indent += 3
          Me.uiWriter.WriteFullBeginTag("ContentTemplate")
        End If
        RenderChildTags()

        If BaseClasses.Utils.StringUtils.InvariantUCase(parentLayout).Equals("TABBED") Then
          ' These steps (−1, −3, −1) undo the +2 and +3 applied when opening, so the writer's
          ' indent is unchanged for following components.
          Me.uiWriter.Indent -= 1
          Me.uiWriter.WriteLine()
          Me.uiWriter.Indent -= 3
          Me.uiWriter.WriteEndTag("ContentTemplate")
          Me.uiWriter.WriteEndTag("asp:TabPanel")
          Me.uiWriter.Indent -= 1
          Me.uiWriter.WriteLine()
        End If
      End If
    End Sub
  End Class

End Namespace
