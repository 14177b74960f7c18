Imports System.Collections.Generic
Imports System.Web
Imports System.Web.SessionState
Imports BaseClasses.Data
Imports System.DirectoryServices


Namespace Utils


	''' <summary>
	''' This class is used to store a set of generic (feed-back agnostic) security control related functions.
	''' </summary>
	Public Class SecurityControls

		''' <summary>
		''' Returned by the SharePoint role manager; NotValidated is treated as deny.
		''' </summary>
		Enum ValidationResults
			Validated_inRole = 0
			Validated_not_inRole = 1
			NotValidated = 2
		End Enum

		''' <summary>
		''' Returns true if current user is in one of the roles in role list.
		''' </summary>
		''' <param name="appRoles">semi-colon separated strimg of roles</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function IsUserInRole(ByVal appRoles As String) As Boolean
			Dim context As HttpContext = HttpContext.Current
			' A Nothing or empty result leaves the list empty, which the overload below treats as
			' allow.
			Dim appRolesArr() As String = SystemUtils.SplitRolesStringToArray(appRoles)
			Dim appRolesLst As New List(Of String)
			If appRolesArr IsNot Nothing AndAlso appRolesArr.Length > 0 Then
				Dim aRole As String
				For Each aRole In appRolesArr
					appRolesLst.Add(aRole)
				Next
			End If
			Return SecurityControls.IsUserInRole(context, appRolesLst)
		End Function

		''' <summary>
		''' Returns true if current user is in one of the roles in role list.
		''' </summary>
		''' <param name="context">Current HttpContext</param>
		''' <param name="appRolesLst">list of roles</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared Function IsUserInRole(ByVal context As HttpContext, ByVal appRolesLst As IList) As Boolean
			' An empty or missing role list allows access even without a request context, so the
			' allow check at 56 must stay after this deny and before context is dereferenced at
			' 59.
			If context Is Nothing AndAlso (appRolesLst IsNot  Nothing AndAlso appRolesLst.Count() > 0)  Then
				Return False
			End If
			' No roles configured for the feature means open access.
			If appRolesLst Is Nothing OrElse appRolesLst.Count() = 0 Then
				Return True
			End If
			Dim session As HttpSessionState = context.Session
			If session Is Nothing AndAlso (appRolesLst IsNot  Nothing AndAlso appRolesLst.Count() > 0)  Then
				Return False
			End If
			Dim userRoles As String = ""
			Dim uDomains As New List(Of String)

			' The trailing ";" is harmless because CompareRoleStrings1 splits with
			' RemoveEmptyEntries.
			Dim appRoles As String = ""
			Dim role As String
			For Each role In appRolesLst
				appRoles &= role & ";"
			Next

			' An unrecognised authentication type falls through to the final compare with empty
			' user roles, so only "Everyone" or "ANONYMOUS" in All Domains can grant access.
			Select Case BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType
				Case "ProprietorySecurity"
					uDomains.Add("All Domains")
					Dim li As Hashtable = session(SessionConst.LoginInfo)
					If li Is Nothing AndAlso (appRolesLst IsNot Nothing AndAlso appRolesLst.Count() > 0) Then
						Return False
					End If
					Dim usrName As String = CType(li(SessionConst.UserName), String)
					If usrName Is Nothing OrElse usrName.Trim() = "" Then
						' No user name is handled as anonymous: Nothing roles and domains send the
						' compare down its anonymous branch.
						Return CompareRoleStrings1(Nothing, appRoles, Nothing)
					End If
					' Role management "None" admits any signed-in user. It is checked after the
					' name so that anonymous users are still role-checked.
					If BaseClasses.Configuration.ApplicationSettings.Current.RoleManagement = "None" Then
						Return True
					End If
					userRoles = CType(li(SessionConst.UserRole), String)
					If userRoles Is Nothing OrElse userRoles.Trim() = "" Then
						' A signed-in user with no roles still needs a non-empty role string so
						' the compare takes its signed-in branch, where NOT_ANONYMOUS and Everyone
						' entries grant access.
						userRoles = "All Domains\NOT_ANONYMOUS"
						Return CompareRoleStrings1(userRoles, appRoles, uDomains)
					End If
				Case "ActiveDirectory", "WindowsSecurity"
					Dim usrName As String = CType(session(SessionConst.UserName), String)
					If usrName Is Nothing OrElse usrName.Trim() = "" Then
						Return CompareRoleStrings1(Nothing, appRoles, Nothing)
					End If
					If BaseClasses.Configuration.ApplicationSettings.Current.RoleManagement = "None" Then
						Return True
					End If
					' The stored domains string is split on semicolons only. A missing or empty
					' list denies access.
					Dim uDomainsCommaSeparatedList As String = CType(session(SessionConst.UserDomains), String)
					Dim separator As Char() = ";".ToCharArray()
					If uDomainsCommaSeparatedList Is Nothing Then
						Return False
					End If
					Dim uDomainsArray As String() = uDomainsCommaSeparatedList.Split(separator, StringSplitOptions.RemoveEmptyEntries)
					If uDomainsArray.Length = 0 Then
						Return False
					End If
					Dim uDomain As String
					For Each uDomain In uDomainsArray
						uDomains.Add(uDomain)
					Next
					userRoles = CType(session(SessionConst.UserRole), String)
					If userRoles Is Nothing OrElse userRoles.Trim() = "" Then
						userRoles = ""
						Dim uDom As String
						For Each uDom In uDomains
							' Builds e.g. ";corp\NOT_ANONYMOUS;lab\NOT_ANONYMOUS" for domains corp
							' and lab. The leading ";" is dropped by the split.
							userRoles &= ";" & uDom & "\NOT_ANONYMOUS"
						Next
						Return CompareRoleStrings1(userRoles, appRoles, uDomains)
					End If
				Case "SharePoint"
					Dim usrname As String = CType(session(SessionConst.UserName), String)
					userRoles = CType(session(SessionConst.UserRole), String)
					' Only SharePoint role management is honoured in this mode; any other setting
					' denies.
					If BaseClasses.Configuration.ApplicationSettings.Current.RoleManagement = "SharePoint" Then
						Select Case BaseClasses.Configuration.ApplicationSettings.Current.CurrentRoleManagement.ValidateUserRoles(appRoles)
							' A result outside these three cases falls through to the string
							' compare with no user domains.
							Case SecurityControls.ValidationResults.NotValidated
								Return False
							Case SecurityControls.ValidationResults.Validated_inRole
								Return True
							Case SecurityControls.ValidationResults.Validated_not_inRole
								Return False
						End Select
					Else
						Return False
					End If
				Case "None"
					Return True
			End Select

			Return CompareRoleStrings1(userRoles, appRoles, uDomains)
		End Function

		''' <summary>
		''' Compares values of security permissions (roles) for the current session user with list of roles allowed for the object.
		''' This funciton handles both Proprietory and Windows implementation of security
		''' Returns true if access to the object is allowed for the user
		''' </summary>
		''' <param name="userRoles"></param>
		''' <param name="allowedRoles"></param>
		''' <returns></returns>
		''' <remarks>
		''' This function uses the following rules to define roles:
		''' userRoles & allowedRoles are strings which contains roles separatedd by comma, semicolon or both.
		''' Also allowed roles and usre roles may be defined as "All Domains"\Everyone"
		''' Domain value "All Domains" means any domain.
		''' Role values "Everyone" and "ANONYMOUS" means any user including anonymous.
		''' "ANONYMOUS" means anonymous user only. 
		''' "NOT_ANONYMOUS" means any user except anonymous
		''' </remarks>
		Public Shared Function CompareRoleStrings1(ByVal userRoles As String, ByVal allowedRoles As String, ByVal uDomains As List(Of String)) As Boolean
			' tests for valid permissions (no need to agree on nulls)
			' GTG if the permissions were not set on the feature, or the user has supplied permissions
			Dim delims As Char() = {","c, ";"c}
			' As in IsUserInRole, no allowed roles means allow.
			If allowedRoles Is Nothing OrElse allowedRoles.Trim() = "" Then
				Return True
			End If

			Dim allowedRolesElements As String() = allowedRoles.Split(delims, StringSplitOptions.RemoveEmptyEntries)
			If userRoles Is Nothing OrElse userRoles.Trim() = "" Then
				Return CompareRoleArrays1(Nothing, allowedRolesElements, uDomains)
			End If

			Dim userRolesElements As String() = userRoles.Split(delims, StringSplitOptions.RemoveEmptyEntries)
			Return CompareRoleArrays1(userRolesElements, allowedRolesElements, uDomains)
		End Function

		''' <summary>
		''' Compares values of security permissions (roles) for the current session user with list of roles allowed for the object
		''' This function handels both Proprietory and Windows implementation of security
		''' </summary>
		''' <param name="usrArray"></param>
		''' <param name="appArray"></param>
		''' <param name="uDomains"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function CompareRoleArrays1(ByVal usrArray() As String, ByVal appArray() As String, ByVal uDomains As List(Of String)) As Boolean
			Dim i, f As Integer
			If usrArray IsNot Nothing AndAlso usrArray.Length > 0 Then
				For i = 0 To usrArray.Length - 1
					' Entries are trimmed in place, overwriting the caller's array.
					usrArray(i) = usrArray(i).Trim()
				Next
			End If
			If appArray IsNot Nothing AndAlso appArray.Length > 0 Then
				For i = 0 To appArray.Length - 1
					appArray(i) = appArray(i).Trim()
				Next
			End If
			Dim strDelimiters As Char() = New Char(1) {"\"c, "/"c}
			' appArray must not be Nothing; CompareRoleStrings1 always passes a split array.
			Dim len1 As Integer = appArray.Length
			Dim appdomain As New List(Of String)
			' Only rows 0 to len1-1 and columns 0 and 1 are used.
			Dim appArr(len1, 2) As String
			For i = 0 To len1 - 1
				' Exactly two parts give domain and role, e.g. "CORP\Admins" gives ("corp",
				' "admins"). Any other count keeps the whole entry as a role in All Domains, so
				' "Admins" gives ("all domains", "admins").
				Dim part() As String = appArray(i).Split(strDelimiters, StringSplitOptions.None)
				If part.Length = 2 Then
					appArr(i, 0) = part(0).ToLower
					appArr(i, 1) = part(1).ToLower
				Else
					appArr(i, 0) = "All Domains".ToLower
					appArr(i, 1) = appArray(i).ToLower
				End If
				' NO_ACCESS denies its whole domain whatever other entries grant, regardless of
				' list order.
				If StringUtils.InvariantLCase(appArr(i, 1)) = StringUtils.InvariantLCase("NO_ACCESS") Then
					'add domain to the list of "wide denials"
					If StringUtils.ContainsInvariant(appdomain, appArr(i, 0)) = -1 Then
						appdomain.Add(appArr(i, 0))
					End If
				End If
			Next
			' A bare "NO_ACCESS" or "All Domains\NO_ACCESS" denies everyone. This runs before any
			' grant check so that deny wins.
			If StringUtils.ContainsInvariant(appdomain, "All Domains".ToLower) >= 0 Then
				Return False 'All domain access denied
			End If
			'For Domains which are not in "wide denied" add to domain
			If usrArray Is Nothing Then
				' Anonymous users are granted only by All Domains entries for Everyone or
				' ANONYMOUS. Entries tied to a specific domain never admit them.
				For i = 0 To len1 - 1
					If StringUtils.ContainsInvariant(appdomain, appArr(i, 0)) = -1 Then
						If StringUtils.InvariantLCase(appArr(i, 0)) = StringUtils.InvariantLCase("All Domains") Then
							'for unlogined user with domain "All domains"
							If (StringUtils.InvariantLCase(appArr(i, 1)) = StringUtils.InvariantLCase("Everyone") Or StringUtils.InvariantLCase(appArr(i, 1)) = StringUtils.InvariantLCase("ANONYMOUS")) Then
								Return True
							End If
						End If
					End If
				Next
			Else 'user authorised
				Dim len2 As Integer = usrArray.Length
				Dim usrArr(len2, 2) As String
				For i = 0 To len2 - 1
					Dim part1() As String = usrArray(i).Split(strDelimiters, StringSplitOptions.None)
					If part1.Length = 2 Then
						usrArr(i, 0) = part1(0).ToLower
						usrArr(i, 1) = part1(1).ToLower
					Else
						usrArr(i, 0) = "All Domains".ToLower
						usrArr(i, 1) = usrArray(i).ToLower
					End If
				Next
				For f = 0 To len1 - 1
					' An entry counts only if its domain is not denied and is either one of the
					' user's domains or All Domains.
					If StringUtils.ContainsInvariant(appdomain, appArr(f, 0)) = -1 AndAlso (StringUtils.ContainsInvariant(uDomains, appArr(f, 0)) >= 0 Or StringUtils.InvariantLCase(appArr(f, 0)) = StringUtils.InvariantLCase("All Domains")) Then
						' Everyone and NOT_ANONYMOUS admit any signed-in user without a matching
						' user role.
						If StringUtils.InvariantLCase(appArr(f, 1)) = StringUtils.InvariantLCase("Everyone") Or StringUtils.InvariantLCase(appArr(f, 1)) = StringUtils.InvariantLCase("NOT_ANONYMOUS") Then
							Return True
						End If
						For x As Integer = 0 To len2 - 1
							' Matching is one-way: user role "corp\admins" satisfies allowed
							' "Admins", but user role "Admins" does not satisfy allowed
							' "CORP\Admins".
							If (StringUtils.InvariantLCase(usrArr(x, 0)) = StringUtils.InvariantLCase(appArr(f, 0)) Or StringUtils.InvariantLCase(appArr(f, 0)) = StringUtils.InvariantLCase("All Domains")) And (StringUtils.InvariantLCase(usrArr(x, 1)) = StringUtils.InvariantLCase(appArr(f, 1))) Then
								Return True
							End If
						Next
					End If
				Next
			End If
			' Default is deny.
			Return False
		End Function

		''' <summary>
		''' Returns a string that contains a comma separated list of elements of the current user roles.
		''' </summary>
		''' <returns></returns>
		Public Shared Function GetCurrentUserRoles() As String
			' Requires a current request; HttpContext.Current is dereferenced without a check.
			Dim session As HttpSessionState = HttpContext.Current.Session
			If session Is Nothing Then
				Return ""
			End If
			Dim userRole As String = ""
			Select Case BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType
				Case "ProprietorySecurity"
					Dim li As Hashtable = session(SessionConst.LoginInfo)
					If li Is Nothing Then
						Return ""
					End If
					' Returns the stored string as is, which may be Nothing when no role was set.
					userRole = CType(li(SessionConst.UserRole), String)
				Case "ActiveDirectory", "WindowsSecurity", "SharePoint"
					userRole = CType(session(SessionConst.UserRole), String)
				Case "None"
					userRole = ""
			End Select
			Return userRole
		End Function

		''' <summary>
		''' Returns the current user name (login) or an empty string if none stored in the session.
		''' </summary>
		''' <returns></returns>
		Public Shared Function GetCurrentUserName() As String
			Dim session As HttpSessionState = HttpContext.Current.Session
			If session Is Nothing Then
				Return ""
			End If
			Dim userName As String = ""
			Select Case BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType
				Case "ProprietorySecurity"
					Dim li As Hashtable = session(SessionConst.LoginInfo)
					If li Is Nothing Then
						Return ""
					End If
					userName = CType(li(SessionConst.UserName), String)
				Case "ActiveDirectory", "WindowsSecurity", "SharePoint"
					userName = CType(session(SessionConst.UserName), String)
				Case "None"
					userName = ""
			End Select
			Return userName
		End Function

		''' <summary>
		''' Returns the current User ID or an empty string if no user is logged-in.
		''' </summary>
		''' <returns></returns>
		Public Shared Function GetCurrentUserID() As String
			Dim session As HttpSessionState = HttpContext.Current.Session
			If session Is Nothing Then
				Return ""
			End If
			Dim userID As String = ""
			Select Case BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType
				Case "ProprietorySecurity"
					Dim li As Hashtable = session(SessionConst.LoginInfo)
					If li Is Nothing Then
						Return ""
					End If
					userID = CType(li(SessionConst.UserID), String)
				Case "ActiveDirectory", "WindowsSecurity", "SharePoint"
					userID = CType(session(SessionConst.UserID), String)
				Case "None"
					userID = ""
			End Select
			Return userID
		End Function

		''' <summary>
		''' Sets user name in the session for the current session depending on the user security settings.
		''' </summary>
		''' <param name="usrName"></param>
		''' <remarks>This function should be defined for ProprietorySecurity only</remarks>
		Public Shared Sub SetCurrentUserName(ByVal usrName As String)
			Dim session As HttpSessionState = HttpContext.Current.Session
			If session Is Nothing Then
				Return
			End If
			Select Case BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType
				Case "ProprietorySecurity"
					' In proprietary mode the name, ID and roles live inside the LoginInfo table,
					' not under their own session keys. Nothing is written until that table
					' exists.
					Dim li As Hashtable = session(SessionConst.LoginInfo)
					If li Is Nothing Then
						Return
					End If
					li(SessionConst.UserName) = usrName
					session(SessionConst.LoginInfo) = li
				Case "ActiveDirectory", "WindowsSecurity", "SharePoint"
					' These modes store the value directly under its own session key.
					session(SessionConst.UserName) = usrName
				Case "None"
			End Select
		End Sub

		''' <summary>
		''' Sets userID session variable to a new value for the current session depending on the user security settings.
		''' </summary>
		''' <param name="usrID"></param>
		Public Shared Sub SetCurrentUserID(ByVal usrID As String)
			Dim session As HttpSessionState = HttpContext.Current.Session
			If session Is Nothing Then
				Return
			End If
			Select Case BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType
				Case "ProprietorySecurity"
					Dim li As Hashtable = session(SessionConst.LoginInfo)
					If li Is Nothing Then
						Return
					End If
					li(SessionConst.UserID) = usrID
					session(SessionConst.LoginInfo) = li
				Case "ActiveDirectory", "WindowsSecurity", "SharePoint"
					session(SessionConst.UserID) = usrID
				Case "None"
			End Select
		End Sub

		''' <summary>
		''' Sets user roles session variable to a new value for the current session depending on the user security settings.
		''' </summary>
		''' <param name="usrRoles">user role string</param>
		''' <remarks>This function should be defined for ProprietorySecurity only</remarks>
		Public Shared Sub SetCurrentUserRoles(ByVal usrRoles As String)
			Dim session As HttpSessionState = HttpContext.Current.Session
			If session Is Nothing Then
				Return
			End If
			Select Case BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType
				Case "ProprietorySecurity"
					Dim li As Hashtable = session(SessionConst.LoginInfo)
					If li Is Nothing Then
						Return
					End If
					li(SessionConst.UserRole) = usrRoles
					session(SessionConst.LoginInfo) = li
				Case "ActiveDirectory", "WindowsSecurity", "SharePoint"
					session(SessionConst.UserRole) = usrRoles
				Case "None"
			End Select
		End Sub

		''' <summary>
		''' Loads user record from UserIdentity table.
		''' </summary>
		''' <returns>Instance of UserIdentity Object if user record is found or Nothing otherwise.</returns>
		''' <param name="userID">Current User ID.</param>
		Public Shared Function GetUserRecord(Optional ByVal userID As String = "") As IUserIdentityRecord
			' Proprietary mode looks the record up by user ID. WindowsSecurity looks it up by user
			' name, and only with ProprietoryRoles role management. Every other mode returns
			' Nothing.
			If (BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType = "ProprietorySecurity") Then
				Try
					If userID Is Nothing OrElse userID.Trim() = "" Then
						userID = SecurityControls.GetCurrentUserID()
					End If
					If userID Is Nothing OrElse userID.Trim() = "" Then
						Return Nothing
					End If

					Dim table As IUserIdentityTable = CType(BaseClasses.Configuration.ApplicationSettings.Current.GetUserIdentityTable(), IUserIdentityTable)
					If table Is Nothing Then
						Return Nothing
					End If
					Dim sortOrder As New OrderBy(False, False)

					Dim colName As String = table.UserIdColumn.Name
					Dim kv As New KeyValue()
					kv.AddElement(colName, userID)
					Dim filter As BaseFilter = Nothing
					Dim recCount As Integer
					' Only the first record of the first page is used.
					Dim lst As ArrayList = table.GetRecordList(kv, filter, BaseFilter.CreateUserIdFilter(table, userID), Nothing, sortOrder, 0, 1, recCount)

					If recCount > 0 Then
						Return CType(lst(0), IUserIdentityRecord)
					End If
				Catch ex As Exception
					Throw
				End Try
			ElseIf (BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType = "WindowsSecurity") Then
				If (BaseClasses.Configuration.ApplicationSettings.Current.RoleManagement <> "ProprietoryRoles") Then
					Return Nothing
				End If

				Try
					Dim userName As String = SecurityControls.GetCurrentUserName()
					If userName Is Nothing OrElse userName.Trim() = "" Then
						Return Nothing
					End If

					Dim table As IUserIdentityTable = CType(BaseClasses.Configuration.ApplicationSettings.Current.GetUserIdentityTable(), IUserIdentityTable)
					If table Is Nothing Then
						Return Nothing
					End If
					Dim sortOrder As New OrderBy(False, False)

					Dim colName As String = table.UserNameColumn.Name
					Dim kv As New KeyValue()
					kv.AddElement(colName, userName)
					Dim filter As BaseFilter = Nothing
					Dim recCount As Integer
					Dim lst As ArrayList = table.GetRecordList(kv, filter, BaseFilter.CreateUserNameFilter(table, userName), Nothing, sortOrder, 0, 1, recCount)

					If recCount > 0 Then
						Return CType(lst(0), IUserIdentityRecord)
					End If
				Catch ex As Exception
					Throw
				End Try
			End If

			Return Nothing
		End Function

	End Class


	''' <summary>
	''' Stores Constaint names used as Keys to the Session Objects.
	''' </summary>
	Public Class SessionConst
		''' <summary>
		''' These values are session keys shared with the rest of the application. Changing one
		''' orphans values already stored in live sessions.
		''' </summary>
		Public Const UserID As String = "UserId"
		Public Const UserName As String = "UserName"
		Public Const UserTable As String = "UserTable"
		Public Const UserRole As String = "UserRole"
		Public Const LastPageURL As String = "LastPageBeforeLogin"
		Public Const LastPageDeviceSize As String = "LastPageDeviceSize"
		Public Const LoginInfo As String = "LoginInfo"
		Public Const UserDomains As String = "UserDomains"
		Public Const UserSites As String = "UserSites"
	End Class

End Namespace
