' Renders a link button through the base render. It adds CommandName "Redirect" when the component
' sets none and asks the base render to exclude the redirectURL attribute.
Imports System
Imports System.Collections

Namespace Designer.MigrationCodeGenerator
Class ImlLinkButton
   Inherits ImlComponent

   Friend Sub New()
      MyBase.new()
      Me.BaseClassType = "LinkButton"
   End Sub

   Protected Overrides Sub RenderPrimaryTag()

      If Not Me.cdfAttributes.IsPropertyExists("CommandName", True) Then
         uiWriter.AddAttribute("CommandName", "Redirect", False)
      End If

      Dim excludeAttrs As String()
      excludeAttrs = Nothing
      Try
         Dim exclusionList As New ArrayList
         exclusionList.Add("redirectURL")
         ' If building the exclusion array fails, Nothing is passed to the base render instead.
         excludeAttrs = DirectCast(exclusionList.ToArray(GetType(String)), String())

      Catch exp As Exception
      End Try

      MyBase.RenderPrimaryTag(excludeAttrs)
   End Sub

End Class
End Namespace
