' Writes nothing for itself beyond its child tags, and its IsBindingExisting always returns True.
Imports System
Imports System.Web.UI

Namespace Designer.MigrationCodeGenerator
Class ImlTemplateComponent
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
