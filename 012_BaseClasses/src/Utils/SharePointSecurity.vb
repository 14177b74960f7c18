' Tracks the logged-in user of a SharePoint-hosted application and answers whether that user meets
' a page's role requirements. The user's ID, name and roles live in the ASP.NET session through
' CurrentUserRecord, so they persist between requests of the same session. SetUser and
' SetLoginInfo fill that record, and ValidateCurrentUser fills it on demand from SharePoint before
' deferring to the configured role management. Logout empties the record and abandons the session.
' Each of these reports its progress through the logging delegate, so InitializeDelegate must be
' called before any of them.
Imports Microsoft.VisualBasic
Imports System.Runtime.CompilerServices

Namespace Utils

	Public Class SharePointSecurity
		Implements BaseClasses.Utils.ISecurity


#Region "LogIn record structure and record object"
		Public Class UserRecord
			Public UserID As String = ""
			Public UserRoles As String = ""
			Public UserName As String = ""

		End Class

		''' <summary>
		''' The properties read and write the session captured at construction under the keys
		''' "UserId", "UserRole" and "UserName", and an unset key reads as Nothing. Because
		''' _CurrentUser is created with its owner, a current HttpContext with a session must exist
		''' whenever SharePointSecurity is constructed.
		''' </summary>
		Public Class CurrentUserRecord

			Private sessionData As Hashtable
			Dim Session As System.Web.SessionState.HttpSessionState

			Public Property UserID() As String
				Get

					Return (CType(Session("UserId"), String))
				End Get
				Set(ByVal Value As String)
					Session("UserId") = Value
				End Set
			End Property

			Public Property UserRoles() As String
				Get

					Return (CType(Session("UserRole"), String))
				End Get
				Set(ByVal Value As String)
					Session("UserRole") = Value
				End Set
			End Property

			Public Property UserName() As String
				Get

					Return (CType(Session("UserName"), String))
				End Get
				Set(ByVal Value As String)
					Session("UserName") = Value
				End Set
			End Property


			Public Sub New()
				Session = System.Web.HttpContext.Current.Session
			End Sub
			''' <summary>
			''' UserID becomes Nothing rather than "", which GetUserStatus treats as having no user
			''' at all.
			''' </summary>
			Public Sub Clear()
				Me.UserID = Nothing
				Me.UserRoles = ""
				Me.UserName = ""
			End Sub
		End Class
		Private _CurrentUser As New CurrentUserRecord()
#End Region

#Region "Initialize Delegate"
		Private _loggingInDelegate As BaseClasses.Web.UI.BasePage.RaiseLogEventDelegate
		Public Sub InitializeDelegate(ByVal logDelegate As BaseClasses.Web.UI.BasePage.RaiseLogEventDelegate) Implements BaseClasses.Utils.ISecurity.InitializeDelegate
			_loggingInDelegate = logDelegate
		End Sub
#End Region


#Region "Set User Functions"
		''' <summary>
		''' Raises SettingIn before storing anything, and SetIn afterwards with the stored ID and
		''' name. An empty name returns False without raising any event. The ID falls back to the
		''' name. Missing roles default to "All Sites|NOT_ANONYMOUS;", which parses to the single
		''' All Sites role NOT_ANONYMOUS.
		''' </summary>
		Public Function SetUser(ByVal userName As String, Optional ByVal userID As String = "", Optional ByVal userRoles As String = "") As Boolean Implements BaseClasses.Utils.ISecurity.SetUser
			If (userName Is Nothing OrElse userName.Trim() = "") Then
				Return (False) 'will not continue subsequent processing
			End If
			Dim logInArg As New LogInEventArgs(Events.SettingIn, userName, userName, False)
			_loggingInDelegate(logInArg)
			_CurrentUser.UserName = userName
			If (userID <> "") Then
				_CurrentUser.UserID = userID
			Else
				_CurrentUser.UserID = userName
			End If

			If userRoles Is Nothing OrElse userRoles.Trim() = "" Then
				_CurrentUser.UserRoles = "All Sites|NOT_ANONYMOUS;"
			Else
				_CurrentUser.UserRoles = userRoles
			End If
			logInArg = New LogInEventArgs(Events.SetIn, _CurrentUser.UserID, _CurrentUser.UserName, True)
			_loggingInDelegate(logInArg)

			Return (True)
		End Function

		''' <summary>
		''' Returns the stored user name, or "" for a guest or for a user whose name is not yet
		''' known.
		''' </summary>
		Public Function GetUserStatus() As String Implements BaseClasses.Utils.ISecurity.GetUserStatus
			If _CurrentUser.UserID Is Nothing Then
				'no information on the user, assume Guest
				Return ("")
			End If
			If _CurrentUser.UserName Is Nothing OrElse _CurrentUser.UserName.Trim() = "" Then
				'first access
				Return ("")
			Else
				Return (_CurrentUser.UserName)
			End If
		End Function

		''' <summary>
		''' Identity comes from the SharePoint functions, not from the arguments. The two locals
		''' passed to SetUserInfo become the stored ID and name, and the configured role management
		''' then fetches roles for that ID. Returns False when Cancel is set after the LoggingIn
		''' event, when no SharePoint functions are configured, or on any exception.
		''' </summary>
		Public Function SetLoginInfo(ByVal userName As String, ByVal userPassword As String, ByRef errorMessage As String) As Boolean Implements BaseClasses.Utils.ISecurity.SetLoginInfo
			Try
				Dim logInArg As LogInEventArgs
				If userName Is Nothing OrElse userName.Trim() = "" Then
					logInArg = New LogInEventArgs(Events.LoggingIn) 'basic login
				Else
					logInArg = New LogInEventArgs(Events.LoggingIn, userName, userName, False)
				End If
				_loggingInDelegate(logInArg)
				If (logInArg.Cancel) Then
					Return (False)
				End If

				If BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions Is Nothing Then
					Return (False)
				End If

				Dim _sp_userId As String = ""
				Dim _sp_username As String = ""
				BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions.SetUserInfo(_sp_userId, _sp_username)
				_CurrentUser.UserID = _sp_userId
				_CurrentUser.UserName = _sp_username
				_CurrentUser.UserRoles = BaseClasses.Configuration.ApplicationSettings.Current.CurrentRoleManagement.GetUserRoles(_CurrentUser.UserID, userPassword, "", Nothing)
				' When SharePoint supplied no name, LoggedIn reports the caller's name flagged
				' False instead of the stored identity.
				If _CurrentUser.UserName Is Nothing OrElse _CurrentUser.UserName.Trim() = "" Then
					logInArg = New LogInEventArgs(Events.LoggedIn, userName, userName, False)
				Else
					logInArg = New LogInEventArgs(Events.LoggedIn, _CurrentUser.UserID, _CurrentUser.UserName, True)
				End If
				_loggingInDelegate(logInArg)
				Return (True)
			Catch ex As Exception
				Return (False)
			End Try
		End Function

