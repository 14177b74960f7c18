' Renders a button through the base render, first adding CommandName "Redirect" when the component
' sets no CommandName of its own.
Imports System.Web.UI

Namespace Designer.MigrationCodeGenerator
Class ImlPushButton
   Inherits ImlComponent

   Friend Sub New()
      MyBase.new()
      Me.BaseClassType = "Button"
   End Sub

   Protected Overrides Sub RenderPrimaryTag()
      If Not Me.cdfAttributes.IsPropertyExists("CommandName", True) Then
         uiWriter.AddAttribute("CommandName", "Redirect", False)
      End If

      MyBase.RenderPrimaryTag()
   End Sub
End Class
End Namespace
