' Renders a field statistic as an asp Label through the base component's tag rendering. It keeps
' the Field and Table CDF attributes off the generated tag and writes no child tags.
Namespace Designer.CodeGenerator
Friend Class ImlFieldStatistic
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

        ' The caller's exclusions are replaced, not merged: only Field and Table are passed on. If
        ' building the list throws, Nothing is passed instead.
        Dim passThroughExclusions() As String = Nothing
        Try
            Dim passThroughExclusionList As New ArrayList
            passThroughExclusionList.Add("Field")
            passThroughExclusionList.Add("Table")
            passThroughExclusions = CType(passThroughExclusionList.ToArray(GetType(String)), String())
        Catch ex As Exception
        End Try
        MyBase.RenderPredecessor(passThroughExclusions, True)
    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        ' Always passes True to the base, whatever the caller passed.
        MyBase.RenderSuccessor(True)
    End Sub
End Class
End Namespace