#End Region

#Region "Validate User Functions"
		''' <summary>
		''' With no stored ID, tries a silent login through SetLoginInfo when a SharePoint context
		''' is present. Any failure there is ignored, and validation goes on with whatever is
		''' stored.
		''' </summary>
		Public Function ValidateCurrentUser(ByVal appRoles As String) As SecurityControls.ValidationResults Implements BaseClasses.Utils.ISecurity.ValidateCurrentUser
			If _CurrentUser Is Nothing OrElse _CurrentUser.UserID Is Nothing OrElse _CurrentUser.UserID.Trim() = "" Then
				' try to get the user - supports pass through user tracking prior to logout
				Try
					If BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions IsNot Nothing AndAlso
						BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions.IsSPContextPresent() Then
						Dim _errormsg As String = ""
						SetLoginInfo("", "", _errormsg)
					End If
				Catch ex As Exception

				End Try
			End If
			Dim _rolesManagement As BaseClasses.IRolesManagement = BaseClasses.Configuration.ApplicationSettings.Current.CurrentRoleManagement
			Return (_rolesManagement.ValidateUserRoles(appRoles))
		End Function

#End Region

		''' <summary>
		''' Builds a UserRecord, whose values sit in plain fields rather than in the session.
		''' </summary>
		Private Function MakeUser(ByVal uName As String, ByVal userID As String, ByVal userRoles As String) As UserRecord
			Dim _user As New UserRecord()
			_user.UserID = userID
			_user.UserName = uName
			_user.UserRoles = userRoles
			Return (_user)
		End Function

		Private Function GetRoleManagementType() As String
			Return (BaseClasses.Configuration.ApplicationSettings.Current.RoleManagement)
		End Function

		''' <summary>
		''' Returns False if Cancel is set after LoggingOut. The ID and name are copied before the
		''' record is cleared, so LoggedOut can still report them. When either was missing, both
		''' events carry no user and the copies stay "".
		''' </summary>
		Public Function Logout(ByVal page As BaseClasses.Web.UI.BasePage) As Boolean Implements BaseClasses.Utils.ISecurity.Logout
			Dim _currentUserId As String = ""
			Dim _currentUserName As String = ""

			If _CurrentUser.UserID Is Nothing OrElse _CurrentUser.UserID.Trim() = "" OrElse _CurrentUser.UserName Is Nothing OrElse _CurrentUser.UserName.Trim() = "" Then
				Dim logInArg As New LogInEventArgs(Events.LoggingOut)
				_loggingInDelegate(logInArg)
				If (logInArg.Cancel) Then Return (False)
			Else
				_currentUserName = _CurrentUser.UserName
				_currentUserId = _CurrentUser.UserID
				Dim logInArg As New LogInEventArgs(Events.LoggingOut, _CurrentUser.UserID, _CurrentUser.UserName, True)
				_loggingInDelegate(logInArg)
				If (logInArg.Cancel) Then Return (False)
			End If

			RemoveCurrentUser()
			Dim _session As System.Web.SessionState.HttpSessionState = System.Web.HttpContext.Current.Session
			_session.Abandon()
			Dim _logOutArg As New LogInEventArgs(Events.LoggedOut, _currentUserId, _currentUserName, False)
			_loggingInDelegate(_logOutArg)
			Return (True)
		End Function

		Private Function RemoveCurrentUser() As Boolean
			If Not _CurrentUser Is Nothing Then _CurrentUser.Clear()
			Return (True)
		End Function


		''' <summary>
		''' for instantiating within the current application..
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
		End Sub
	End Class
End Namespace
