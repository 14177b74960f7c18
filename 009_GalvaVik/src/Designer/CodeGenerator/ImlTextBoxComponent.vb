' Renders an asp TextBox and, after its close tag, an optional RequiredFieldValidator tied to it.
' The TextBox gets ID and runat, its pass-through attributes minus the component's exclusions and
' CaseSensitive and Fields, and an onkeyup handler when it belongs to the shared pagination CDF.
' The validator is written only when GenerateValidator allows it and the CDF has an Enabled
' property for it that is not FALSE. The validator's settings are all read from CDF properties
' named with the validator's id as prefix.
Namespace Designer.CodeGenerator
Friend Class ImlTextBoxComponent
    Inherits ImlBaseComponent

    Friend Sub New()
        MyBase.New()
        Me.BaseClassType = "TextBox"
    End Sub

    Protected Overrides Sub RenderPrimaryTag()
        RenderPredecessor()
        RenderSuccessor()
        ' The validator comes after RenderSuccessor, so it is a sibling of the TextBox, not nested
        ' in it.
        If Me.IsRendersValidatorControls() Then
            Me.RenderStandardRequiredFieldValidator()
        End If
    End Sub


    Friend Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
        AddIdAndRunat(controlId)

        Dim passThroughExclusions() As String = Nothing
        Try
            Dim passThroughExclusionList As New ArrayList
            Dim exclusion As String
            ' Me.Exclusions is copied first, then two names are added. If this throws, for example
            ' when Exclusions is Nothing, passThroughExclusions stays Nothing.
            For Each exclusion In Me.Exclusions
                passThroughExclusionList.Add(exclusion)
            Next
            passThroughExclusionList.Add("CaseSensitive")
            passThroughExclusionList.Add("Fields")
            passThroughExclusions = CType(passThroughExclusionList.ToArray(GetType(String)), String())
        Catch ex As Exception
        End Try
        ProcessPrimaryTagPassthroughAttributes(passThroughExclusions, Nothing)
        ' Runs before RenderBeginTag so that any onkeyup attribute it adds lands on the TextBox
        ' tag.
        addOnKeyUpToPageSizeTextBox(controlId)
        Me.uiWriter.RenderBeginTag("asp:" + Me.BaseClassType, False)
    End Sub

    ''' <summary>
    ''' Defaults to True. Only a value that Boolean.Parse accepts can turn it off. A value such as
    ''' "no" throws, is swallowed, and leaves validators on.
    ''' </summary>
    Friend Overridable Function IsRendersValidatorControls() As Boolean
        Dim renderValidatorControls As Boolean = True
        If Me.cdfAttributes.IsPropertyExists("GenerateValidator", True) Then
            Try
                ' Is the "GenerateValidator" Attribute value a valid boolean string
                renderValidatorControls = Boolean.Parse(Me.cdfAttributes.GetPropertyString("GenerateValidator", True, Nothing))
            Catch ex As Exception
            End Try
        End If

        Return renderValidatorControls
    End Function

    Private Sub RenderStandardRequiredFieldValidator()
        ' Error check the rendered control
        Dim requiredFieldValID As String = GetRequiredFieldValidatorId()

        ' Check if the RequiredFieldValidator control is enabled
        If Not (Me.cdfAttributes.IsPropertyExists(requiredFieldValID & ":Enabled", True)) Then
            Exit Sub
        End If

        ' Check if the "Enabled" attribute value is false
        If (BaseClasses.Utils.StringUtils.InvariantUCase(Me.cdfAttributes.GetPropertyString(requiredFieldValID & ":Enabled", True, Nothing)) = "FALSE") Then
            Exit Sub
        End If

        'Add the RequiredFieldValidator control
        AddIdAndRunat(requiredFieldValID)

        'Add the ControlToValidate attribute to the RequiredFieldValidator control
        Me.uiWriter.AddAttribute("ControlToValidate", GetControlNamePrefix() + Me.controlId, False)

        'Check if there is an ErrorMessage attribute for the RequiredFieldValidator control in the control CDF
        'If no ErrorMessage, add the RequiredValidator message to the RequiredFieldValidator.
        If Not (Me.cdfAttributes.IsPropertyExists(requiredFieldValID & ":ErrorMessage", True)) Then
            Dim params As New Hashtable
            Dim fieldName As String = ""
            If Me.cdfAttributes.IsAttributePresent("Name") Then
                fieldName = ComponentName
            End If
            params.Add("FieldName", (fieldName))

            Dim message As String = GalvaVik.Designer.Globalization.G10NRoutines.GetLocalizedString("Val:ValueIsRequired", params, True)
            Me.uiWriter.AddAttribute("ErrorMessage", message, True)
            Me.uiWriter.WriteLine()
        End If

        Dim passThroughExclusions() As String
        ' If the "Text" attribute is in the control CDF, then pass control the property to the RequiredFieldValidator
        If (Me.cdfAttributes.IsPropertyExists(requiredFieldValID & ":Text", True)) Then
            passThroughExclusions = Me.Exclusions
        Else
            passThroughExclusions = Me.GetFinalExlusions(New String() {"Text"})
        End If
        ProcessPassthroughAttributes(requiredFieldValID, passThroughExclusions, Nothing)

        Me.uiWriter.RenderBeginAndEndTags("asp:RequiredFieldValidator", False)
    End Sub

    Private Function GetRequiredFieldValidatorId() As String
        ' For controlId Quantity this gives QuantityRequiredFieldValidator. That string is both
        ' the validator's ID and the prefix of its CDF properties.
        Return (Me.controlId & "RequiredFieldValidator")
    End Function

    Friend Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
        Me.uiWriter.WriteEndTag("asp:" + Me.BaseClassType)
    End Sub

    ''' <summary>
    ''' Returns True only when both checks pass and this component's CDF is the shared
    ''' Pagination.xml. The result is not used by RenderPredecessor.
    ''' </summary>
    Private Function addOnKeyUpToPageSizeTextBox(ByVal Control As String) As Boolean
        If Not (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.IncrementDecrementButton)) Then
            Return False
        End If

        If Not (ApplicationFunctions.ShouldGenerateIncrementDecrementButtons(Me.cdfAttributes, True)) Then
            Return False
        End If

        ' Only the text boxes of the shared pagination control get the key handler
        Dim cdfPath As String
        Dim paginationPath As String = SharedUtils.GetApplicationPath("Shared", "Pagination.xml", "")
        cdfPath = Me.InstanceDefinition.GetCdfPath()
        ' Both paths are upper-cased first, so differences in letter case do not stop a match.
        If BaseClasses.Utils.StringUtils.InvariantUCase(paginationPath).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(cdfPath)) Then
            ' CurrentPage and PageSize get the same handler with bounds 1 and 999. Any other
            ' control in the pagination CDF gets no handler but still returns True.
            If Control.Equals("CurrentPage") Then
                Me.uiWriter.AddAttribute("onkeyup", "adjustPageSize(this, event.keyCode, " & (1).ToString() & ", " & (999).ToString() & ");", False)
            ElseIf Control.Equals("PageSize") Then
                Me.uiWriter.AddAttribute("onkeyup", "adjustPageSize(this, event.keyCode, " & (1).ToString() & ", " & (999).ToString() & ");", False)
            End If
            Return True
        End If

        Return False
    End Function
End Class
End Namespace
