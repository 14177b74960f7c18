Imports System.Runtime.CompilerServices
Imports System.Security.Principal
Imports System.Web
Imports System.Web.SessionState
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Web.UI.WebControls

Namespace Utils
''' <summary>
''' ISecurity implementation that keeps the signed-in user in session state through
''' CurrentUserRecord. Every successful login path ends by writing the name, SID, roles and domains
''' there.
''' </summary>
Public Class WindowsSecurity
    Implements ISecurity

#Region "Variables"
	Public Class UserRecord
        Public UserSID As String = ""
		Public UserRoles As String = ""
		Public UserName As String = ""
		Public UserDomains As New List(Of String)
	End Class

	''' <summary>
	''' CurrentUserRecord captures HttpContext.Current.Session when it is built, so this class must
	''' be created during a request that has session state.
	''' </summary>
	Private _CurrentUser As New CurrentUserRecord

    Private _loggingInDelegate As BaseClasses.Web.UI.BasePage.RaiseLogEventDelegate


#End Region

    Public Sub InitializeDelegate(ByVal logDelegate As Web.UI.BasePage.RaiseLogEventDelegate) Implements ISecurity.InitializeDelegate
        _loggingInDelegate = logDelegate

    End Sub

    ''' <summary>
    ''' The stored SID is the name exactly as given, and roles end up empty because MakeUser sets
    ''' them so.
    ''' </summary>
    Public Function SetUser(ByVal userName As String, Optional ByVal userID As String = "", Optional ByVal userRoles As String = "") As Boolean Implements ISecurity.SetUser
        If userName Is Nothing OrElse userName.Trim() = "" Then
            Return False
        End If

        Dim LogInArgs As LogInEventArgs
        LogInArgs = New LogInEventArgs(Events.SettingIn, userName, userName, False)
        ' InitializeDelegate must have been called before any login, SetUser or logout call.
        _loggingInDelegate.Invoke(LogInArgs)

        ' Can`t cancel a SetUser
        Dim user As UserRecord = MakeUser(userName)
        _CurrentUser.UserDomains = user.UserDomains
        _CurrentUser.UserName = user.UserName
        _CurrentUser.UserRoles = user.UserRoles
        _CurrentUser.UserSID = user.UserSID

        LogInArgs = New LogInEventArgs(Events.SetIn, user.UserSID, user.UserName, True)
        _loggingInDelegate.Invoke(LogInArgs)
        Return (True)
    End Function

    Public Function GetUserStatus() As String Implements ISecurity.GetUserStatus
        If _CurrentUser.UserSID Is Nothing Then
            Return ""
        End If
        If _CurrentUser.UserName Is Nothing OrElse _CurrentUser.UserName.Trim() = "" Then
            Return ""
        End If

        Dim n As String = _CurrentUser.UserName
        If n.IndexOf("/", StringComparison.InvariantCulture) > 0 Then
            n = n.Substring(n.LastIndexOf("/", StringComparison.InvariantCulture) + 1)
        ElseIf n.IndexOf("\", StringComparison.InvariantCulture) > 0 Then
            n = n.Substring(n.LastIndexOf("\", StringComparison.InvariantCulture) + 1)
        End If
        Return (n)
    End Function

    Public Function Logout(ByVal page As Web.UI.BasePage) As Boolean Implements ISecurity.Logout
        Dim logInArgs As LogInEventArgs
        Dim s As HttpSessionState
        Dim userName As String = ""
        Dim userID As String = ""

        If _CurrentUser.UserName Is Nothing OrElse _CurrentUser.UserName.Trim() = "" Then
            logInArgs = New LogInEventArgs(Events.LoggingOut)
        Else
            userName = _CurrentUser.UserName
            userID = _CurrentUser.UserSID
            logInArgs = New LogInEventArgs(Events.LoggingOut, _CurrentUser.UserSID, _CurrentUser.UserName, True)
        End If

        _loggingInDelegate.Invoke(logInArgs)

        If logInArgs.Cancel Then
            Return False
        End If

        ' Remove the current user information from the session.
        RemoveCurrentUser()

        ' Ensure that nothing is left in the Session object at logout
        s = HttpContext.Current.Session
        ' The user values are already cleared at this point; Abandon discards the rest of the
        ' session at the end of the request.
        s.Abandon()

        ' Uses the name and SID captured before clearing, because _CurrentUser is empty by now.
        logInArgs = New LogInEventArgs(Events.LoggedOut, userID, userName, False)
        _loggingInDelegate.Invoke(logInArgs)

        Return True

    End Function

    Public Function SetLoginInfo(ByVal userName As String, ByVal userPassword As String, _
  ByRef errorMessage As String) As Boolean Implements ISecurity.SetLoginInfo

        Dim LogInArgs As LogInEventArgs
        If userName Is Nothing OrElse userName.Trim() = "" Then
            'Can happen before we get to login in MLE
            LogInArgs = New LogInEventArgs(Events.LoggingIn)
        Else
            LogInArgs = New LogInEventArgs(Events.LoggingIn, userName, userName, False)
        End If

        _loggingInDelegate.Invoke(LogInArgs)
        If LogInArgs.Cancel Then
            Return False
        End If
        ' With an empty name and password this uses the request's Windows identity. Otherwise it
        ' goes to DatabaseLogin only under "ProprietoryRoles" role management.
        Dim result As Boolean = WindowsLogin(errorMessage, userName, userPassword)

        ' LoggedIn is raised whether or not the login succeeded; only the presence of a name in
        ' session decides which arguments are sent.
        If _CurrentUser.UserName Is Nothing OrElse _CurrentUser.UserName.Trim() = "" Then
            'Can happen before we get to login in MLE
            LogInArgs = New LogInEventArgs(Events.LoggedIn, userName, userName, False)
        Else
            LogInArgs = New LogInEventArgs(Events.LoggedIn, _CurrentUser.UserSID, _CurrentUser.UserName, True)
        End If

        _loggingInDelegate.Invoke(LogInArgs)

        Return result

    End Function

    Public Function ValidateCurrentUser(ByVal appRoles As String) As SecurityControls.ValidationResults Implements ISecurity.ValidateCurrentUser

        If _CurrentUser Is Nothing OrElse (_CurrentUser.UserName = Nothing OrElse
                                          _CurrentUser.UserName.Trim() = "") Then
            ' With no signed-in user, this tries to sign in from the Windows identity. Its result
            ' is ignored, and role validation runs either way.
            WindowsLogin(Nothing)
        End If
        Dim roleManager = ApplicationSettings.Current.CurrentRoleManagement
        Return roleManager.ValidateUserRoles(appRoles)
    End Function

    ' See if we can make a user from just the UserName string
    Private Function MakeUser(ByVal uName As String) As UserRecord

        'Build domains here
        Dim result As New UserRecord()

        'Note:  There are two name delimeters, and only with certain configurations 
        'Esp: When verifying permissions using remote computer names.  For this security object at least I don't expect to
        'Use a remote computer name as a source of the user security. therefore I believe that all AD user names are in the 
        'Same forest of AD security and so when identifying the user duplicate logins with different domains will not occur.
        'Also any cross domain trust will be non-transitive.  
        Dim uNameNoDomain() As String
        Const namedelimiters As String = "@/\"
        Dim domdelimiters As String = "."

        If uName.Contains("@") Then
            result.UserName = uName
            uNameNoDomain = uName.Split(namedelimiters.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            'This is what comes back from security. 
            'It's backwards from what comes over in using a string in url.
            'I will add both but must have one to work with internally.
            'I expect to test what AD sends me here. This could use some testing.
            Dim domains As String() = uNameNoDomain(1).ToLower().Split(domdelimiters.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            Dim sub1 As Integer = domains.Length - 2
            Select Case sub1
                Case -2 ' I thing this can happen only with all the '.' trimed
                Case -1
                    result.UserDomains.Add(domains(0))
                Case Else
                    For i As Integer = 0 To sub1
                        result.UserDomains.Add(domains(i))
                    Next
            End Select
        ElseIf uName.Contains("/") Or uName.Contains("\") Then
            ' "CORP\jsmith" gives the domain corp, lower-cased, and the UserName jsmith. Anything
            ' after a second separator is dropped.
            uNameNoDomain = uName.Split(namedelimiters.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            result.UserDomains.Add(uNameNoDomain(0).ToLower)
            result.UserName = uNameNoDomain(1)
        Else
            result.UserName = uName
        End If
        result.UserRoles = ""
        ' UserSID is always the raw name as received, not a Windows security identifier.
        result.UserSID = uName
        Return result
    End Function

    Private Function GetRoleManagementType() As String
        Return ApplicationSettings.Current.RoleManagement
    End Function

    Private Function RemoveCurrentUser() As Boolean

        If _CurrentUser IsNot Nothing Then
            _CurrentUser.Clear()
        End If
        Return True
    End Function

    Private Function WindowsLogin(ByRef errorMessage As String, _
      Optional ByVal userName As String = "", Optional ByVal password As String = "") As Boolean
        Dim userRoles As String = ""
        Dim newRoles As String
        Dim authorizedUser As Boolean = False
        Dim user As UserRecord
        If userName = "" AndAlso password = "" Then

            If System.Web.HttpContext.Current Is Nothing OrElse System.Web.HttpContext.Current.User Is Nothing _
                   OrElse System.Web.HttpContext.Current.User.Identity Is Nothing Then
                Return False
            End If
            Dim winident As IIdentity = System.Web.HttpContext.Current.User.Identity
            If winident Is Nothing OrElse Not winident.IsAuthenticated OrElse winident.Name Is Nothing _
                OrElse winident.Name.Trim() = "" Then
                Return False
            End If

            user = MakeUser(winident.Name)
        Else
            ' This is never a good thing, DatabaseLogin uses more secure factories
            If password Is Nothing OrElse password.Trim() = "" OrElse userName Is Nothing OrElse userName.Trim() = "" Then
                Return False
            Else
                ' Only proprietary role management allows a name and password login here. Any
                ' other setting returns False without setting errorMessage.
                If ApplicationSettings.Current.RoleManagement = "ProprietoryRoles" Then
                    Return (DatabaseLogin(userName, password, errorMessage))
                End If
                Return False
            End If

        End If

        newRoles = ""
        Try
            ' Any exception from the role manager is treated as "no roles" rather than failing the
            ' login.
            newRoles = ApplicationSettings.Current.CurrentRoleManagement.GetUserRoles( _
                    user.UserName, "", "", user.UserDomains.ToArray())
        Catch ex As Exception
            'For this exception we assume this is an assembly without roles. 
            If Not user.UserDomains Is Nothing AndAlso user.UserDomains.Count > 0 Then
                For Each s As String In user.UserDomains
                    newRoles = newRoles + ";" + s + "\NOT_ANONYMOUS"
                Next
            Else
                'We know from security that this is an AD user.
                newRoles = "NOT_ANONYMOUS"
            End If
        End Try
        'ValidateAllRoles returns a ' ' with no roles. That's not expected here, since security said this user is helr
        If newRoles Is Nothing OrElse newRoles.Trim() = "" Then
            newRoles = ""
            If Not user.UserDomains Is Nothing AndAlso user.UserDomains.Count > 0 Then
                For Each s As String In user.UserDomains
                    newRoles = newRoles + ";" + s + "\NOT_ANONYMOUS"
                Next
            Else
                'We know from security that this is an AD user.
                newRoles = "NOT_ANONYMOUS"
            End If
        End If
        userRoles = userRoles + newRoles
        user.UserRoles = userRoles
        _CurrentUser.UserDomains = user.UserDomains
        _CurrentUser.UserName = user.UserName
        _CurrentUser.UserRoles = user.UserRoles
        _CurrentUser.UserSID = user.UserSID
        Return True

    End Function

    Public Function DatabaseLogin(ByVal userName As String, ByVal userPassword As String, ByRef errorMessage As String) As Boolean

        Dim UserInfo As IUserIdentityRecord
        UserInfo = SystemUtils.GetUserInfo(userName, userPassword, errorMessage)

        Dim authorizedUser As Boolean = (Not IsNothing(UserInfo))

        If authorizedUser Then

            Dim newRoles As String
            Dim sRoles As String()
            Try
                sRoles = UserInfo.GetUserRoles()
            Catch ex As Exception
                sRoles = Nothing
            End Try
            newRoles = ""
            'Depends on people using "NOT_ANONYMOUS if their role is NOT_ANONYMOUS which is required by Subsonic model.
            If IsNothing(sRoles) OrElse sRoles.Length = 0 OrElse Array.IndexOf(sRoles, "NOT_ANONYMOUS") < 0 Then
                newRoles = "NOT_ANONYMOUS;"
            End If
            If Not IsNothing(sRoles) Then
                newRoles = newRoles & Join(sRoles, ";")
            End If
            Dim tName As String = UserInfo.TableAccess.TableDefinition.Name
            _CurrentUser.UserSID = UserInfo.GetUserId()
            _CurrentUser.UserName = userName
            _CurrentUser.UserRoles = newRoles
            Return True
        Else
            Return False

        End If
    End Function

#Region "Nested classes"

    ''' <summary>
    ''' Every property reads and writes the request's session directly, under the keys UserId,
    ''' UserRole, UserName and UserDomains.
    ''' </summary>
    Public Class CurrentUserRecord

        'Implementing a data extended user object.


        Private sessionData As Hashtable

        Private Session As HttpSessionState

        Public Property UserSID() As String
            Get
                Return (CStr(Session("UserId")))
            End Get
            Set(value As String)
                Session("UserId") = value
            End Set
        End Property
        Public Property UserRoles() As String
            Get
                Return (CStr(Session("UserRole")))
            End Get
            Set(ByVal Value As String)
                Session("UserRole") = Value
            End Set
        End Property

        Public Property UserName() As String
            Get
                Return (CStr(Session("UserName")))
            End Get
            Set(ByVal Value As String)
                Session("UserName") = Value
            End Set
        End Property

        Public Property UserDomains() As List(Of String)
            Get
                ' The domains are stored as one joined string: [sales, corp] is kept as
                ' "sales;corp;". An empty string reads back as Nothing, not as an empty list.
                Dim lines As String() = CStr(Session("UserDomains")).Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
                If lines.Length = 0 Then
                    Return Nothing
                End If
                Dim result As New List(Of String)
                For Each l As String In lines
                    result.Add(l)
                Next
                Return result
            End Get
            Set(ByVal Value As List(Of String))
                If Value Is Nothing Then
                    Session("UserDomains") = ""
                    Exit Property
                End If
                Dim result As String = ""
                For Each l As String In Value
                    result = result + l + ";"
                Next
                Session("UserDomains") = result
            End Set
        End Property


        Public Sub New()
            Me.Session = System.Web.HttpContext.Current.Session
        End Sub ' New

        Public Sub Clear()
            ' The keys stay in session with empty values. UserSID becomes Nothing, which
            ' GetUserStatus treats as no user.
            Me.UserSID = Nothing
            Me.UserRoles = ""
            Me.UserName = ""
            Me.UserDomains = Nothing
        End Sub ' Clear


    End Class
#End Region
End Class
End Namespace
