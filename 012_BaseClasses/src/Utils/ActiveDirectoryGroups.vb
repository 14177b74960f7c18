Imports System.DirectoryServices

Namespace Utils
''' <summary>
''' Role management by Windows users groups: a user's roles are the Active Directory groups the
''' user is a member of, written domain\group, and the page roles sit between WUG tags.
''' </summary>
Public Class ActiveDirectoryGroups
    Implements IRolesManagement

    ''' <summary>
    ''' Roles are domain\role strings as with AzMan, so they are checked the same way.
    ''' </summary>
    Public Function ValidateUserRoles(ByVal roles As String) As SecurityControls.ValidationResults Implements IRolesManagement.ValidateUserRoles
        Return New AzManRoles().ValidateUserRoles(roles)
    End Function

    ''' <summary>
    ''' Looks the user up in each domain's directory (providerCS, when given, is the LDAP path,
    ''' otherwise LDAP://domain) and returns "domain\NOT_ANONYMOUS;domain\group;..." for each
    ''' domain where the user was found, or Nothing when none.
    ''' </summary>
    Public Function GetUserRoles(ByVal user As String, ByVal password As String, ByVal providerCS As String, ByVal domains() As String) As String Implements IRolesManagement.GetUserRoles
        If String.IsNullOrEmpty(user) OrElse domains Is Nothing Then Return Nothing
        ' "corp\jdoe" and "jdoe@corp.com" both give "jdoe".
        Dim accountName As String = user
        If user.Contains("\") OrElse user.Contains("/") Then accountName = user.Substring(user.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        If accountName.Contains("@") Then accountName = accountName.Substring(0, accountName.IndexOf("@"c))

        Dim allRoles As String = ""
        For Each dom As String In domains
            Try
                Dim path As String = If(String.IsNullOrEmpty(providerCS), "LDAP://" & dom, providerCS)
                Using entry As New DirectoryEntry(path, dom & "\" & accountName, password)
                    Using searcher As New DirectorySearcher(entry)
                        searcher.Filter = "(sAMAccountName=" & accountName & ")"
                        searcher.PropertiesToLoad.Add("memberOf")
                        Dim found As SearchResult = searcher.FindOne()
                        If found Is Nothing Then Continue For
                        allRoles &= dom & "\NOT_ANONYMOUS;"
                        For Each groupDn As Object In found.Properties("memberOf")
                            ' "CN=Sales,OU=Groups,DC=corp" gives "Sales".
                            Dim cn As String = CStr(groupDn).Split(","c)(0)
                            allRoles &= dom & "\" & cn.Substring(cn.IndexOf("="c) + 1) & ";"
                        Next
                    End Using
                End Using
            Catch ex As Exception
                ' A domain that cannot be reached or refuses the credentials adds no roles.
            End Try
        Next
        If allRoles = "" Then Return Nothing
        Return allRoles
    End Function

    ''' <summary>
    ''' The text between the first WUG tags of requiredRoles; "" when there are none.
    ''' </summary>
    Public Function GetMatchingRoles(ByVal requiredRoles As String) As String Implements IRolesManagement.GetMatchingRoles
        If requiredRoles Is Nothing Then Return Nothing
        Dim startIndex As Integer = requiredRoles.IndexOf("<WUG>", StringComparison.InvariantCulture)
        Dim endIndex As Integer = requiredRoles.IndexOf("</WUG>", StringComparison.InvariantCulture)
        If startIndex = -1 OrElse endIndex = -1 Then Return ""
        startIndex += "<WUG>".Length
        Return requiredRoles.Substring(startIndex, endIndex - startIndex)
    End Function

End Class
End Namespace
