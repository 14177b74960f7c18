' Renders a field statistic as an asp Label, leaving primary-tag rendering entirely to the base
' component.
Namespace Designer.MigrationCodeGenerator
  Friend Class ImlFieldStatistic
    Inherits ImlComponent

    Friend Sub New()
      MyBase.BaseClassType = "Label"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
      MyBase.RenderPrimaryTag()
    End Sub

  End Class

End Namespace
