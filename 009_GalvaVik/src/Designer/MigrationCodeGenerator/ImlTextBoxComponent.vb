Namespace Designer.MigrationCodeGenerator

  Friend Class ImlTextBoxComponent
    Inherits ImlComponent

    Friend Sub New()
      MyBase.BaseClassType = "TextBox"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()

      Me.AddIdAndRunat(Me.controlId)

      ' If building the list throws, this stays Nothing and passthrough runs with no exclusions at
      ' all.
      Dim iniPropsExcl As String() = Nothing
      Dim iniProps As ArrayList
      Try
        iniProps = New ArrayList
        Dim str As String
        For Each str In Exclusions
          iniProps.Add(str)
        Next str
        ' CaseSensitive and Fields are CDF settings, not text box attributes, so they are never
        ' passed through.
        iniProps.Add("CaseSensitive")
        iniProps.Add("Fields")
        iniPropsExcl = DirectCast(iniProps.ToArray(GetType(System.String)), String())
      Catch e As Exception
      End Try

      ' Render all the un-documented UI properties specified in CDF 
      ' Assuming an exclusion just for safety. the performance cost is negligible
      ' While migrating some properties in CDF was left to the designers adding
      ' UI properties for tailored testing, in that case they can be undocumented,
      ' and we need to check for them only for a couple of fields (search filter,
      ' page size)
      ProcessPrimaryTagPassthroughAttributes(iniPropsExcl, Nothing)

      'to add javascript onkeyup attribute for text box if textbox is control PageSize
      addOnKeyUpToPageSizeTextBox(Me.controlId)
      ' The onkeyup attribute must be added before this call to land on the tag.
      uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)

    End Sub

    ''' <summary>
    ''' Returns True only when the feature is licensed, enabled in CDF, and the current CDF is the
    ''' shared Pagination.xml. Even then only CurrentPage and PageSize get the 1 to 999 handler.
    ''' </summary>
    Private Function addOnKeyUpToPageSizeTextBox(ByVal Control As String) As Boolean
      If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.IncrementDecrementButton) Then
        Return False
      End If

      If Not ApplicationFunctions.ShouldGenerateIncrementDecrementButtons(Me.CdfAttributes, False) Then
        Return False
      End If

      Dim cdfPathInSharedDirectory As String = SharedUtils.GetApplicationPath("Shared", "Pagination.xml")
      Dim currentCdfPath As String = InstanceDefinition.GetCdfPath()
      ' Paths are compared upper-cased, so a difference in case alone still matches.
      If BaseClasses.Utils.StringUtils.InvariantUCase(cdfPathInSharedDirectory).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(currentCdfPath)) Then
        If Control.Equals("CurrentPage") Then
          uiWriter.AddAttribute("onkeyup", "adjustPageSize(this, event.keyCode, " + 1.ToString() + ", " + 999.ToString() + ");", False)
        ElseIf Control.Equals("PageSize") Then
          uiWriter.AddAttribute("onkeyup", "adjustPageSize(this, event.keyCode, " + 1.ToString() + ", " + 999.ToString() + ");", False)
        End If
        Return True
      End If
      Return False
    End Function

  End Class

End Namespace
