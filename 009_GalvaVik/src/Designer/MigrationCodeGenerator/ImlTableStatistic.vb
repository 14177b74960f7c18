Namespace Designer.MigrationCodeGenerator

  Friend Class ImlTableStatistic
    Inherits ImlComponent

    ' ImlTableStatistic renders itself
    Friend Sub New()
      MyBase.BaseClassType = "Label"
    End Sub

    ''' <summary>
    ''' Writes one self-closing asp:Label with the control id and the CDF attributes not listed in
    ''' Exclusions.
    ''' </summary>
    Protected Overrides Sub RenderPrimaryTag()

      AddIdAndRunat(Me.controlId)

      ' Render all the un-documented UI properties specified in CDF 
      ' Assuming an exclusion just for safety. the performance cost is negligible
      ProcessPrimaryTagPassthroughAttributes(Exclusions, Nothing)

      uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)

    End Sub

  End Class

End Namespace
