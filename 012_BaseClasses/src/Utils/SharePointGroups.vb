' Decides whether the current user may access content by matching a required-roles string against
' the user's roles, both written as "site|role" entries split by commas or semicolons.
' ValidateUserRoles first settles the cases that need no comparison: security turned off, empty
' requirements, and the special "All Sites" tokens NO_ACCESS, NOT_ANONYMOUS, ANONYMOUS and
' Everyone. Otherwise GetHashRoles parses both strings into site-to-role-list tables, and
' CompareHash looks for any role they share. The user's roles come from SecurityControls;
' GetUserRoles supplies them from the configured SharePoint functions, and GetMatchingRoles
' extracts the part of a requirement wrapped in SP tags.
Imports Microsoft.VisualBasic
Namespace Utils
	Public Class SharePointGroups
		Implements BaseClasses.IRolesManagement

#Region "IRolesManagement Members"
		''' <summary>
		''' Requirements are checked in a fixed order and the first rule that applies returns. So
		''' NO_ACCESS wins over every other token, and a NOT_ANONYMOUS plus ANONYMOUS pair admits
		''' everyone. Any exception is reported as Validated_not_inRole.
		''' </summary>
		Public Function ValidateUserRoles(ByVal roles As String) As SecurityControls.ValidationResults Implements BaseClasses.IRolesManagement.ValidateUserRoles
			Dim _ValidationResult As SecurityControls.ValidationResults
			Try
				If BaseClasses.Configuration.ApplicationSettings.Current.AuthenticationType <> "None" Then
					'Security is definitely on unless we come across an empty req roles
					If roles Is Nothing OrElse roles.Trim() = "" Then
						Return (SecurityControls.ValidationResults.Validated_inRole) 'permit access when an empty role is required
					End If
				Else
					Return (SecurityControls.ValidationResults.Validated_inRole) 'permit access when security is turned off
				End If
				Dim _separators() As Char = {","c, ";"c}
				Dim _otherSep() As String = {"|"}
				Dim _AllSiteVal As String = "" 'public roles which don't belong to a site
				Dim _specVal As String = "" 'all but public roles
				Dim _Session As System.Web.SessionState.HttpSessionState = System.Web.HttpContext.Current.Session
				Dim _UserId As String = SecurityControls.GetCurrentUserID()
				Dim appHash As Hashtable = GetHashRoles(roles)
				' A non-empty roles string can still parse to nothing. Examples are ";,;", or
				' "A|b|c", which splits into three parts and is dropped.
				If appHash.Count = 0 Then
					Return (SecurityControls.ValidationResults.Validated_inRole) 'permit access when an empty role has been set - besides, it won't be possible to validate site roles
				End If
				If appHash.ContainsKey("All Sites") Then
					Dim _pubComp As List(Of String) = appHash("All Sites")
					If _pubComp.Contains("NO_ACCESS") Then
						Return (SecurityControls.ValidationResults.Validated_not_inRole)
					End If
					If _pubComp.Contains("NOT_ANONYMOUS") AndAlso _pubComp.Contains("ANONYMOUS") Then
						Return (SecurityControls.ValidationResults.Validated_inRole)
					ElseIf _pubComp.Contains("NOT_ANONYMOUS") Then
						If Not _UserId Is Nothing AndAlso _UserId.Trim() <> "" Then
							Return (SecurityControls.ValidationResults.Validated_inRole)
						End If
						Return (SecurityControls.ValidationResults.NotValidated)
					ElseIf _pubComp.Contains("ANONYMOUS") Then
						If _UserId Is Nothing OrElse _UserId.Trim() = "" Then
							Return (SecurityControls.ValidationResults.Validated_inRole)
						End If
						Return (SecurityControls.ValidationResults.Validated_not_inRole)
					ElseIf _pubComp.Contains("Everyone") Then
						Return (SecurityControls.ValidationResults.Validated_inRole)
					End If
				End If

				' From here on a named user is needed, and an anonymous caller gets NotValidated
				' rather than a denial.
				If _UserId Is Nothing OrElse _UserId.Trim() = "" Then
					Return (SecurityControls.ValidationResults.NotValidated)
				End If
				Dim userRoles = SecurityControls.GetCurrentUserRoles()
				If userRoles Is Nothing OrElse userRoles.Trim() = "" Then
					Return (SecurityControls.ValidationResults.Validated_not_inRole)
				End If
				Dim userHash As Hashtable = GetHashRoles(userRoles)
				Dim match As Boolean = CompareHash(userHash, appHash)
				If match Then
					Return (SecurityControls.ValidationResults.Validated_inRole)
				Else
					Return (SecurityControls.ValidationResults.Validated_not_inRole)
				End If
			Catch ex As Exception
				_ValidationResult = SecurityControls.ValidationResults.Validated_not_inRole
			End Try
			Return _ValidationResult
		End Function

		''' <summary>
		''' Returns True on the first role the two tables share. Required roles under "All Sites"
		''' match that role under any of the user's sites. A required site key containing "{" must
		''' appear exactly in the user's table. A key without it matches only user keys of the form
		''' key{...}, so required "SiteA|Editor" matches user "SiteA{7}|Editor" but not user
		''' "SiteA|Editor". Everyone under a matched site admits the user whatever their roles
		''' there.
		''' </summary>
		Private Function CompareHash(ByVal usrRoles As Hashtable, ByVal appRoles As Hashtable) As Boolean
			If appRoles.Count = 0 Then
				Return (True)
			End If
			If appRoles.ContainsKey("All Sites") Then
				Dim pubComp As List(Of String) = appRoles("All Sites")
				If Not pubComp Is Nothing AndAlso pubComp.Count > 0 Then
					For Each roles As String In pubComp
						For Each sites As List(Of String) In usrRoles.Values
							If sites.Contains(roles) Then Return (True)
						Next
					Next

				End If
			End If
			For Each appSite As String In appRoles.Keys
				If appSite.IndexOf("{") >= 0 AndAlso usrRoles.ContainsKey(appSite) Then
					If CType(appRoles(appSite), List(Of String)).Contains("Everyone") Then
						Return (True)
					End If
					For Each appRole As String In CType(appRoles(appSite), List(Of String))
						If CType(usrRoles(appSite), List(Of String)).Contains(appRole) Then
							Return (True)
						End If
					Next
					' Skips the prefix search below, since the exact braced key has already been
					' checked.
					Continue For
				End If
				For Each userSite As String In usrRoles.Keys
					Dim _bracePos As Integer = userSite.IndexOf("{")
					If _bracePos >= 0 AndAlso userSite.Substring(0, _bracePos) = appSite Then
						If CType(appRoles(appSite), List(Of String)).Contains("Everyone") Then
							Return (True)
						End If
						For Each appRole As String In CType(appRoles(appSite), List(Of String))
							If CType(usrRoles(userSite), List(Of String)).Contains(appRole) Then
								Return (True)
							End If
						Next
					End If
				Next
			Next
			Return (False)
		End Function

		''' <summary>
		''' Parses "A|x; y ,A|x" into {"A": [x], "All Sites": [y]}. An entry without "|" goes under
		''' "All Sites", names are trimmed, and a role repeated under one site is stored once.
		''' Entries that split into more than two parts are ignored, as are entries whose site or
		''' role is blank after trimming, such as "A| ". The argument must not be Nothing, and
		''' ValidateUserRoles checks for that before calling.
		''' </summary>
		Public Shared Function GetHashRoles(appRoles As String) As Hashtable
			Dim _separators() As Char = {","c, ";"c}
			Dim _otherSep() As String = {"|"}
			Dim hash As New Hashtable()
			Dim _rolesList() As String = appRoles.Split(_separators, StringSplitOptions.RemoveEmptyEntries)
			Dim _role As String = ""
			If _rolesList Is Nothing OrElse _rolesList.Length = 0 Then Return hash
			For Each _role In _rolesList
				Dim _list As String() = _role.Split(_otherSep, StringSplitOptions.RemoveEmptyEntries)
				Dim _site As String = ""
				Dim _sp As String = ""
				If _list IsNot Nothing AndAlso _list.Length = 2 Then
					_site = _list(0).Trim()
					_sp = _list(1).Trim()
				ElseIf _list IsNot Nothing AndAlso _list.Length = 1 Then
					_site = "All Sites"
					_sp = _list(0).Trim()
				End If
				If _site <> "" AndAlso _sp <> "" Then
					If hash.ContainsKey(_site) Then
						If Not CType(hash(_site), List(Of String)).Contains(_sp) Then
							CType(hash(_site), List(Of String)).Add(_sp)
						End If
					Else
						Dim _spList As New List(Of String)
						_spList.Add(_sp)
						hash.Add(_site, _spList)
					End If
				End If
			Next
			Return hash
		End Function

		''' <summary>
		''' All four arguments are ignored. Roles come from the configured SharePoint functions, and
		''' "" is returned when none are configured.
		''' </summary>
		Public Function GetUserRoles(ByVal userName As String, ByVal password As String, ByVal providerCS As String, ByVal domains() As String) As String Implements BaseClasses.IRolesManagement.GetUserRoles
			Dim _sp_roles As String = ""
			If Not BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions Is Nothing Then
				_sp_roles = BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions.GetUserRoles()
			End If
			Return _sp_roles
		End Function

		''' <summary>
		''' Returns the text between the first "&lt;SP&gt;" and the first "&lt;/SP&gt;", so
		''' "x&lt;SP&gt;A|r&lt;/SP&gt;" gives "A|r". Returns "" when either tag is absent.
		''' </summary>
		Public Function GetMatchingRoles(ByVal requiredRoles As String) As String Implements BaseClasses.IRolesManagement.GetMatchingRoles
			If requiredRoles Is Nothing Then Return Nothing 'no check required
			If requiredRoles = "" Then Return "" 'user does not have any required roles
			Dim _startPos As Integer = requiredRoles.IndexOf("<SP>", StringComparison.InvariantCulture)
			If _startPos = -1 Then Return ""
			_startPos = _startPos + "<SP>".Length
			Dim _endPos As Integer = requiredRoles.IndexOf("</SP>", StringComparison.InvariantCulture)
			If _endPos = -1 Then Return ""
			Return requiredRoles.Substring(_startPos, _endPos - _startPos)
		End Function
#End Region

	End Class
End Namespace
