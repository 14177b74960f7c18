' Renders a sort selector as an asp control whose type comes from the CDF FieldValueStyle
' attribute, defaulting to DropDownList. The open and close tags both use that type, and no child
' tags are written.
Namespace Designer.CodeGenerator
Friend Class ImlOrderSort
    Inherits ImlBaseComponent

    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "DropDownList"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor()
        RenderSuccessor()
    End Sub

    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
        Try
            ' BaseClassType is overwritten here and read again by RenderSuccessor, so the close
            ' tag matches. For example, ListBox gives asp:ListBox on both tags. If the lookup
            ' throws, the constructor's DropDownList stays.
            Me.BaseClassType = Me.cdfAttributes.GetAttribute("FieldValueStyle", "DropDownList")
        Catch ex As Exception

        End Try

        AddIdAndRunat(controlId)
        ProcessPrimaryTagPassthroughAttributes(Nothing, Nothing)

        Me.uiWriter.RenderBeginTag("asp:" + Me.BaseClassType, False)
    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        Me.uiWriter.WriteEndTag("asp:" + Me.BaseClassType)
    End Sub
End Class
End Namespace
