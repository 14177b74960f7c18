' Extends IValidator with access to the value and the control being validated.
Imports System.Web.UI

Public Interface IValidatorComponent
	Inherits IValidator

	Function GetValueToValidate() As String
	Function GetControlToValidate() As System.Web.UI.Control

End Interface
