' Implements the role checks for the case where no role store is used: every user gets a fixed
' anonymous role list, and page access is decided only by a few keyword roles. ValidateUserRoles
' skips all checks when authentication is "None". Otherwise it reads the current user name and
' role string from SecurityControls, tests them with IsUserHasAllowedRole, and uses the name to
' tell a signed-out user from a signed-in user who lacks the role. GetMatchingRoles reduces a
' page's role definition to a single keyword.
Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Configuration

Namespace Utils
    Public Class NoneRoles
        Implements IRolesManagement

        ''' <summary>
        ''' All four arguments are ignored, so every caller receives the same two-entry,
        ''' semicolon-separated anonymous role list.
        ''' </summary>
        Public Function GetUserRoles(user As String, password As String, providerCS As String, domains() As String) As String Implements IRolesManagement.GetUserRoles

            Return "ANONYMOUS;All Domains\ANONYMOUS"

        End Function

        Public Function ValidateUserRoles(roles As String) As SecurityControls.ValidationResults Implements IRolesManagement.ValidateUserRoles

            ' When authentication is off, every page is allowed before any user data is read.
            If ApplicationSettings.Current.AuthenticationType = "None" Then
                Return SecurityControls.ValidationResults.Validated_inRole
            End If

            Dim UserId As String = SecurityControls.GetCurrentUserName()
            Dim userRoles As String = SecurityControls.GetCurrentUserRoles()

            ' If not in roles they may not actually be validated and if not in groups for access - may have not logged in yet!
            If (Not IsUserHasAllowedRole(roles, userRoles)) Then
                ' A blank or whitespace-only name is treated as not logged in. Any non-blank name
                ' is treated as logged in but lacking the role.
                If UserId Is Nothing OrElse UserId.Trim = "" Then
                    Return SecurityControls.ValidationResults.NotValidated
                End If
                Return SecurityControls.ValidationResults.Validated_not_inRole
            End If

            ' OK they are validated AND in a role for access - great!
            Return SecurityControls.ValidationResults.Validated_inRole

        End Function

        ''' <summary>
        ''' Only the keywords NO_ACCESS, Everyone, ANONYMOUS and NOT_ANONYMOUS are checked. Any
        ''' other required role never matches a specific user role.
        ''' </summary>
        Private Function IsUserHasAllowedRole(requiredRoles As String, userRoles As String) As Boolean
            If userRoles Is Nothing Then
                userRoles = ""
            End If
            ' An empty or Nothing requirement allows everyone, because Len of Nothing is 0.
            If Len(requiredRoles) < 1 Then
                ' anyone
                Return True
            End If
            ' The user is treated as anonymous when no roles are known.
            If Len(userRoles) < 1 Then
                ' assume anonymous
                userRoles = "ANONYMOUS"
            End If

            Dim requiredRoleArray() As String = BaseClasses.Utils.SystemUtils.SplitRolesStringToArray(requiredRoles)
            Dim userRoleArray() As String = BaseClasses.Utils.SystemUtils.SplitRolesStringToArray(userRoles)

            ' NO_ACCESS is checked first, so it wins over Everyone when both are listed.
            If Array.IndexOf(requiredRoleArray, "NO_ACCESS") >= 0 Then
                ' Fail - a Role is no access
                Return False
            End If

            If Array.IndexOf(requiredRoleArray, "Everyone") >= 0 Then
                Return True
            End If

            ' This compares the whole role string. For example, user roles "ANONYMOUS;Admin" with
            ' required "ANONYMOUS" give False.
            If Array.IndexOf(requiredRoleArray, "ANONYMOUS") >= 0 Then
                If Array.IndexOf(requiredRoleArray, "NOT_ANONYMOUS") >= 0 Then
                    Return True
                ElseIf userRoles = "ANONYMOUS" Then
                    Return True
                End If
                Return False
            End If

            ' For any other requirement, a known non-anonymous user passes. For example, required
            ' "Admin" with user roles "Sales" gives True.
            If userRoles = "ANONYMOUS" Then
                Return False
            End If
            ' let the app check further which roles the user has
            Return True

        End Function

        ''' <summary>
        ''' Returns Nothing for Nothing, and "" when no role list can be extracted. Otherwise it
        ''' returns one keyword.
        ''' </summary>
        Public Function GetMatchingRoles(requiredRoles As String) As String Implements IRolesManagement.GetMatchingRoles
            If requiredRoles Is Nothing Then
                Return Nothing
            ElseIf requiredRoles = "" Then
                Return ""
            End If

            Dim location1 As Integer = 0
            Dim location2 As Integer
            Dim neededRoles As String = ""

            location1 = requiredRoles.IndexOf("<PRoles>", StringComparison.InvariantCulture)
            ' Without a <PRoles> tag, text with no closing tag is used whole. Otherwise only text
            ' before the first "<" is kept, and only when that "<" is at index 2 or later of the
            ' trimmed string.
            If location1 = -1 Then
                ' its not an Visual Web Author role definition

                If requiredRoles.IndexOf("</", StringComparison.InvariantCulture) = -1 Then
                    ' justs a list of roles
                    neededRoles = requiredRoles
                ElseIf requiredRoles.Trim().IndexOf("<", StringComparison.InvariantCulture) > 1 Then
                    ' just grab the roles outside the <somethingis>subject roles</somethingis> block
                    neededRoles = requiredRoles.Trim().Substring(0, requiredRoles.Trim().IndexOf("<", StringComparison.InvariantCulture))
                End If
            Else
                ' look for the managed user roles list
                location1 = location1 + 8
                ' The start was advanced by 8, the length of "<PRoles>". If "</PRoles>" is
                ' missing, the result stays empty.
                location2 = requiredRoles.IndexOf("</PRoles>", StringComparison.InvariantCulture)

                If Not location2 = -1 Then
                    neededRoles = requiredRoles.Substring(location1, location2 - location1)
                End If
            End If

            If neededRoles = "" Then
                Return ""
            End If

            ' Convert to our form of roles
            If neededRoles.IndexOf("Everyone", StringComparison.InvariantCulture) <> -1 Then
                Return "Everyone"
            End If
            If neededRoles.IndexOf("NO_ACCESS", StringComparison.InvariantCulture) <> -1 Then
                Return "NO_ACCESS"
            End If
            ' These are case-sensitive substring tests. NOT_ANONYMOUS must be tested before
            ' ANONYMOUS because it contains it.
            If neededRoles.IndexOf("NOT_ANONYMOUS", StringComparison.InvariantCulture) <> -1 Then
                Return "NOT_ANONYMOUS"
            End If
            If neededRoles.IndexOf("ANONYMOUS", StringComparison.InvariantCulture) <> -1 Then
                Return "ANONYMOUS"
            End If

            ' Any other role list becomes NOT_ANONYMOUS. For example,
            ' "<PRoles>Admin;Sales</PRoles>" becomes "Admin;Sales" and then NOT_ANONYMOUS.
            Return "NOT_ANONYMOUS"

        End Function

    End Class
End Namespace
