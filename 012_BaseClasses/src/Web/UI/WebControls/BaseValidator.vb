' Provides the base class for this project's validators. It sets the default display, text and CSS
' class, and exposes the validated control and its value through IValidatorComponent. Subclasses
' such as TextBoxMaxLengthValidator use these to inspect the target in EvaluateIsValid.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Web.UI.WebControls

	<ToolboxData("<{0}:BaseValidator runat=server></{0}:BaseValidator>"), DefaultProperty("Text")> _
	Public MustInherit Class BaseValidator
		Inherits System.Web.UI.WebControls.BaseValidator
		Implements BaseClasses.IValidatorComponent

		Friend Const DEFAULT_CSS_CLASS As String = "validator"
		Friend Const DEFAULT_DISPLAY As ValidatorDisplay = ValidatorDisplay.Dynamic
		Friend Const DEFAULT_TEXT As String = "*"

		Protected EvaluationFunction As String = "Fev_ValidatorEvaluateIsValid"

		Private _HtmlAttributes As AttributeCollectionWrapper
		Public ReadOnly Property HtmlAttributes() As AttributeCollectionWrapper
			Get
				' The wrapper is created on the first read and kept, so every later read returns
				' the same wrapper over the control's Attributes.
				If IsNothing(_HtmlAttributes) Then _HtmlAttributes = New AttributeCollectionWrapper(Attributes)
				Return _HtmlAttributes
			End Get
		End Property

		Private _ClientValidationFunction As String

		<Category("Behavior"), Bindable(True), DefaultValue("")> _
		Protected Overridable Property ClientValidationFunction() As String
			Get
				Return _ClientValidationFunction
			End Get
			Set(ByVal Value As String)
				_ClientValidationFunction = Value
			End Set
		End Property

		''' <summary>
		''' The constructor is protected in a MustInherit class, so only subclasses run it. A
		''' subclass constructor body runs afterward and can still overwrite these defaults.
		''' </summary>
		Protected Sub New()

			Display = DEFAULT_DISPLAY
			Text = DEFAULT_TEXT
			CssClass = DEFAULT_CSS_CLASS

		End Sub

		Protected Overrides Sub OnDataBinding(e As EventArgs)
			MyBase.OnDataBinding(e)
		End Sub

		Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)

			MyBase.AddAttributesToRender(writer)

		End Sub

		Public Function GetValueToValidate() As String Implements BaseClasses.IValidatorComponent.GetValueToValidate
			' Len of Nothing or of an empty string is 0, so an unset ControlToValidate returns
			' Nothing instead of asking the base class to look up an empty ID.
			If Len(ControlToValidate) > 0 Then
				Return MyBase.GetControlValidationValue(ControlToValidate)
			Else
				Return Nothing
			End If
		End Function

		Public Function GetControlToValidate() As Control Implements BaseClasses.IValidatorComponent.GetControlToValidate
			If Len(ControlToValidate) > 0 Then
				' The ID is looked up in this validator's NamingContainer, so the target must be
				' in that container; an ID that is not found there yields Nothing.
				Return NamingContainer.FindControl(ControlToValidate)
			Else
				Return Nothing
			End If
		End Function
	End Class

End Namespace
