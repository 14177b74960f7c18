' Renders nothing at all. RenderPrimaryTag calls the two overrides below, and both are empty, so
' no tag, attribute or child markup is written.
Namespace Designer.CodeGenerator
Friend Class ImlDoNothing
    Inherits ImlBaseComponent

    Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor()
        RenderSuccessor()
    End Sub


    ''' <summary>
    ''' Both arguments are ignored, and the base version is never called.
    ''' </summary>
    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
    End Sub
End Class
End Namespace
