' Acts as a tag-less container: rendering writes just its children, and a binding is always
' reported as present.
Namespace Designer.MigrationCodeGenerator
Class ImlInsertComponent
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
