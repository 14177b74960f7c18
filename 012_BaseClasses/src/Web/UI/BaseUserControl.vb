#Region "Imports statements"


Imports System.Diagnostics
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.ViewState

#End Region  'Imports statements

Namespace Web.UI


''' <summary>
''' Base for user controls. Nothing is rendered unless the user holds RequiredRoles, output can be
''' wrapped in a span carrying CssClass, and both settings survive postbacks through view state.
''' </summary>
Public Class BaseUserControl
	Inherits UserControl

#Region "Section for Submit, Cancel, Commit, Rollback"

 
	Public Shadows Overridable Sub CommitTransaction(ByVal sender As Object)

		DbUtils.CommitTransaction()

	End Sub

	Public Overridable Sub RollBackTransaction(ByVal sender As Object)

		DbUtils.RollBackTransaction()

	End Sub 

#End Region

#Region "Utility functions"

	Public ReadOnly Property SystemUtils() As SystemUtils
		Get
			Try
				' When the page is not a BasePage, TryCast yields Nothing and the member access
				' throws. The Catch turns that into a Nothing result.
				Return TryCast(Me.Page, BasePage).SystemUtils
			Catch
				Return Nothing
			End Try
		End Get
	End Property

	''' <summary>
	''' The control of the id anywhere in the user control (MiscUtils.FindControlRecursively), which generated markup binds.
	''' </summary>
	Public Function FindControlRecursively(ByVal id As String) As Control
		Return MiscUtils.FindControlRecursively(Me, id)
	End Function

#End Region

#Region " Web Form Designer Generated Code "
 #End Region


	Private _RequiredRoles As String

	Public Property RequiredRoles() As String
		Get
			Return _RequiredRoles
		End Get
		Set(ByVal Value As String)
			' Len of Nothing is 0, so both Nothing and "" are stored as Nothing, meaning no role
			' restriction.
			If Len(Value) < 1 Then
				Value = Nothing
			End If
			_RequiredRoles = Value
		End Set
	End Property

	Private _CssClass As String = ""
	Public Property CssClass() As String
		Get
			Return Me._CssClass
		End Get
		Set(ByVal Value As String)
			Me._CssClass = Value
		End Set
	End Property

	<DebuggerStepThrough()> _
	Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()

		' Sometimes we need to enforce menu compatibility on all browsers.
		EnforceMenuCompatibility()
	End Sub

	Protected Overridable Sub EnforceMenuCompatibility()

		' This code overrides response behavior for items in menus.
		Try
			' Adapters are cleared only for WebKit user agents. Any exception here is swallowed so
			' the control still initialises.
			If (Me.Request.UserAgent IsNot Nothing) AndAlso Me.Request.UserAgent.Contains("AppleWebKit") Then
				Me.Request.Browser.Adapters.Clear()
			End If
		Catch ex As Exception
		End Try

	End Sub

	''' <summary>
	''' Rebinds on postback only when view state cannot restore this control's content.
	''' </summary>
	Protected Overridable Sub Page_PreRender_DataBindOnPostBack(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

		If Me.IsPostBack AndAlso Me.IsShouldDataBindOnPostBack() Then
			Me.DataBind()
		End If

	End Sub

	Protected Overridable Function IsShouldDataBindOnPostBack() As Boolean

		If Not Me.EnableViewState Then
			' If ViewState is disabled for the user control:
			' then BaseUserControl needs to DataBind.
			Return True
		End If

		' Look for a control up the hierarchy that does not have EnableViewState.
		Dim parent As Control = Me.Parent
		' Walks up to the root. The first ancestor with view state disabled decides: a
		' BaseUserControl or BasePage ancestor repopulates its own children, and any other
		' ancestor makes this control rebind itself.
		While Not IsNothing(parent)
			If Not parent.EnableViewState Then
				' This parent does not have view state enabled.
				' This will possibly prevent the UserControl from repopulating its controls.
				If TypeOf parent Is BaseUserControl OrElse TypeOf parent Is BasePage Then
					' If one of the parents BaseUserControl has disabled view state, then
					' then it is their responsibility to repopulate their controls.
					Exit While
				Else
					' If a non-BaseUserControl higher in the page layout has disabled view
					' state, then BaseUserControl needs to repopulate.
					Return True
				End If
			End If
			parent = parent.Parent
		End While

		Return False

	End Function

	Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

		' A blank or whitespace-only role list means no restriction. Otherwise nothing at all is
		' written, not even the span, when the role check fails.
		If (Not Me.RequiredRoles Is Nothing) AndAlso (Me.RequiredRoles.Trim <> "") AndAlso (Not BaseClasses.Utils.SecurityControls.IsUserInRole(Me.RequiredRoles)) Then
			Exit Sub
		End If

		If Len(Me.CssClass) > 0 Then
			writer.Write("<span class=""")
			' Encoded so that a class value containing quotes cannot break out of the attribute.
			writer.Write(HttpUtility.HtmlAttributeEncode(Me.CssClass))
			writer.Write(""">")
			MyBase.Render(writer)
			writer.Write("</span>")
		Else
			MyBase.Render(writer)
		End If

	End Sub

	Protected Overrides Sub LoadViewState(ByVal savedState As Object)

		MyBase.LoadViewState(savedState)
		' The defaults match the field initial values: Nothing for roles, "" for the class.
		Me._RequiredRoles = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetString(Me.ViewState, "RR", Nothing)
		Me._CssClass = BaseClasses.Web.UI.ViewState.ViewStateUtils.GetString(Me.ViewState, "Css", "")

	End Sub

	Protected Overrides Function SaveViewState() As Object

		' Stored before the base call so they are part of the state it returns.
		BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "RR", Me._RequiredRoles, Nothing)
		BaseClasses.Web.UI.ViewState.ViewStateUtils.SaveItem(Me.ViewState, "Css", Me._CssClass, "")

		Return MyBase.SaveViewState

	End Function


	Protected Overridable Sub BasePage_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

	End Sub
End Class

End Namespace
