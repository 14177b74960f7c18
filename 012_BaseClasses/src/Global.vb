Imports System
Imports System.Web

''' <summary>
''' Application base class. The lifecycle handlers are empty and overridable, so derived
''' applications add behavior without wiring their own events.
''' </summary>
Public Class [Global]
	Inherits System.Web.HttpApplication

#Region " Component Designer generated code "

	Public Sub New()
		MyBase.New()

		'This call is required by the Component Designer.
		InitializeComponent()
	End Sub

	'Required by the Component Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.  Do not modify it
	'using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub

#End Region

	Protected Overridable Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	Protected Overridable Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	Protected Overridable Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	Protected Overridable Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	Protected Overridable Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	Protected Overridable Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)

	End Sub

	Protected Overridable Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)

	End Sub


	''' <summary>
	''' Builds the key from each ";"-separated item in order, with ";" after each item's part. For
	''' example, "browser;urlpath" gives "&lt;user agent&gt;;/app/page.aspx;". An unknown item still
	''' adds ";", so positions stay stable.
	''' </summary>
	Public Overrides Function GetVaryByCustomString(ByVal context As System.Web.HttpContext, ByVal custom As String) As String
		Dim sItem As String

		Dim arItems As Array
		arItems = Split(custom, ";")

		Dim sKey As String = ""
		For Each sItem In arItems
			sKey += GetVaryByCustomStringHelper(context, sItem)
			sKey += ";"
		Next

		Return sKey

	End Function

	Public Overridable Function GetVaryByCustomStringHelper(ByVal context As System.Web.HttpContext, ByVal custom As String) As String
		Dim sKey As String = ""

		' Item names match without regard to case. A name not listed adds an empty string.
		' Before session state is acquired (the output cache's lookup) Session is Nothing; a session
		' item then adds a value no other request shares, so no user is served another's page.
		Select Case UCase(custom)
			Case "BROWSER"
				sKey += context.Request.ServerVariables("HTTP_USER_AGENT")

			Case "LOGGEDIN"
				' CLng of a missing USER_ID is 0, so anonymous sessions give "False" and logged-in
				' users give "True".
				If Not context.Session Is Nothing Then sKey += CStr(CLng(context.Session("USER_ID")) > 0) Else sKey += Guid.NewGuid().ToString()

			Case "SESSIONID"
				' This is the most sure solution. unfortunately it means ANOTHER session object that can EASILY take up a LOT of Server Memory.
				If Not context.Session Is Nothing Then sKey += context.Session.SessionID Else sKey += Guid.NewGuid().ToString()

			Case "APPLICATIONID"
				If Not context.Session Is Nothing Then sKey += CStr(context.Session("APPLICATION_ID")) Else sKey += Guid.NewGuid().ToString()

			Case "USERID"
				If Not context.Session Is Nothing Then sKey += CStr(context.Session("USER_ID")) Else sKey += Guid.NewGuid().ToString()

			Case "URLPATH"
				sKey += context.Request.Url.AbsolutePath

		End Select
		Return sKey
	End Function

	' This informs the ASP.NET 1.1 runtime that we do not want to accept requests that contain backslashes for security purposes.
	' If there are previously compiled webforms left in the AspxCache directory that were compiled with an earlier version
	' of .NET runtime than raised this error coordinating with Microsoft Security Bulletin MS08-005. More details can be found at 
	' http://downloads.securityfocus.com/vulnerabilities/patches/WebHomePath%20Vulnerabilities%20in%20ASP.NET%20validation.pdf

	' Moving this to a separate method which the templates will override.  This will allow
	' adding download capabilities to LLBL generated templates.
	Protected Overridable Sub Global_BeginRequest_KB887459(ByVal sender As Object, ByVal e As EventArgs) Handles Me.BeginRequest
		' A path holding a backslash, or a physical path that GetFullPath normalizes to a
		' different string, ends the request as a 404 before any handler runs.
		If (Request.Path.IndexOf("\"c) >= 0) OrElse (System.IO.Path.GetFullPath(Request.PhysicalPath) <> Request.PhysicalPath) Then
			Throw New HttpException(404, "Not Found")
		End If
	End Sub

End Class
