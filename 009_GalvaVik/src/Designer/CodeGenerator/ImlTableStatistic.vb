' Renders a table statistic as an asp Label with no children. It writes ID and runat, then the
' pass-through attributes, then the open and close tags.
Namespace Designer.CodeGenerator
Friend Class ImlTableStatistic
    Inherits ImlBaseComponent

    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "Label"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor()
        RenderSuccessor()
    End Sub


    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
        AddIdAndRunat(controlId)
        ' Uses the component's own Exclusions property; the exclusions argument is ignored.
        ProcessPrimaryTagPassthroughAttributes(Me.Exclusions, Nothing)

        Me.uiWriter.RenderBeginTag("asp:" + Me.BaseClassType, False)
    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        Me.uiWriter.WriteEndTag("asp:" + Me.BaseClassType)
    End Sub
End Class
End Namespace
