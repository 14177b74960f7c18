' Renders a selection as an asp CheckBox, leaving primary-tag rendering entirely to the base
' component.
Namespace Designer.MigrationCodeGenerator

  Friend Class ImlSelection
    Inherits ImlComponent

    Friend Sub New()
      MyBase.BaseClassType = "CheckBox"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
      MyBase.RenderPrimaryTag()
    End Sub

  End Class

End Namespace
