' A CustomValidator whose client check is the validateSelector function, and whose
' ControlToValidate is kept in its own field.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.WebControls
	Public Class SelectorValidator
		Inherits CustomValidator

		Private _ControlToValidate As String = ""

		Public Sub New()
			ClientValidationFunction = "validateSelector"
		End Sub
		
		''' <summary>
		''' The property uses Shadows, not Overrides, so code holding a CustomValidator reference
		''' reads the inherited property, not this field.
		''' </summary>
		Public Shadows Property ControlToValidate() As String
			Get
				Return _ControlToValidate
			End Get
			Set(ByVal value As String)
				_ControlToValidate = value
			End Set
		End Property

		Public Overrides Function FindControl(id As String) As Control
			Return MyBase.FindControl(id)
		End Function
	End Class
End Namespace
