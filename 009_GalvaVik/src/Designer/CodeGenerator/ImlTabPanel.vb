Imports GalvaVik.Designer.Cdf
Imports Parser
Namespace Designer.CodeGenerator
''' <summary>
''' Renders a BaseClasses:TabPanel wrapping a ContentTemplate. Its children are written as raw
''' markup between the two.
''' </summary>
Friend Class ImlTabPanel
    Inherits ImlBaseComponent

    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "TabPanel"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor()
        Me.uiWriter.WriteLine(Me.CurrentTag.GetFullChildTagsValue)
        RenderSuccessor()
    End Sub

    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
        ' Component can be rendered only if the feature is enabled.
        If Not (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.TabContainers)) Then
            Exit Sub
        End If

        ' If no CDF, do not render the component (maybe if no CDF we should render it, but a bare component?)
        ' NOTE: we could assume that this is being rendered in a page and hence the control is part of a page
        ' record definition, but we cannot assume that there is no cdf file until the code generator developers
        ' becomes error-free.
        If IsNothing(Me.cdfAttributes) Then
            Exit Sub
        End If

        ' The id is resolved and then run through ParseFieldLabelText with the table name. If it
        ' names no existing compositor, a panel whose parent tag is not GEN:TabContainer gets an
        ' error message.
        If Me.cdfAttributes.IsPropertyExists("ParentTabContainer", True) Then
            Dim compositorId As String
            Dim compon As ComponentAttributeGroup
            compositorId = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("ParentTabContainer", True), False)
            compositorId = ImlLiteral.ParseFieldLabelText(compositorId, Me, cdfAttributes.TableName)
            If (InstanceDefinition.IsCompositorExisting(compositorId)) Then
                compon = InstanceDefinition.GetCompositor(compositorId, False)
                If Not (compon Is Nothing) Then
                    If (compon.IsPropertyExists("PanelLayout", True)) Then
                    End If
                End If
            Else
                'display the error message here that accordion panel is not contained  an accordion tabs.  Generate a problem in the error page
                If Me.CurrentTag.Parent Is Nothing OrElse Me.CurrentTag.Parent.Name Is Nothing OrElse Me.CurrentTag.Parent.Name.ToUpper() <> "GEN:TABCONTAINER" Then
                    InsertInvalidTabMessage()
                End If
            End If
        End If

        'display the error message here that accordion panel is not contained  an accordion tabs.  Generate a problem in the error page
        If Me.CurrentTag.Parent Is Nothing OrElse Me.CurrentTag.Parent.Name Is Nothing OrElse Me.CurrentTag.Parent.Name.ToUpper() <> "GEN:TABCONTAINER" Then
            InsertInvalidTabMessage()
        End If

        ' Add ID and runat attributes
        AddIdAndRunat(controlId)

        ' Text and ParentTabContainer stay off the tag because Text is written as HeaderText
        ' instead.
        Dim passThroughExclusions() As String = Nothing
        Dim passThroughExclusionList As New ArrayList
        passThroughExclusionList.Add("Text")
        passThroughExclusionList.Add("ParentTabContainer")

        passThroughExclusions = CType(passThroughExclusionList.ToArray(GetType(String)), String())

        ProcessPrimaryTagPassthroughAttributes(passThroughExclusions, Nothing)

        ' HeaderText defaults to ComponentName, and a Text property, once resolved, replaces it.
        Dim panelText As String
        panelText = ComponentName
        If (Me.cdfAttributes.IsPropertyExists("Text", False)) Then
            panelText = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("Text", True), False)
        End If
        Me.uiWriter.AddAttribute("HeaderText", panelText, True)

        Me.uiWriter.RenderBeginTag("BaseClasses:" + Me.BaseClassType, False)

        ' ContentTemplate is opened here and closed in RenderSuccessor. RenderSuccessor has the
        ' same feature and CDF early exits, so a skipped begin also skips the end.
        Me.uiWriter.WriteFullBeginTag("ContentTemplate")

    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        ' Component can be rendered only if the feature is enabled.
        If Not (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.TabContainers)) Then
            Exit Sub
        End If

        ' If no CDF, do not render the component (maybe if no CDF we should render it, but a bare component?)
        ' NOTE: we could assume that this is being rendered in a page and hence the control is part of a page
        ' record definition, but we cannot assume that there is no cdf file until the code generator developers
        ' becomes error-free.
        If IsNothing(Me.cdfAttributes) Then
            Exit Sub
        End If

        ' Resolves the same compositor id as RenderPredecessor. The result does not change which
        ' end tags are written.
        If Me.cdfAttributes.IsPropertyExists("ParentTabContainer", True) Then
            Dim compositorId As String
            Dim compon As ComponentAttributeGroup
            compositorId = CommonUtils.GetResolvedValue(Me.cdfAttributes.GetProperty("ParentTabContainer", True), False)
            compositorId = ImlLiteral.ParseFieldLabelText(compositorId, Me, cdfAttributes.TableName)
            compon = InstanceDefinition.GetCompositor(compositorId, False)
            If Not (compon Is Nothing) Then
                If (compon.IsPropertyExists("PanelLayout", True)) Then
                End If
            End If
        End If

        Me.uiWriter.WriteEndTag("ContentTemplate")
        Me.uiWriter.WriteEndTag("BaseClasses:" + Me.BaseClassType)

    End Sub

    ''' <summary>
    ''' The location gives the layout file with .html replaced by .aspx. With no identifier, only
    ''' "in &lt;layout&gt;" is given.
    ''' </summary>
    Private Sub InsertInvalidTabMessage()
        Dim priMsg As String = "The <GEN:TabPanel> tags in these locations are not properly formatted.  <GEN:TabPanel> tags must be directly placed inside of <GEN:TabContainer> tag only."
        If CurrentTag.Identifier <> "" Then
            'use an element id and comment for the error, if the element id exists in the ASPX.
            DeploymentTools.InsertErrorMessage(priMsg, CurrentTag.Identifier & " in " & ASPCodeGenFunctions.CompDef.GetSelfAttribute("Layout", Nothing).Replace(".html", ".aspx"))
        Else
            'only use a comment for the error date, if there is no element id for this directive in the HTML.
            DeploymentTools.InsertErrorMessage(priMsg, ("in " & ASPCodeGenFunctions.CompDef.GetSelfAttribute("Layout", Nothing)).Replace(".html", ".aspx"))
        End If
    End Sub

End Class
End Namespace
