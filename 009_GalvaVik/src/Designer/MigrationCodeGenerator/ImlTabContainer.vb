' Renders a tab container as an asp tag wrapped around its children only when the CDF PanelLayout
' is Tabbed; otherwise it emits the children directly, one indent deeper.
Namespace Designer.MigrationCodeGenerator

  Friend Class ImlTabContainer
    Inherits ImlComponent

    Friend Sub New()
      MyBase.BaseClassType = "TabContainer"
    End Sub

    Friend Overrides Sub RenderTags(ByVal writer As BaseClasses.Web.AspxTextWriter)
      uiWriter = writer
      Me.RenderStartComment()
      ' Both branches render the primary tag; only a bound SEARCHFILTER tag also gets an
      ' autocomplete extender.
      If Not IsBindingExisting() Then
        RenderPrimaryTag()
      Else
        Me.RenderPrimaryTag()
        If Me.ImlTagType = "SEARCHFILTER" Then ' Search Filters can have autocomplete
          Me.RenderAjaxAutoCompleteExtender()
        End If
      End If
      Me.RenderEndComment()
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
      ' Without the tab-container license feature or CDF attributes, children render with no
      ' wrapper and no extra indent.
      If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.TabContainers) OrElse IsNothing(CdfAttributes) Then
        Me.RenderChildTags()
        Return
      End If

      ' Stacked is the default; the check is case-insensitive, so "tabbed" also opens the wrapper.
      Dim panelLayout As String = "Stacked"
      If CdfAttributes.IsPropertyExists("PanelLayout", True) Then
        panelLayout = CdfAttributes.GetPropertyString("PanelLayout", True, Nothing)
      End If
      If BaseClasses.Utils.StringUtils.InvariantUCase(panelLayout).Equals("TABBED") Then
        AddIdAndRunat(Me.controlId)
        Me.uiWriter.RenderBeginTag("asp:" + Me.BaseClassType, True)
      End If
      Me.uiWriter.Indent += 1
      Me.RenderChildTags()
      Me.uiWriter.Indent -= 1
      If BaseClasses.Utils.StringUtils.InvariantUCase(panelLayout).Equals("TABBED") Then
        Me.uiWriter.RenderEndTag(True)
      End If
    End Sub

  End Class

End Namespace
