Option Strict Off
Option Explicit On 

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports BaseClasses.Utils


Namespace Web.UI.WebControls

'
' BasePageSettings allows HTML attributes to be set on the BasePage itself.  This is accomplished by aggregating child controls
' and then transfering the child's attributes to the page.
'
<System.ComponentModel.DefaultProperty("LoginRequired")> _
<ToolboxData("<{0}:BasePageSettings runat=server></{0}:BasePageSettings>")> _
Public Class BasePageSettings

	Inherits WebControl


	Private _HtmlAttributes As AttributeCollectionWrapper

	''' <summary>
	''' The wrapper is created once and reused, and it shares this control's Attributes collection.
	''' </summary>
	Public ReadOnly Property HtmlAttributes() As AttributeCollectionWrapper
		Get
			If IsNothing(_HtmlAttributes) Then
				_HtmlAttributes = New AttributeCollectionWrapper(Me.Attributes)
			End If

			Return _HtmlAttributes
		End Get
	End Property


	''' <summary>
	''' This runs on every load, which covers pages where the constructor call happened before this
	''' control existed.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' In the BasePage constructor, we call InitPageStettings.  But since
		' BasePageSettings is not a base class, the call to InitPageStettings.
		' occurs after the BasePage constructor completes.  So in the worst case,
		' we call InitPageSettings again from here if it wasn't yet called.
		InitPageSettings()
	End Sub

	Protected Friend Sub InitPageSettings()
		IsInitialized = True

		' Cacheability is applied before the SSL check, so a response marked uncacheable keeps
		' that setting if EnforceSSL ends the request.
		UpdateCacheability()

		CheckProtocol()
	End Sub

	Protected Sub UpdateCacheability()
		Dim cache As String = StringUtils.InvariantLCase(Me.Attributes.Item("Cache"))
		Select Case cache
			Case "custom"
			Case "yes", "true", "always"
				' don't do anything unless told to not cache
			Case "never"
				' Only "never" changes the response. Every other value, or no value, leaves the
				' default caching. The page must be a BasePage or this cast throws.
				CType(Me.Page, BasePage).SetResponseUncacheable()
		End Select
	End Sub

	Protected Friend Sub CheckAccessRequirements()
		CType(Me.Page, BasePage).Authorize(Me.LoginRequired)
	End Sub

	Protected Friend Sub CheckProtocol()
		CType(Me.Page, BasePage).EnforceSSL(Me.LoginRequired)
	End Sub

	Private IsInitialized As Boolean = False

	Public Property LoginRequired() As String
		Get
			' The getter returns the roles matched from the raw attribute, so it can differ from
			' the value set.
			Return BaseClasses.Configuration.ApplicationSettings.Current.CurrentRoleManagement.GetMatchingRoles(Me.Attributes.Item("LoginRequired"))
		End Get
		Set(ByVal Value As String)
			Me.Attributes.Item("LoginRequired") = Value
		End Set
	End Property

End Class

End Namespace
