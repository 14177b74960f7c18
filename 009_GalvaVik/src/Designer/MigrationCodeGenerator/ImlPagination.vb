' Renders a pagination element as its primary control tag and, for display and page-size types, as
' a second footer control whose name the primary tag carries in an attribute. The CDF
' PaginationType chooses both the attribute that links the two controls and the footer's UI type,
' and PaginationDisplayStyle can override that type. For PageSize the footer is a TextBox followed
' by a required-field validator and a number validator, both pointing at that TextBox.
Namespace Designer.MigrationCodeGenerator

  Friend Class ImlPagination
    Inherits ImlComponent

    Friend Sub New()
      MyBase.BaseClassType = "CheckBox"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
      Dim PaginationType As String
      If (CdfAttributes.IsAttributePresent("PaginationType")) Then
        PaginationType = CdfAttributes.GetAttribute("PaginationType", Nothing)
      End If
      Dim BaseUIType As String
      ' An absent PaginationType stays Nothing, which VB compares as an empty string, so the
      ' footer defaults to Label and the Select below falls to Case Else.
      If (PaginationType = "PageSize") Then
        BaseUIType = "TextBox"
      Else
        BaseUIType = "Label"
      End If
      If (CdfAttributes.IsAttributePresent("PaginationDisplayStyle")) Then
        BaseUIType = CdfAttributes.GetAttribute("PaginationDisplayStyle", Nothing)
      End If

      ' render InitialValueControl
      ' spaces are not allowed in control names
      Dim attributeNamePrefix As String
      Dim controlName As String
      Dim initValueControl As String
      If CdfAttributes.IsAttributePresent("ControlName") Then
        initValueControl = CdfAttributes.GetAttribute("ControlName", Nothing)
        controlName = NamingPolicy.GetControlIdFromComponentName(initValueControl)
      Else
        ' Without ControlName the name joins the control id and the type chosen above, e.g.
        ' controlId "Pager" with Label gives "PagerLabel"; the Select below can still force a
        ' TextBox tag without changing this name.
        controlName = controlId + BaseUIType
      End If

      Select Case PaginationType
        Case "FirstPage"
          attributeNamePrefix = "FirstPageControlName"
        Case "PreviousPage"
          attributeNamePrefix = "PrevPageControlName"
        Case "NextPage"
          attributeNamePrefix = "NextPageControlName"
        Case "LastPage"
          attributeNamePrefix = "LastPageControlName"
        Case "CurrentPage"
          attributeNamePrefix = "CurrentPageControlName"
        Case "TotalPages"
          attributeNamePrefix = "TotalPagesControlName"
        Case "FirstItem"
          attributeNamePrefix = "FirstRecordControlName"
        Case "LastItem"
          attributeNamePrefix = "LastRecordControlName"
        Case "TotalItems"
          attributeNamePrefix = "TotalRecordsControlName"
        Case "PageSize"
          attributeNamePrefix = "PageSizeControlName"
          ' PageSize always renders a TextBox footer, even when PaginationDisplayStyle named
          ' another type.
          BaseUIType = "TextBox"
        Case Else
          attributeNamePrefix = Nothing
      End Select

      AddIdAndRunat(Me.controlId)
      If Not IsNothing(attributeNamePrefix) Then
        ' This attribute ties the primary control to the footer control's name; unknown types add
        ' no link.
        uiWriter.AddAttribute(attributeNamePrefix, GetControlNamePrefix() + controlName, False)
      End If

      Dim iniPropsExcl() As String = {attributeNamePrefix}
      ProcessPrimaryTagPassthroughAttributes(iniPropsExcl, Nothing)
      uiWriter.RenderBeginAndEndTags("asp:" + Me.BaseClassType, True)

      ' Navigation types such as FirstPage or NextPage, and unknown types, stop after the primary
      ' tag; only the value-showing types and PageSize get a footer control.
      If Not (PaginationType = "CurrentPage" OrElse _
              PaginationType = "TotalPages" OrElse _
              PaginationType = "FirstItem" OrElse _
              PaginationType = "LastItem" OrElse _
              PaginationType = "TotalItems" OrElse _
              PaginationType = "PageSize") Then
        Exit Sub
      End If

      ' render FooterControl
      AddIdAndRunat(controlName)
      ProcessPassthroughAttributes(controlName)

      uiWriter.RenderBeginAndEndTags("asp:" + baseUIType, True)

      If (PaginationType = "PageSize") Then
        Dim controlRequiredValid As String
        ' Validator ids extend the footer name, e.g. "PagerTextBox" gives
        ' "PagerTextBoxRequiredFieldValidator" and "PagerTextBoxNumberValidator".
        controlRequiredValid = controlName + "RequiredFieldValidator"
        AddIdAndRunat(controlRequiredValid)
        uiWriter.AddAttribute("ControlToValidate", GetControlNamePrefix() + controlName, False)
        ' The default message is added only when the CDF holds no ErrorMessage property keyed by
        ' this validator's id.
        If Not CdfAttributes.IsPropertyExists(controlRequiredValid & ":ErrorMessage", True) Then
          uiWriter.AddAttribute("ErrorMessage", "Page size must be a positive integer.", True)
        End If

        Dim iniPropsValid() As String = {"ControlToValidate"}
        ProcessPassthroughAttributes(controlRequiredValid, iniPropsValid, Nothing)
        uiWriter.RenderBeginAndEndTags("asp:" + "RequiredFieldValidator", False)

        Dim controlNumberValid As String
        controlNumberValid = controlName + "NumberValidator"
        AddIdAndRunat(controlNumberValid)

        uiWriter.AddAttribute("ControlToValidate", GetControlNamePrefix() + controlName, False)
        ' Zero decimal places and a minimum of 1 accept only positive whole numbers, matching the
        ' error message.
        uiWriter.AddAttribute("MaxDecimalPlaces", "0", False)
        uiWriter.AddAttribute("MinValue", "1", False)

        If Not CdfAttributes.IsPropertyExists(controlNumberValid & ":ErrorMessage", True) Then
          uiWriter.AddAttribute("ErrorMessage", "Page size must be a positive integer.", True)
        End If

        Dim iniPropsNumValid() As String = {"ControlToValidate", "MaxDecimalPlaces", "MinValue"}
        ProcessPassthroughAttributes(controlNumberValid, iniPropsNumValid, Nothing)

        uiWriter.RenderBeginAndEndTags("asp:" + "NumberValidator", True)

      End If

    End Sub

  End Class

End Namespace
