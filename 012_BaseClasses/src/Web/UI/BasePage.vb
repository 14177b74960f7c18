Imports System.Web
Imports System.Web.UI
Imports BaseClasses.Configuration
Imports BaseClasses.Utils

Namespace Web.UI

''' <summary>
''' Base of the generated application's pages: the page's SystemUtils and security, sign-in and
''' protocol checks, resources and the browser's location.
''' </summary>
Public Class BasePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handed to the security classes, which call it at each sign-in and sign-out step.
    ''' </summary>
    Public Delegate Sub RaiseLogEventDelegate(ByVal e As LogInEventArgs)

    ''' <summary>
    ''' Where view state is kept, as the ViewStateLocation setting names it.
    ''' </summary>
    Public Enum ViewStateLocation
        Page
        Session
        File
        Cache
    End Enum

    ''' <summary>
    ''' Raised for each sign-in and sign-out step the security classes report; setting Cancel
    ''' stops a step that can be cancelled.
    ''' </summary>
    Public Event LogInEvent(ByVal sender As Object, ByVal e As LogInEventArgs)

    ''' <summary>
    ''' Name of the hidden field in which the browser posts its location ("latitude,longitude").
    ''' </summary>
    Public Const GEOLOCATION_FIELD As String = "lanrodex_geo_location"

    Private _SystemUtils As SystemUtils
    Private _CurrentSecurity As ISecurity

    Public ReadOnly Property SystemUtils() As SystemUtils
        Get
            If _SystemUtils Is Nothing Then _SystemUtils = New SystemUtils(Me)
            Return _SystemUtils
        End Get
    End Property

    ''' <summary>
    ''' The security class for the AuthenticationType setting, made on first use and wired to
    ''' this page's LogInEvent.
    ''' </summary>
    Public ReadOnly Property CurrentSecurity() As ISecurity
        Get
            If _CurrentSecurity Is Nothing Then
                Select Case ApplicationSettings.Current.AuthenticationType
                    Case "ProprietorySecurity"
                        _CurrentSecurity = New RoleBasedSecurity()
                    Case "ActiveDirectory", "WindowsSecurity"
                        _CurrentSecurity = New WindowsSecurity()
                    Case "SharePoint"
                        _CurrentSecurity = New SharePointSecurity()
                    Case Else
                        _CurrentSecurity = New NoneSecurity()
                End Select
                _CurrentSecurity.InitializeDelegate(AddressOf Me.RaiseLogEvent)
            End If
            Return _CurrentSecurity
        End Get
    End Property

    Private Sub RaiseLogEvent(ByVal e As LogInEventArgs)
        RaiseEvent LogInEvent(Me, e)
    End Sub

    ''' <summary>
    ''' Checks the signed-in user against the page's roles: a visitor who is not signed in is sent
    ''' to the sign-in page (back to this page afterwards), a user without the role to the
    ''' forbidden page. No roles, or the SecurityDisabled setting on, means the page is open.
    ''' </summary>
    Public Sub Authorize(ByVal roles As String)
        If String.IsNullOrEmpty(roles) OrElse ApplicationSettings.Current.SecurityDisabled Then Return
        Select Case Me.CurrentSecurity.ValidateCurrentUser(roles)
            Case SecurityControls.ValidationResults.NotValidated
                Me.Response.Redirect(ApplicationSettings.Current.SignInPageUrl & "?ReturnUrl=" & HttpUtility.UrlEncode(Me.Request.RawUrl))
            Case SecurityControls.ValidationResults.Validated_not_inRole
                Me.Response.Redirect(ApplicationSettings.Current.ForbiddenPageUrl)
        End Select
    End Sub

    ''' <summary>
    ''' A page that needs a sign-in is served over https when the sign-in page is: a plain http
    ''' request for it is redirected to the same URL on https.
    ''' </summary>
    Public Sub EnforceSSL(ByVal roles As String)
        If String.IsNullOrEmpty(roles) OrElse Me.Request.IsSecureConnection Then Return
        Dim signIn As String = ApplicationSettings.Current.SignInPageUrl
        If signIn IsNot Nothing AndAlso signIn.StartsWith("https:", StringComparison.InvariantCultureIgnoreCase) Then
            Dim secureUrl As New UriBuilder(Me.Request.Url)
            secureUrl.Scheme = Uri.UriSchemeHttps
            secureUrl.Port = -1
            Me.Response.Redirect(secureUrl.ToString())
        End If
    End Sub

    Public Sub SetResponseUncacheable()
        Me.Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Me.Response.Cache.SetNoStore()
        Me.Response.Cache.SetExpires(DateTime.UtcNow.AddDays(-1))
    End Sub

    ''' <summary>
    ''' False when the session has run out: there is none, or a postback arrives in a new one.
    ''' </summary>
    Public ReadOnly Property IsSessionValid() As Boolean
        Get
            Dim session As SessionState.HttpSessionState = Me.Context.Session
            If session Is Nothing Then Return False
            Return Not (session.IsNewSession AndAlso Me.IsPostBack)
        End Get
    End Property

    ''' <summary>
    ''' Signs the current user out through the page's security class.
    ''' </summary>
    Public Sub LogOut()
        Me.CurrentSecurity.Logout(Me)
    End Sub

    ''' <summary>
    ''' The application's text for the resource key (AppResources), which generated page markup binds.
    ''' </summary>
    Public Function GetResourceValue(ByVal keyval As String, ByVal appName As String) As String
        Return Resources.AppResources.GetResourceValue(keyval, appName)
    End Function

    ''' <summary>
    ''' The control of the id anywhere in the page (MiscUtils.FindControlRecursively), which generated page markup binds.
    ''' </summary>
    Public Function FindControlRecursively(ByVal id As String) As Control
        Return MiscUtils.FindControlRecursively(Me, id)
    End Function

    ''' <summary>
    ''' The string resource name from the application's global resource file resxFileName;
    ''' Nothing when there is no such file or entry, or no request.
    ''' </summary>
    Public Function GetResxValue(ByVal resxFileName As String, ByVal name As String) As String
        Try
            Return TryCast(HttpContext.GetGlobalResourceObject(resxFileName, name), String)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The latitude the browser posted, else the DefaultLatitude setting.
    ''' </summary>
    Public Shared Function GetGeolocationLatitude() As String
        Return GetGeolocationPart(0, ApplicationSettings.Current.DefaultLatitude)
    End Function

    Public Shared Function GetGeolocationLongitude() As String
        Return GetGeolocationPart(1, ApplicationSettings.Current.DefaultLongitude)
    End Function

    Private Shared Function GetGeolocationPart(ByVal index As Integer, ByVal defaultValue As String) As String
        Dim context As HttpContext = HttpContext.Current
        If context IsNot Nothing Then
            Dim posted As String = context.Request.Form(GEOLOCATION_FIELD)
            If Not String.IsNullOrEmpty(posted) Then
                Dim parts As String() = posted.Split(New Char() {","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
                If parts.Length > index Then Return parts(index)
            End If
        End If
        Return defaultValue
    End Function

End Class

End Namespace
