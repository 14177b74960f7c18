' Server-side check that a TextBox's text is no longer than its MaxLength; a client function name
' is set as well.
Imports System.ComponentModel
Imports System.Web.UI

Namespace Web.UI.WebControls
	<ToolboxData("<{0}:TextBoxMaxLengthValidator runat=server></{0}:TextBoxMaxLengthValidator>"), DefaultProperty("Text")> _
	Public Class TextBoxMaxLengthValidator
		Inherits BaseValidator

		Public Sub New()
			ClientValidationFunction = "Fev_TextBoxMaxLengthValidatorEvaluateIsValid"
		End Sub

		Protected Overrides Function EvaluateIsValid() As Boolean
			Dim CTValidate As System.Web.UI.Control
			CTValidate = GetControlToValidate
			If TypeOf (CTValidate) Is System.Web.UI.WebControls.TextBox Then
				Dim TB As System.Web.UI.WebControls.TextBox
				Dim TxtValue As String
				TB = CTValidate
				TxtValue = GetValueToValidate()
				' A MaxLength of 0 means no limit. With a MaxLength of 5, six characters give 5 <
				' 6 and fail, while five characters pass. A target that is not a TextBox, or that
				' is not found, falls through to True.
				If TB.MaxLength > 0 AndAlso TB.MaxLength < Len(TxtValue) Then
					Return False
				End If
			End If
			' else not a TextBox
			Return True

		End Function

	End Class
End Namespace
