Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Configuration

Namespace Utils
    ''' <summary>
    ''' Roles manager that matches the page's named roles against the user's roles, with keyword
    ''' rules applied first.
    ''' </summary>
    Public Class ProprietoryRoles
        Implements IRolesManagement

        Public Function ValidateUserRoles(appRoles As String) As SecurityControls.ValidationResults Implements IRolesManagement.ValidateUserRoles
            '* This function is called from BRCsession.aspx to setup roles and other properties that may be need
            '* in a particular module. These values would typically be stored in the application database.
            '* Note: the login screen normally sets these values for specific user.
            '* Also note that functions exist for getting the current users name and roles
            '* A) ValidationResults = SecurityControls.GetCurrentUserName()
            '* B) ValidationResults = SecurityControls.GetCurrentUserRoles()

            If ApplicationSettings.Current.AuthenticationType = "None" Then
                ' With AuthenticationType "None", every page is allowed before the session is
                ' read.
                Return SecurityControls.ValidationResults.Validated_inRole
            End If

            Dim UserId As String = SecurityControls.GetCurrentUserName()
            Dim userRoles As String = SecurityControls.GetCurrentUserRoles()

            ' If not in roles they may not actually be validated and if not in groups for access - may have not logged in yet!
            If (Not IsUserHasAllowedRole(appRoles, userRoles)) Then
                ' No user name means NotValidated, so callers can tell "not logged in" from
                ' "refused".
                If UserId Is Nothing OrElse UserId.Trim = "" Then
                    Return SecurityControls.ValidationResults.NotValidated
                End If
                Return SecurityControls.ValidationResults.Validated_not_inRole
            End If

            ' OK they are validated AND in a role for access - great!
            Return SecurityControls.ValidationResults.Validated_inRole

        End Function

        Private Function IsUserHasAllowedRole(requiredRoles As String, userRoles As String) As Boolean
            '* This function compares the requiredRoles (from the datapage) against the list userRoles
            '* Function will return true if one more or more of the Required Roles (requiredRoles) is present in the User's Roles(userRoles)/
            '* If requried roles are blank then function will return true
            '* If User roles are not listed then function will behave as if User is Anonymous.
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

            ' NO_ACCESS is tested first and wins over every other keyword in the list.
            If Array.IndexOf(requiredRoleArray, "NO_ACCESS") >= 0 Then
                ' Fail - a Role is no access
                Return False
            ElseIf Array.IndexOf(requiredRoleArray, "Everyone") >= 0 Then
                ' Success - a Role is Everyone
                Return True
            ElseIf Array.IndexOf(requiredRoleArray, "ANONYMOUS") >= 0 Then
                ' We are an "anonymous" role
                If (userRoles = "ANONYMOUS") Then
                    ' Only an anonymous user returns here. A signed-in user falls through to the
                    ' role loop and is not refused outright.
                    Return True
                End If
            ElseIf (Array.IndexOf(requiredRoleArray, "NOT_ANONYMOUS") >= 0) Then
                ' NOT_ANONYMOUS
                ' Success if the users has any role that is not "ANONYMOUS"
                If (userRoles = "ANONYMOUS") Then
                    ' A NOT_ANONYMOUS page refuses a user whose roles are exactly "ANONYMOUS".
                    ' Everyone else falls through to the loop.
                    Return False
                End If
            End If

            ' Literally go through checking each comma-delimited role against our list of roles.
            ' If the array value is "NOT_ANONYMOUS" the first loop will already have been satisfied.

            Dim Anon_Allowed As Boolean = Array.IndexOf(requiredRoleArray, "NOT_ANONYMOUS") >= 0
            ' Anon_Allowed is True when the page lists NOT_ANONYMOUS. Then any user role other
            ' than ANONYMOUS passes. Example: page "NOT_ANONYMOUS" and user "NOT_ANONYMOUS;Sales"
            ' pass on the first role.
            Dim testRole As String
            For Each testRole In userRoleArray
                ' If user has "NOT_ANONYMOUS" role
                If Anon_Allowed AndAlso testRole <> "ANONYMOUS" Then

                    Return True

                    ' Otherwise, check for normal roles.
                ElseIf Array.IndexOf(requiredRoleArray, testRole) >= 0 Then

                    ' Array.IndexOf uses String.Equals here, so role names must match exactly,
                    ' including case.
                    Return True

                End If
            Next

            ' return true IF:
            '    the user has any role and the set of roles matches the local anonymous keyword [NOT_ANONYMOUS]
            '       bug: if user in [Domain_Users;NOT_ANONYMOUS] and page in [Domain_Users] then they can get in
            '       This bug will not be removed in the fix so we don't jeopardize any webs out there
            '       best solution is to have both the domain_users and the NOT_ANONYMOUS role on the page
            ' return false IF:
            '     "NO_ACCESS" no access!
            '     the set of roles do not match the user's roles
            Return False

        End Function

        ''' <summary>
        ''' Unlike NoneRoles, this returns the raw role list rather than a keyword.
        ''' "&lt;PRoles&gt;Admin;Sales&lt;/PRoles&gt;" gives "Admin;Sales".
        ''' </summary>
        Public Function GetMatchingRoles(requiredRoles As String) As String Implements IRolesManagement.GetMatchingRoles
            If requiredRoles Is Nothing Then
                Return Nothing
            ElseIf requiredRoles = "" Then
                Return ""
            End If

            Dim location1 As Integer = requiredRoles.IndexOf("<PRoles>", StringComparison.InvariantCulture)
            Dim location2 As Integer

            If location1 = -1 Then
                ' its not an Visual Web Author role definition

                If requiredRoles.IndexOf("</", StringComparison.InvariantCulture) = -1 Then
                    ' justs a list of roles
                    Return requiredRoles
                ElseIf requiredRoles.Trim().IndexOf("<", StringComparison.InvariantCulture) > 1 Then
                    ' just grab the roles outside the <somethingis>subject roles</somethingis> block
                    Return requiredRoles.Trim().Substring(0, requiredRoles.Trim().IndexOf("<", StringComparison.InvariantCulture))
                End If

                ' Markup with a closing tag whose trimmed text starts "<" at index 0 or 1 yields
                ' "".
                Return ""
            End If

            ' look for the managed user roles list
            location1 = location1 + 8
            ' The +8 skips the length of "<PRoles>" so the substring starts at the first role.
            location2 = requiredRoles.IndexOf("</PRoles>", StringComparison.InvariantCulture)

            If location2 = -1 Then
                ' Without a closing tag the result is "", the same as no roles.
                Return ""
            End If

            Return requiredRoles.Substring(location1, location2 - location1)
        End Function

        ''' <summary>
        ''' A blank or Nothing password looks the user up by name alone, with no password check. An
        ''' unknown user or any exception gives "", the same as an anonymous user.
        ''' </summary>
        Public Function GetUserRoles(userName As String, password As String, providerCS As String, domains() As String) As String Implements IRolesManagement.GetUserRoles

            ' The user name is not null - try to get their roles.
            Try

                Dim userInfo As IUserIdentityRecord
                If password Is Nothing OrElse password.Trim() = "" Then
                    userInfo = Utils.SystemUtils.GetUserInfoNoPassword(userName, "")
                Else
                    Dim errorMessage As String = ""
                    userInfo = Utils.SystemUtils.GetUserInfo(userName, password, errorMessage)
                End If

                Dim isUserRecord As Boolean = Not IsNothing(userInfo)
                Dim userRoles As String = ""

                If (isUserRecord) Then

                    Dim roles() As String = userInfo.GetUserRoles()

                    ' Every found user gets NOT_ANONYMOUS, even with no roles. {"Admin","Sales"}
                    ' gives "NOT_ANONYMOUS;Admin;Sales". Nothing gives "NOT_ANONYMOUS;".
                    If IsNothing(roles) OrElse Array.IndexOf(roles, "NOT_ANONYMOUS") < 0 Then
                        ' add "changing roles"
                        userRoles = "NOT_ANONYMOUS;"
                    End If
                    ' roles added in;
                    If Not IsNothing(roles) Then
                        userRoles = userRoles & Join(roles, ";")
                    End If

                Else

                    ' no record = not logged in.
                    userRoles = ""

                End If

                ' return null if anon, not logged in.
                Return userRoles

            Catch ex As Exception
                ' Any failure reads as "", which cannot be told apart from "no such user".
                Return ""
            End Try

        End Function

    End Class
End Namespace
