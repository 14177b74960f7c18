Imports BaseClasses.Web.UI.WebControls
Imports BaseClasses.Configuration

Namespace Utils
    ''' <summary>
    ''' ISecurity that checks nothing. Every call succeeds and no session state is written.
    ''' </summary>
    Public Class NoneSecurity
        Implements ISecurity

        Private _loggingInDelegate As Web.UI.BasePage.RaiseLogEventDelegate


        Public Function GetUserStatus() As String Implements ISecurity.GetUserStatus
            ' Returns Nothing, where RoleBasedSecurity returns "" for a signed-out user. Callers
            ' must handle both.
            Return Nothing
        End Function

        Public Sub InitializeDelegate(logDelegate As BaseClasses.Web.UI.BasePage.RaiseLogEventDelegate) Implements ISecurity.InitializeDelegate
            _loggingInDelegate = logDelegate
        End Sub

        'Takes the same params as the role based one so it can be plugged in without affecting the callers
        'but there is no action within this class as no security is needed
        Public Function SetUser(userName As String, Optional userID As String = "", Optional userRoles As String = "") As Boolean Implements ISecurity.SetUser
            ' Returns True without storing a user, so later name or role lookups see no login.
            Return True
        End Function


        Public Function Logout(ByVal page As BaseClasses.Web.UI.BasePage) As Boolean Implements ISecurity.Logout
            Return True
        End Function

        Public Function SetLoginInfo(userName As String, userPassword As String, ByRef errorMessage As String) As Boolean Implements ISecurity.SetLoginInfo
            Return True
        End Function


        Public Function ValidateCurrentUser(appRoles As String) As SecurityControls.ValidationResults Implements ISecurity.ValidateCurrentUser

            ' Every page is allowed whatever appRoles holds. The configured role manager is not
            ' consulted.
            Return SecurityControls.ValidationResults.Validated_inRole

        End Function

    End Class
End Namespace
