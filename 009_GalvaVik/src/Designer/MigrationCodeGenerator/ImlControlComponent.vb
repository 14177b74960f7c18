' Renders no tag of its own, only its child tags, and always reports that a binding exists.
Namespace Designer.MigrationCodeGenerator
Class ImlControlComponent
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
