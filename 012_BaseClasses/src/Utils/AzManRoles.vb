Imports BaseClasses.Data
Imports System.Configuration
Imports System.Web.Security
Imports System.Web
Imports BaseClasses.Security
Imports BaseClasses.Configuration

Namespace Utils
''' <summary>
''' Contains functionality that is specific to azman roles.
''' </summary>
''' <remarks></remarks>
Public Class AzManRoles
    Implements IRolesManagement


#Region " User Roles Processing "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Validates the current user is having at least one of the roles, 
    ''' or is member of a role, which in turn includes another role in the list.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function ValidateUserRoles(ByVal roles As String) As SecurityControls.ValidationResults Implements IRolesManagement.ValidateUserRoles
        ' With no authentication configured, every page is granted.
        If ApplicationSettings.Current.AuthenticationType = "None" Then
            Return SecurityControls.ValidationResults.Validated_inRole
        End If

        Dim userDomain As String

        Dim domainSeparatorChars() As Char = {"\"c, "/"c}

        Dim matchingRoles As String = ""

        Dim userName As String = ""

        Dim session As System.Web.SessionState.HttpSessionState = HttpContext.Current.Session

        userName = SecurityControls.GetCurrentUserName()

        If (userName IsNot Nothing AndAlso userName.Trim() <> "") Then
            Dim specifiedUserRoles As List(Of String) = New List(Of String)

            Select Case ApplicationSettings.Current.AuthenticationType
                Case "ActiveDirectory"
                    ' get roles from the cached data, avoiding the additional hits to the database...
                    Dim currentUserRoles As String = session("UserRole")

                    ' The cached value is a ";"-separated list, and empty entries are dropped.
                    Dim uRoles() As String = currentUserRoles.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                    If (uRoles IsNot Nothing AndAlso uRoles.Length > 0) Then
                        For Each uRole As String In uRoles
                            specifiedUserRoles.Add(uRole)
                        Next
                    End If
            End Select


            ' Without cached roles, domain names are taken from the user name so that the
            ' NOT_ANONYMOUS entries below can still be built.
            If (specifiedUserRoles.Count = 0) Then
                ''''''''''''''
                '
                ' generalise the user's name if specified in the email format
                '
                ''''''''''''''
                Dim nameSeparatorChars() As Char = {"@"c, "/"c, "\"c}
                Dim domSeparatorChars() As Char = {"."c}

                If userName.Contains("@") Then
                    Dim nameParts() As String = userName.Split(nameSeparatorChars, StringSplitOptions.RemoveEmptyEntries)
                    Dim domainParts() As String = nameParts(1).ToLower().Split(domSeparatorChars, StringSplitOptions.RemoveEmptyEntries)

                    Select Case domainParts.Length - 2
                        Case -2
                        Case -1
                            specifiedUserRoles.Add(domainParts(0))
                        Case Else
                            For i As Integer = 0 To domainParts.Length - 2
                                specifiedUserRoles.Add(domainParts(i))
                            Next
                    End Select
                ElseIf userName.Contains("/") Or userName.Contains("\") Then
                    ' For "CORP\jdoe" this adds "corp".
                    Dim arr As String() = userName.Split(nameSeparatorChars, StringSplitOptions.RemoveEmptyEntries)
                    specifiedUserRoles.Add(arr(0).ToLower())
                End If
            End If

            Dim userRoles As String = SecurityControls.GetCurrentUserRoles()
            If (userRoles Is Nothing OrElse userRoles.Trim() = "") Then
                Dim x = ""
                For Each domainRole As String In specifiedUserRoles
                    ' Each entry gets a leading ";". Domains {"corp"} give ";corp\NOT_ANONYMOUS".
                    x = x & ";" & domainRole & "\NOT_ANONYMOUS"
                Next
                userRoles = x
            End If

            If SecurityControls.CompareRoleStrings1(userRoles, roles, specifiedUserRoles) Then
                Return SecurityControls.ValidationResults.Validated_inRole
            Else
                Return SecurityControls.ValidationResults.Validated_not_inRole
            End If
        End If

        ' This is reached only when no current user name was found above.
        Dim currentUser As String = ""

        If (HttpContext.Current IsNot Nothing) AndAlso (HttpContext.Current.User IsNot Nothing) AndAlso (HttpContext.Current.User.Identity IsNot Nothing) AndAlso (HttpContext.Current.User.Identity.Name IsNot Nothing) Then
            currentUser = HttpContext.Current.User.Identity.Name
        End If

        If (currentUser Is Nothing OrElse currentUser.Trim() = "") Then
            userDomain = Nothing
        Else
            If (currentUser.Contains("\") Or currentUser.Contains("/")) Then
                Dim userDetails As String() = currentUser.Split(domainSeparatorChars, StringSplitOptions.RemoveEmptyEntries)
                ' The current user is already validated. Lets not worry about validating the domain
                userDomain = userDetails(0).ToLower()
            Else
                userDomain = Nothing
            End If
        End If

        matchingRoles = SystemUtils.GetAppRolesForDomain(roles, userDomain)

        ' NO_ACCESS is checked first so that it overrides any anonymous or Everyone entry.
        If matchingRoles.Contains("NO_ACCESS") Then
            Return SecurityControls.ValidationResults.NotValidated
        End If

        If (matchingRoles.Contains("NOT_ANONYMOUS")) Then
            ' special consideration for anonymous/not_anonymous roles
            ' if you need to specify any roles for not_anonymous, 
            ' use: <domain>\NOT_ANONYMOUS (exactly in this format, with the '\NOT_ANONYMOUS' part at the end)
            ' if the domain is unknown, set the domain to "*" (in this case any domain will match, prepend "*\NOT_ANONYMOUS")
            Dim anonymousIndex As Integer = matchingRoles.IndexOf("ANONYMOUS", StringComparison.InvariantCulture)
            ' every ANONYMOUS that is not part of a NOT_ANONYMOUS grants access
            While anonymousIndex <> -1
                ' anonymousIndex < 4 keeps the start index from going negative. Otherwise the four
                ' characters before the match are compared with "NOT_". In
                ' "*\NOT_ANONYMOUS;ANONYMOUS" the first hit is skipped and the second grants
                ' access.
                If (anonymousIndex < 4 OrElse String.CompareOrdinal(matchingRoles, anonymousIndex - 4, "NOT_", 0, 4) <> 0) Then
                    Return SecurityControls.ValidationResults.Validated_inRole
                End If
                anonymousIndex = matchingRoles.IndexOf("ANONYMOUS", anonymousIndex + 1, StringComparison.InvariantCulture)
            End While
        ElseIf matchingRoles.Contains("ANONYMOUS") Then
            Return SecurityControls.ValidationResults.Validated_inRole
        End If

        If matchingRoles.Contains("Everyone") Then
            Return SecurityControls.ValidationResults.Validated_inRole
        End If

        ' Without an anonymous or Everyone match, an anonymous request is refused.
        Return SecurityControls.ValidationResults.NotValidated
    End Function


    Public Function GetUserRoles(ByVal user As String, _
    ByVal password As String, ByVal providerCS As String, _
    ByVal domains() As String) As String Implements IRolesManagement.GetUserRoles

        Dim allRoles As String = ""

        Dim domRoles() As String = Nothing

        Dim userWithoutDomain, userPart As Integer
        userWithoutDomain = If(password IsNot Nothing AndAlso password.Trim() <> "", 0, 1)
        userPart = If(user IsNot Nothing AndAlso user.Trim() <> "", 0, 1)
        ' The Integer flags convert to Boolean. The current request's identity is used when either
        ' the user or the password is blank. Otherwise each domain is queried with the given
        ' credentials.
        If (userWithoutDomain Or userPart) Then
            Try
                If (HttpContext.Current Is Nothing) OrElse (HttpContext.Current.User Is Nothing) OrElse (HttpContext.Current.User.Identity Is Nothing) OrElse (HttpContext.Current.User.Identity.Name Is Nothing) OrElse (HttpContext.Current.User.Identity.Name.Trim() = "") Then
                    Return Nothing
                End If
                domRoles = Roles.GetRolesForUser(HttpContext.Current.User.Identity.Name)
                For Each dom As String In domains
                    If (domRoles IsNot Nothing) Then
                        ' The same role set is written under every domain. Domains {"corp"} and
                        ' roles {"Admin"} give "corp\NOT_ANONYMOUS;corp\Admin;".
                        allRoles = allRoles & dom & "\NOT_ANONYMOUS;"
                        For Each domRole As String In domRoles
                            allRoles = allRoles & dom & "\" & domRole & ";"
                        Next
                    End If
                Next
            Catch ex As Exception
                ' in case of exception, allow for old authentication to take place
                Return Nothing
            End Try
        Else
            For Each dom As String In domains
                domRoles = myGetRolesForUser(user, password, dom)
                If (domRoles IsNot Nothing) Then
                    allRoles = allRoles & dom & "\NOT_ANONYMOUS;"
                    For Each domRole As String In domRoles
                        allRoles = allRoles & dom & "\" & domRole & ";"
                    Next
                End If
            Next
        End If

        ' Nothing is returned when no domain produced roles, including when domains is empty.
        If (allRoles = "") Then
            'no need to log this...
            Return Nothing
        End If
        Return allRoles
    End Function


    Private Function myGetRolesForUser(ByVal userName As String, ByVal userPassword As String, ByVal userDomain As String) As String()

        Dim provider As RoleProvider = Roles.Provider
        Dim result() As String = Nothing

        Dim userNameWithoutDomain As String = userName

        ' This uses "> 0" rather than "<> -1", so a name starting with "@" is passed on unchanged.
        If (userName.IndexOf("@", StringComparison.InvariantCulture) > 0) Then
            Dim separatorChars() As Char = {"@"c, "/"c, "\"c}
            Dim userNames() As String = userName.Split(separatorChars, StringSplitOptions.RemoveEmptyEntries)
            userNameWithoutDomain = userNames(0)
        End If

        If Configuration.ApplicationSettings.Current.IsPermissionsEnoughForAzMan Then
            ' Safe zone: permissions on the current user are enough to use Roles.GetRolesForUser
            Try
                result = provider.GetRolesForUser(userDomain & "\" & userNameWithoutDomain)
                ' The jump skips the current-user and LogonUser fallbacks once a result exists.
                GoTo validResult
            Catch ex As Exception
                ' if error in GetRolesForUser, don't try again.
                Configuration.ApplicationSettings.Current.IsPermissionsEnoughForAzMan = False
            End Try
        End If

        If Not Configuration.ApplicationSettings.Current.IsPermissionsEnoughForAzMan Then
            ' The identity name is lowercased and then compared with the domain-qualified name
            ' built from the arguments.
            If (HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.User IsNot Nothing AndAlso HttpContext.Current.User.Identity IsNot Nothing AndAlso HttpContext.Current.User.Identity.Name IsNot Nothing AndAlso (HttpContext.Current.User.Identity.Name.Trim() <> "" AndAlso HttpContext.Current.User.Identity.Name.ToLower() = (userDomain & "\" & userNameWithoutDomain).ToLower())) Then
                ' current user is identical to that requested, so can safely call GetRolesForUser in context of current user...
                Try
                    result = provider.GetRolesForUser(HttpContext.Current.User.Identity.Name)
                    GoTo validResult
                Catch ex As Exception
                    ' if error in GetRolesForUser, don't try again.
                    result = Nothing
                End Try
            Else
                ' Very rare: When the Possibly unsafe zone. when user has insufficient privileges to get roles of other users or domins
                ' The following code tries to temporarily switches the user to the specified user. Then does the work...
                Try
                    Dim savedContext As System.Web.HttpContext = System.Web.HttpContext.Current
                    Dim oldIdentity As System.Security.Principal.IPrincipal = savedContext.User

                    Dim tokenHandle As IntPtr = IntPtr.Zero

                    ' Logon type 2 is interactive and provider 0 is the default provider. The
                    ' returned Boolean is not checked, so success is judged only by a non-zero
                    ' token.
                    LogonUser(userNameWithoutDomain, userDomain, userPassword, 2, 0, tokenHandle)


                    If (tokenHandle <> IntPtr.Zero) Then
                        Dim wi As System.Security.Principal.WindowsIdentity = New System.Security.Principal.WindowsIdentity(tokenHandle)

                        Dim principal As RolePrincipal = New RolePrincipal(wi)
                        ' The role provider is then queried under the logged-on identity instead
                        ' of the request's own user.
                        System.Web.HttpContext.Current.User = principal

                        Dim currentUsr As String = System.Web.HttpContext.Current.User.Identity.Name
                        If currentUsr.Contains(userNameWithoutDomain) Then
                            Try
                                result = provider.GetRolesForUser(System.Web.HttpContext.Current.User.Identity.Name)
                            Catch ex As Exception
                                ' if error in GetRolesForUser, don't try again.
                                result = Nothing
                            End Try
                        Else
                            result = Nothing
                        End If

                        ' The context and user are put back only when a token was obtained. Both
                        ' are restored before result is returned.
                        System.Web.HttpContext.Current = savedContext
                        System.Web.HttpContext.Current.User = oldIdentity

                        wi.Dispose()
                        If Environment.OSVersion.Platform = PlatformID.Win32NT Then CloseHandle(tokenHandle)

                    End If

                Catch
                    result = Nothing
                End Try
            End If
        Else
            Return Nothing
        End If

validResult:

        Return result
    End Function

#End Region

    Public Function GetMatchingRoles(ByVal requiredRoles As String) As String Implements IRolesManagement.GetMatchingRoles
        ' A Nothing input gives Nothing, while an empty input or missing tags give "".
        If requiredRoles Is Nothing Then
            Return Nothing
        End If

        If (requiredRoles = "") Then
            Return ""
        End If


        ' Only the text between the first "<AM>" and the first "</AM>" is returned.
        ' "<AM>corp\Admin</AM>" gives "corp\Admin".
        Dim startIndex As Integer = requiredRoles.IndexOf("<AM>", StringComparison.InvariantCulture)
        If (startIndex = -1) Then
            ' Permissions do not exist.
            Return ""
        End If

        startIndex = startIndex + "<AM>".Length
        Dim endIndex As Integer = requiredRoles.IndexOf("</AM>", StringComparison.InvariantCulture)
        If (endIndex = -1) Then
            ' system error: no matching azman tags.
            Return ""
        End If

        Return requiredRoles.Substring(startIndex, endIndex - startIndex)

    End Function


    Private Declare Auto Function LogonUser Lib "advapi32.dll" ( _
        ByVal lpszUsername As String, _
        ByVal lpszDomain As String, _
        ByVal lpszPassword As String, _
        ByVal dwLogonType As Integer, _
        ByVal dwLogonProvider As Integer, _
        ByRef phToken As IntPtr) As Boolean

    Private Declare Auto Function CloseHandle Lib "kernel32.dll" ( _
        ByVal hObject As IntPtr) As Boolean
End Class
End Namespace
