' Renders only its child tags, with no tag of its own, and always reports that a binding exists.
Namespace Designer.MigrationCodeGenerator
Class ImlGroupComponent
   Inherits ImlComponent

   Public Sub New()
      ' No rendered tags.
   End Sub

   Protected Overrides Sub RenderPrimaryTag()
      RenderChildTags()
   End Sub

   Friend Overrides Function IsBindingExisting() As Boolean
      Return True
   End Function
End Class
End Namespace
