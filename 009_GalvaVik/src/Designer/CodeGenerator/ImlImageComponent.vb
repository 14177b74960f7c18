' Renders an Image control. RenderPredecessor copies the CDF ImageUrl onto the pending tag, then
' lets the base write the opening tag with four attributes excluded. Child tags and the closing
' tag follow.
Namespace Designer.CodeGenerator
Friend Class ImlImageComponent
    Inherits ImlBaseComponent

    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "Image"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor()
        RenderChildTags()
        RenderSuccessor()
    End Sub

    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
        ' Starts empty so the Trim test below still works when the CDF has no ImageUrl.
        Dim imageUrl As String = ""
        Dim errMsg As String = ""
        ' Is the "ImageUrl" attribute present in the CDF
        If Me.cdfAttributes.IsAttributePresent("ImageUrl") Then
            ' Get the value of the ImageUrl attribute
            imageUrl = Me.cdfAttributes.GetAttribute("ImageUrl", Nothing)
        End If

        ' The caller's exclusions are ignored. Fields, CausesValidation, CommandName and Name are
        ' kept off the Image tag, and if the list fails, Nothing is passed.
        Dim passThroughExclusions() As String = Nothing
        Try
            Dim passThroughExclusionList As New ArrayList
            passThroughExclusionList.Add("Fields")
            passThroughExclusionList.Add("CausesValidation")
            passThroughExclusionList.Add("CommandName")
            passThroughExclusionList.Add("Name")
            passThroughExclusions = CType(passThroughExclusionList.ToArray(GetType(String)), String())
        Catch ex As Exception
        End Try
        ' A blank or whitespace-only URL adds nothing. The attribute is added before the base
        ' call, so it is placed on the Image's own tag.
        If (imageUrl.Trim <> "") Then
            ' Add the ImageUrl attribute to the Image control
            uiWriter.AddAttribute("ImageUrl", imageUrl, True)
        End If

        MyBase.RenderPredecessor(passThroughExclusions, True)
    End Sub

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        MyBase.RenderSuccessor(True)
    End Sub
End Class
End Namespace
