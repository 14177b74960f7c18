Namespace Designer.CodeGenerator
Friend Class ImlPushButton
    Inherits ImlBaseComponent

    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "Button"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor()
        RenderChildTags()
        RenderSuccessor()
    End Sub

    ''' <summary>
    ''' A button with no CommandName in the CDF gets CommandName="Redirect", added before the base
    ''' call so it lands on this tag. redirectURL and RedirectStyle are kept off the tag: the page's
    ''' code answers the Redirect command with the page, and the pop-up and new window styles open it
    ''' in the browser instead (RenderRedirectStyle). The exclusions argument is ignored.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
        If Not (Me.cdfAttributes.IsPropertyExists("CommandName", True)) Then
            Me.uiWriter.AddAttribute("CommandName", "Redirect", False)
        End If
        RenderRedirectStyle()

        Dim passThroughExclusions() As String = Nothing
        Try
            Dim passThroughExclusionList As New ArrayList
            passThroughExclusionList.Add("redirectURL")
            passThroughExclusionList.Add("RedirectStyle")
            passThroughExclusions = CType(passThroughExclusionList.ToArray(GetType(String)), String())
        Catch ex As Exception
        End Try
        MyBase.RenderPredecessor(passThroughExclusions, True)
    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        MyBase.RenderSuccessor(True)
    End Sub
End Class
End Namespace
