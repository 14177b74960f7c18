Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Configuration

Namespace Utils
    Partial Public Class RoleBasedSecurity
        Implements ISecurity
        ''' <summary>
        ''' Cache of Session("LoginInfo"). IsLoggedIn reloads it, so the getters call IsLoggedIn
        ''' before reading it.
        ''' </summary>
        Private sessionData As Hashtable
        ''' <summary>
        ''' Read when the instance is built. Outside a request HttpContext.Current is Nothing and
        ''' this throws, so build the instance per request.
        ''' </summary>
        Private Session As System.Web.SessionState.HttpSessionState = System.Web.HttpContext.Current.Session
        Private _loggingInDelegate As Web.UI.BasePage.RaiseLogEventDelegate

        'Returns a "" if the user is not logged in else the name of the logged in user
        Public Function GetUserStatus() As String Implements ISecurity.GetUserStatus
            If GetUserName() = "" Then
                Return ""
            Else
                Return GetUserName()
            End If
        End Function

        Public Sub InitializeDelegate(logDelegate As BaseClasses.Web.UI.BasePage.RaiseLogEventDelegate) Implements ISecurity.InitializeDelegate
            _loggingInDelegate = logDelegate
        End Sub

        'When using Windows Integrated security you can ask that the user be automatically logged in with Windows Credentials
        Public Function SetUser(userName As String, Optional userID As String = "", Optional userRoles As String = "") As Boolean Implements ISecurity.SetUser
            ' SettingIn is raised before anything changes. A cancelling handler makes SetUser
            ' return False before the Try, so session is untouched and the SetIn event in Finally
            ' is not raised.
            Dim [raiseEvent] As LogInEventArgs
            If userName Is Nothing OrElse userName.Trim = "" Then
                [raiseEvent] = New LogInEventArgs(Events.SettingIn)
            Else
                [raiseEvent] = New LogInEventArgs(Events.SettingIn, userID, userName, False) 'we dont know if logged in yet
            End If
            ' InitializeDelegate must run first. Invoking a Nothing delegate throws.
            _loggingInDelegate([raiseEvent])
            If [raiseEvent].Cancel = True Then
                Return False
            End If
            Try
                ''''''''''''''''''''''''''''''''''''''''''''''''
                ' first try to get userinfo from a identity table
                ''''''''''''''''''''''''''''''''''''''''''''''''
                If userID Is Nothing OrElse userID.Trim = "" Then
                    If userRoles Is Nothing OrElse userRoles.Trim = "" Then

                        Dim userInfo As IUserIdentityRecord = Utils.SystemUtils.GetUserInfoNoPassword(userName, "")

                        Dim isUserRecord As Boolean = Not IsNothing(userInfo)
                        If isUserRecord Then
                            Dim roles() As String = userInfo.GetUserRoles()
                            Dim userRoleList As String = ""
                            ' Every found user gets NOT_ANONYMOUS. {"Admin"} gives
                            ' "NOT_ANONYMOUS;Admin".
                            If IsNothing(roles) OrElse Array.IndexOf(roles, "NOT_ANONYMOUS") < 0 Then
                                ' add "changing roles"
                                userRoleList = "NOT_ANONYMOUS;"
                            End If
                            ' roles added in;
                            If Not IsNothing(roles) Then
                                userRoleList = userRoleList & Join(roles, ";")
                            End If
                            Dim userTableName As String = userInfo.TableAccess.TableDefinition.Name
                            If IsLoggedIn() Then
                                ClearLoginInfo()
                            End If
                            SetLoginInfo(userInfo.GetUserId(), userName, userTableName, userRoleList)
                            Return True
                        Else
                            ' not found; assume anonymous
                            If userRoles Is Nothing Then
                                userRoles = ""
                            End If
                            userRoles = userRoles.Trim()
                            ' This is a case-insensitive substring test, unlike the exact array
                            ' test above. "Sales" gives "NOT_ANONYMOUS;Sales" and "" gives
                            ' "NOT_ANONYMOUS;".
                            If Not userRoles.ToUpperInvariant.Contains("NOT_ANONYMOUS".ToUpperInvariant) Then
                                ' add "changing roles"
                                userRoles = "NOT_ANONYMOUS;" & userRoles
                            End If
                            ' With no id given, the name is the id. A blank name therefore stores
                            ' the anonymous record, because SetLoginInfo keys on a non-empty id.
                            SetLoginInfo(userName, userName, "", userRoles) ' 1- user id is the name
                            ' This is useful in say the New page where we want the roles set

                            Return True
                        End If
                    End If
                End If
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' not a user account; try using the user account table
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If Not userID Is Nothing AndAlso userID.Trim <> "" Then

                    If userRoles Is Nothing OrElse userRoles.Trim = "" Then

                        Dim userInfo As IUserIdentityRecord = Utils.SystemUtils.GetUserInfoNoPassword(userName, userID)

                        Dim isUserRecord As Boolean = Not IsNothing(userInfo)
                        If isUserRecord Then

                            Dim roles() As String = userInfo.GetUserRoles()
                            Dim userRoleList As String = ""
                            If IsNothing(roles) OrElse Array.IndexOf(roles, "NOT_ANONYMOUS") < 0 Then
                                ' add "changing roles"
                                userRoleList = "NOT_ANONYMOUS;"
                            End If
                            ' roles added in;
                            If Not IsNothing(roles) Then
                                userRoleList = userRoleList & Join(roles, ";")
                            End If

                            Dim userTableName As String = userInfo.TableAccess.TableDefinition.Name
                            If IsLoggedIn() Then
                                ClearLoginInfo()
                            End If
                            SetLoginInfo(userInfo.GetUserId(), userName, userTableName, userRoleList)
                            Return True

                        Else
                            ' not found; assume anonymous
                            If userRoles Is Nothing Then
                                userRoles = ""
                            End If
                            userRoles = userRoles.Trim()
                            If Not userRoles.ToUpperInvariant.Contains("NOT_ANONYMOUS".ToUpperInvariant) Then
                                ' add "changing roles"
                                userRoles = "NOT_ANONYMOUS;" & userRoles
                            End If
                            SetLoginInfo(userID, userName, "", userRoles)
                            Return True
                        End If
                    End If
                End If
                ''''''''''''''''''''''''''''''''''''''''''
                ' not found; just set security explicitly
                ''''''''''''''''''''''''''''''''''''''''''

                If userID Is Nothing OrElse userID.Trim = "" Then
                    ' Only reached when roles were supplied. The name doubles as id when no id is
                    ' given.
                    userID = userName
                End If
                If userRoles Is Nothing Then
                    userRoles = ""
                End If
                userRoles = userRoles.Trim()
                If Not userRoles.ToUpperInvariant.Contains("NOT_ANONYMOUS".ToUpperInvariant) Then
                    ' add NOT_ANONYMOUS if no roles are set
                    userRoles = "NOT_ANONYMOUS;" & userRoles
                End If
                SetLoginInfo(userID, userName, "", userRoles)
                Return True

            Catch ex As Exception
                ' Errors give False, but the Finally below still runs.
                Return False
            Finally
                'raise the event in finally block
                [raiseEvent] = New LogInEventArgs(Events.SetIn, GetUserID(), GetUserName(), True)
                ' Raised on every path after the Try is entered, with LoggedIn always True. The id
                ' and name are read back from the session, so they are "" when nothing was stored.
                _loggingInDelegate([raiseEvent])
            End Try
        End Function

        ' Setting the login info involves getting the app roles, user table, etc.
        Public Function SetLoginInfo(userName As String, userPassword As String, ByRef errorMessage As String) As Boolean Implements ISecurity.SetLoginInfo

            ' LoggingIn is raised first. On cancel the method returns False with no lookup, and
            ' errorMessage is left as passed.
            Dim [raiseEvent] As LogInEventArgs
            If userName Is Nothing OrElse userName.Trim = "" Then
                [raiseEvent] = New LogInEventArgs(Events.LoggingIn)
            Else
                [raiseEvent] = New LogInEventArgs(Events.LoggingIn, userName, userName, False) 'we dont know if logged in yet
            End If
            _loggingInDelegate([raiseEvent])
            If [raiseEvent].Cancel = True Then
                Return False
            End If

            Dim userInfo As IUserIdentityRecord = Utils.SystemUtils.GetUserInfo(userName, userPassword, errorMessage)

            Dim isUserRecord As Boolean = Not IsNothing(userInfo)
            If isUserRecord Then
                Dim roles() As String = userInfo.GetUserRoles()
                Dim userRoleList As String = ""
                If IsNothing(roles) OrElse Array.IndexOf(roles, "NOT_ANONYMOUS") < 0 Then
                    ' add "changing roles"
                    userRoleList = "NOT_ANONYMOUS;"
                End If
                ' roles added in;
                If Not IsNothing(roles) Then
                    userRoleList = userRoleList & Join(roles, ";")
                End If

                Dim userTableName As String = userInfo.TableAccess.TableDefinition.Name
                If IsLoggedIn() Then
                    ClearLoginInfo()
                End If
                ' This resolves to the private four-string overload, which writes the session
                ' record.
                SetLoginInfo(userInfo.GetUserId(), userName, userTableName, userRoleList)

                ' LoggedIn is raised without ids when the name or the record's id is blank.
                If userName Is Nothing OrElse userName.Trim = "" OrElse userInfo.GetUserId Is Nothing OrElse userInfo.GetUserId.Trim = "" Then
                    [raiseEvent] = New LogInEventArgs(Events.LoggedIn)
                Else
                    [raiseEvent] = New LogInEventArgs(Events.LoggedIn, userInfo.GetUserId, userName, True)
                End If
                _loggingInDelegate([raiseEvent])
                Return True
            Else
                [raiseEvent] = New LogInEventArgs(Events.LoggedIn, "", userName, False)
                Logout(Nothing)
                Return False
            End If

        End Function

        ' This function checks to see if can display the current Web page.
        Public Function ValidateCurrentUser(appRoles As String) As SecurityControls.ValidationResults Implements ISecurity.ValidateCurrentUser

            Return ApplicationSettings.Current.CurrentRoleManagement.ValidateUserRoles(appRoles)

        End Function

        ''' <summary>
        ''' Returns "ANONYMOUS" when nobody is logged in.
        ''' </summary>
        Private Function GetUserRole() As String
            If IsLoggedIn() Then
                ' IsLoggedIn has just reloaded sessionData from the session.
                Return sessionData.Item("UserRole")
            End If
            Return "ANONYMOUS"
        End Function

        Private Function GetUserID() As String
            If IsLoggedIn() Then
                Return sessionData.Item("UserId")
            End If
            Return ""
        End Function

        Private Function GetUserName() As String
            If IsLoggedIn() Then
                Return sessionData.Item("UserName")
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Behaviour depends on the RoleManagement setting. Only NO_ACCESS is applied in both
        ''' modes.
        ''' </summary>
        Private Function IsUserHasAllowedRole(requiredRoles As String, userRoles As String) As Boolean
            If userRoles Is Nothing Then
                userRoles = ""
            End If
            If Len(requiredRoles) < 1 Then
                ' anyone
                Return True
            End If
            If Len(userRoles) < 1 Then
                ' assume anonymous
                userRoles = "ANONYMOUS"
            End If

            Dim requiredRoleArray() As String = BaseClasses.Utils.SystemUtils.SplitRolesStringToArray(requiredRoles)
            Dim userRoleArray() As String = BaseClasses.Utils.SystemUtils.SplitRolesStringToArray(userRoles)

            If Array.IndexOf(requiredRoleArray, "NO_ACCESS") >= 0 Then
                ' Fail - a Role is no access
                Return False
            End If


            ' Unless RoleManagement is "None", named roles are matched as in ProprietoryRoles,
            ' without the Everyone or ANONYMOUS shortcuts.
            If Not ApplicationSettings.Current.RoleManagement = "None" Then

                ' Literally go through checking each comma-delimited role against our list of roles.
                ' If the array value is "NOT_ANONYMOUS" the first loop will already have been satisfied.
                Dim Anon_Allowed As Boolean = Array.IndexOf(requiredRoleArray, "NOT_ANONYMOUS") >= 0
                Dim testRole As String
                For Each testRole In userRoleArray
                    ' If user has "NOT_ANONYMOUS" role
                    If Anon_Allowed AndAlso testRole <> "ANONYMOUS" Then

                        ' The page lists NOT_ANONYMOUS and this user role is anything but
                        ' ANONYMOUS.
                        Return True

                        ' Otherwise, check for normal roles.
                    ElseIf Array.IndexOf(requiredRoleArray, testRole) >= 0 Then

                        Return True

                    End If
                Next

                'return true IF:
                '    the user has any role and the set of roles matches the local anonymous keyword [NOT_ANONYMOUS]
                '       bug: if user in [Domain_Users;NOT_ANONYMOUS] and page in [Domain_Users] then they can get in
                '       This bug will not be removed in the fix so we don't jeopardize any webs out there
                '       best solution is to have both the domain_users and the NOT_ANONYMOUS role on the page
                'return false IF:
                '     "NO_ACCESS" no access!
                '     the set of roles do not match the user's roles
                Return False

            Else
                ' With RoleManagement "None" this follows the NoneRoles rules, comparing the whole
                ' user role string.
                If Array.IndexOf(requiredRoleArray, "ANONYMOUS") >= 0 Then
                    If Array.IndexOf(requiredRoleArray, "NOT_ANONYMOUS") >= 0 Then
                        Return True
                    ElseIf userRoles = "ANONYMOUS" Then
                        Return True
                    End If
                    Return False
                End If
                If userRoles = "ANONYMOUS" Then
                    Return False
                End If
                Return True
            End If


        End Function

        ' Adds the keys to the session for the user
        ' The user table is the current table that the dynamic page uses for the user name and password
        ' The userRoles comes from the Roles table (it is assigned to per user based on their row in the roles table)
        Private Sub SetLoginInfo(userId As String, userName As String, userTableName As String, userRoles As String)
            ' Create new hashtable
            Dim dictLoginInfo As New Hashtable
            ' A blank or Nothing id always stores the anonymous record, whatever the other
            ' arguments are. ClearLoginInfo relies on this.
            If Len(userId) > 0 Then
                ' Add items to LoginInfo
                dictLoginInfo.Add("UserId", userId)
                dictLoginInfo.Add("UserName", userName)
                dictLoginInfo.Add("UserTable", userTableName)
                dictLoginInfo.Add("UserRole", userRoles)
            Else
                dictLoginInfo.Add("UserId", "")
                dictLoginInfo.Add("UserName", "")
                dictLoginInfo.Add("UserTable", "")
                dictLoginInfo.Add("UserRole", "ANONYMOUS")
            End If

            ' The whole table is replaced, never merged. Session and sessionData end up holding
            ' the same Hashtable.
            Session.Item("LoginInfo") = dictLoginInfo
            sessionData = dictLoginInfo
        End Sub

        Private Function IsLoggedIn() As Boolean
            '* This function tests whether any user is currently logged in.
            sessionData = Session.Item("LoginInfo")
            ' A session with no LoginInfo gets the anonymous record written, so later reads find
            ' all four keys.
            If Not IsNothing(sessionData) Then
                Dim userID As String = sessionData.Item("UserId")
                ' Logged in is decided only by a non-empty UserId.
                If Len(userID) > 0 Then
                    Return True
                End If
            Else
                ClearLoginInfo()
            End If
            Return False
        End Function

        ''' <summary>
        ''' Raises LoggingOut (a cancel keeps the user signed in), clears the login information and
        ''' raises LoggedOut.
        ''' </summary>
        Public Function Logout(ByVal page As BaseClasses.Web.UI.BasePage) As Boolean Implements ISecurity.Logout
            Dim [raiseEvent] As LogInEventArgs
            Dim userID As String = GetUserID()
            Dim userName As String = GetUserName()
            If userID = "" Then
                [raiseEvent] = New LogInEventArgs(Events.LoggingOut)
            Else
                [raiseEvent] = New LogInEventArgs(Events.LoggingOut, userID, userName, True)
            End If
            _loggingInDelegate([raiseEvent])
            If [raiseEvent].Cancel Then
                Return False
            End If
            ClearLoginInfo()
            _loggingInDelegate(New LogInEventArgs(Events.LoggedOut, userID, userName, False))
            Return True
        End Function

        Private Sub ClearLoginInfo()
            '* This function sets all the login information to be an empty string
            SetLoginInfo(Nothing, Nothing, Nothing, Nothing)
        End Sub

    End Class

    ''' <summary>
    ''' Event data passed to the logging delegate. Cancel is read only after SettingIn and
    ''' LoggingIn, before any session change.
    ''' </summary>
    Public Class LogInEventArgs
        Inherits EventArgs
        Private _cancel As Boolean
        Public Property Cancel As Boolean
            Get
                Return _cancel
            End Get
            Set(value As Boolean)
                _cancel = value
            End Set
        End Property

        Private _loggedInUserID As String
        Public Property LoggedInUserID As String
            Get
                Return _loggedInUserID
            End Get
            Set(value As String)
                _loggedInUserID = value
            End Set
        End Property

        Private _loggedInUserName As String
        Public Property LoggedInUserName As String
            Get
                Return _loggedInUserName
            End Get
            Set(value As String)
                _loggedInUserName = value
            End Set
        End Property

        Private _loggedIn As Boolean = False
        Public Property LoggedIn As Boolean
            Get
                Return _loggedIn
            End Get
            Set(value As Boolean)
                _loggedIn = value
            End Set
        End Property

        Private _eventType As Events
        Public Property EventType As Events
            Get
                Return _eventType
            End Get
            Set(value As Events)
                _eventType = value
            End Set
        End Property


        Public Sub New(eventType As Events, userID As String, userName As String, loggedIn As Boolean)
            _cancel = False
            _loggedInUserID = userID
            _loggedInUserName = userName
            _loggedIn = loggedIn
            _eventType = eventType
        End Sub

        ''' <summary>
        ''' For events with no known user. Id and name are "" rather than Nothing.
        ''' </summary>
        Public Sub New(eventType As Events)
            _cancel = False
            _loggedInUserID = ""
            _loggedInUserName = ""
            _loggedIn = False
            _eventType = eventType
        End Sub

    End Class

End Namespace
