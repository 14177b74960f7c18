Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Parser
Namespace Designer.CodeGenerator
''' <summary>
''' Renders a BaseClasses:TabContainer. Its children are written as raw markup through
''' GetFullChildTagsValue, not rendered as components.
''' </summary>
Friend Class ImlTabContainer
    Inherits ImlBaseComponent

    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "TabContainer"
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

        ' Add ID and runat attributes
        AddIdAndRunat(controlId)

        ' This list is empty, so every CDF attribute passes through.
        Dim passThroughExclusions() As String = Nothing
        Dim passThroughExclusionList As New ArrayList
        passThroughExclusions = CType(passThroughExclusionList.ToArray(GetType(String)), String())

        Me.ProcessPrimaryTagPassthroughAttributes(passThroughExclusions, Nothing)

        Me.uiWriter.RenderBeginTag("BaseClasses:" + Me.BaseClassType, False)

        'Report an error if the open tag has other child components besides a TabPanel, Text,or spaces
        If Me.CurrentTag.ChildTags IsNot Nothing Then
            For Each childTag As Tag In Me.CurrentTag.ChildTags
                If (childTag.TagType = TagType.CData) Then
                    If childTag.Value.Trim() <> "" Then
                        'display the error message here that only spaces are allowed, as well as only accordion panel tags.  Generate a problem in the error page
                        InsertInvalidTabMessage()
                    End If
                ElseIf (childTag.TagType = TagType.OPEN) Then
                    If childTag.Name.ToUpper() <> "GEN:TABPANEL" AndAlso childTag.Name.ToUpper() <> "ASP:TABPANEL" Then
                        'display the error message here that only accordion panel tags are allowed, as well as only accordion panel tags.  Generate a problem in the error page
                        InsertInvalidTabMessage()
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' The location gives the layout file with .html replaced by .aspx. For example, identifier
    ''' "Tab1" and layout "Orders.html" give "Tab1 in Orders.aspx". With no identifier, only "in
    ''' &lt;layout&gt;" is given.
    ''' </summary>
    Private Sub InsertInvalidTabMessage()
        Dim priMsg As String = "The <GEN:TabContainer> tags in these locations are not properly formatted.  <GEN:TabContainer> tags must directly contain <GEN:TabPanel> tags only."
        If CurrentTag.Identifier <> "" Then
            'use an element id and comment for the error, if the element id exists in the ASPX.
            DeploymentTools.InsertErrorMessage(priMsg, CurrentTag.Identifier & " in " & ASPCodeGenFunctions.CompDef.GetSelfAttribute("Layout", Nothing).Replace(".html", ".aspx"))
        Else
            'only use a comment for the error date, if there is no element id for this directive in the HTML.
            DeploymentTools.InsertErrorMessage(priMsg, ("in " & ASPCodeGenFunctions.CompDef.GetSelfAttribute("Layout", Nothing)).Replace(".html", ".aspx"))
        End If
    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        Me.uiWriter.WriteEndTag("BaseClasses:" + Me.BaseClassType)
    End Sub
End Class
End Namespace
