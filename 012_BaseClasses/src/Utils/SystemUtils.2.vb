' Keeps the signed-in user's identity in the ASP.NET session, checks role strings against required
' roles, looks up user records in the configured user identity table, and builds client-side HTML
' fragments for form controls. An instance is tied to one page: the constructor captures that
' page's server, request, response and session. The login methods read or write a "LoginInfo"
' hashtable in that session. IsLoggedIn reloads that hashtable into sessionData on every call, and
' the user getters call it first, so they see the session's current values. A password login goes
' through GetUserInfo, which checks the values with CheckType and then runs a filtered one-record
' query; SetLoginInfo then stores the id, name, table and a semicolon-delimited role string that
' IsUserHasAllowedRole and the split and encode helpers work on.
#Region "Imports statements"

Imports System.Collections
Imports System.Configuration
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI

Imports BaseClasses.Data
Imports BaseClasses.Web.UI.WebControls

#End Region

Namespace Utils

	''' <summary>
	''' SystemUtils provides base application framework system utility functions.
	''' </summary>
	Public Class SystemUtils

#Region "Class Constants"

		''' <summary>
		''' Reserved role names. NO_ACCESS among the required roles denies every user, ANONYMOUS is
		''' the role stored for a user who is not logged in, and NOT_ANONYMOUS among the required
		''' roles accepts any user role other than ANONYMOUS.
		''' </summary>
		Public Const ROLE_NO_ACCESS As String = "NO_ACCESS"
		Public Const ROLE_ANONYMOUS As String = "ANONYMOUS"
		Public Const ROLE_NOT_ANONYMOUS As String = "NOT_ANONYMOUS"
		Public Const ROLE_EVERYONE As String = "Everyone"

		Public Const ROLE_DELIMITER As String = ";"
		''' <summary>
		''' EncodeCustomRole uses the escape character and the prefix below. A custom role that is
		''' literally named like a reserved role is stored as "\CUSTOM_" plus its name, so it no
		''' longer matches the reserved name.
		''' </summary>
		Public Const ROLE_ESCAPE_CHAR As Char = "\"c
		Public Const CUSTOM_ROLE_PREFIX As String = ROLE_ESCAPE_CHAR & "CUSTOM_"


		Public Const ROLE_SITE_SEPARATOR As String = "|"
		Public Const ROLE_DOMAIN_SEPARATOR As String = "/"

		''' <summary>
		''' This is a Shared field rather than a Const because it is built from method calls when
		''' the type is initialised. Each constructor copies it into transactionErrorMsg, so
		''' changing one instance's message leaves this default untouched.
		''' </summary>
		Public Shared ERR_TRANSACTION_ERROR_MSG As String = "<BR/><BR/><H1 ALIGN=CENTER>" & BaseClasses.Resources.RU.GetErrMsg(BaseClasses.Resources.RU.ErrRes.AccessData) & "</H1><P ALIGN=CENTER>" & BaseClasses.Resources.RU.GetStdMsg(BaseClasses.Resources.RU.StdMsg.ContactSystemAdministrator) & "</P><BR/><BR/>"

#End Region 'Class Constants

#Region "Class Properties"

		''' <summary>
		'''     Returns the actual System.Web.UI.Page from which this SystemUtils class
		'''     was instantiated
		''' </summary>
		Public SysPage As BaseClasses.Web.UI.BasePage

		''' <summary>
		''' These are taken from the page in the constructor. SysPageSession holds the "LoginInfo"
		''' entry, and SysPageResponse is the response that RedirectToErrorPage ends.
		''' </summary>
		Public SysPageServer As HttpServerUtility
		Public SysPageRequest As HttpRequest
		Public SysPageResponse As HttpResponse
		Public SysPageSession As HttpSessionState

		''' <summary>
		''' This is a cached reference to the session's "LoginInfo" hashtable. IsLoggedIn and
		''' SetLoginInfo overwrite it, so read it only after one of them has run in the current
		''' call.
		''' </summary>
		Public sessionData As Hashtable
		Public pageApplicationId As Integer

		Private transactionObj As Object
		Public shouldRollBackTransaction As Boolean
		Public shouldDisplayTransactionError As Boolean
		Public transactionErrorMsg As String

#End Region

		''' <summary>
		''' The page must be a BasePage, because the CType cast throws for any other page type. If
		''' the session says a user is logged in but reading the role throws, the login info is
		''' reset to anonymous so the page can still be built.
		''' </summary>
		Public Sub New(ByVal page As System.Web.UI.Page)
			SysPage = CType(page, BaseClasses.Web.UI.BasePage)
			SysPageServer = page.Server
			SysPageRequest = page.Request
			SysPageResponse = page.Response
			SysPageSession = page.Session
			If IsLoggedIn() Then
				Try
					GetUserRole()
				Catch ex As Exception
					ClearLoginInfo()
				End Try
			End If
			' These are the transaction defaults for every new instance: no transaction object, no
			' rollback requested, errors shown, and the shared default message.
			transactionObj = DBNull.Value
			shouldRollBackTransaction = False
			shouldDisplayTransactionError = True
			transactionErrorMsg = ERR_TRANSACTION_ERROR_MSG
		End Sub

		Public Function IsLoggedIn() As Boolean
			' A missing session key gives Nothing here, and so does an entry that is present but
			' empty.
			sessionData = CType(SysPageSession("LoginInfo"), Hashtable)
			If Not IsNothing(sessionData) Then
				Dim userId As String = CStr(sessionData("UserId"))
				' Len of Nothing is 0, so an entry without a UserId counts as not logged in.
				If Len(userId) > 0 Then
					Return True
				End If
			Else
				' Only a missing hashtable gets replaced. ClearLoginInfo writes an anonymous entry
				' so later reads find a hashtable; an existing entry with an empty UserId is left
				' as it is.
				ClearLoginInfo()
			End If
			Return False
		End Function

		Public Sub ClearLoginInfo()
			SetLoginInfo(Nothing, Nothing, Nothing, Nothing)
		End Sub

		''' <summary>
		''' This stores a fresh hashtable for the user. An empty or Nothing userId stores the
		''' anonymous entry, with all other fields empty and the role ANONYMOUS, whatever the other
		''' arguments are. ClearLoginInfo relies on that rule.
		''' </summary>
		Public Sub SetLoginInfo(ByVal userId As String, ByVal userName As String, ByVal userTableName As String, ByVal userRoles As String)
			Dim loginInfo As New Hashtable()
			If Len(userId) > 0 Then
				loginInfo.Add("UserId", userId)
				loginInfo.Add("UserName", userName)
				loginInfo.Add("UserTable", userTableName)
				loginInfo.Add("UserRole", userRoles)
			Else
				loginInfo.Add("UserId", "")
				loginInfo.Add("UserName", "")
				loginInfo.Add("UserTable", "")
				loginInfo.Add("UserRole", ROLE_ANONYMOUS)
			End If
			' The session entry and the cached sessionData field are replaced together so that
			' they keep referring to the same hashtable.
			SysPageSession("LoginInfo") = loginInfo
			sessionData = loginInfo
		End Sub

		''' <summary>
		''' This returns True and stores the user when the name and password match one record, and
		''' returns False otherwise. errorMessage is set only when GetUserInfo caught an exception;
		''' a plain mismatch leaves it unchanged.
		''' </summary>
		Public Function SetLoginInfo(ByVal userName As String, ByVal userPassword As String, ByRef errorMessage As String) As Boolean
			Dim found As Boolean
			Dim user As IUserIdentityRecord = GetUserInfo(userName, userPassword, errorMessage)
			found = Not IsNothing(user)
			If found Then
				Dim roles As String
				Dim userRoles As String() = user.GetUserRoles()
				roles = ""
				' NOT_ANONYMOUS is put first unless the user already has it. For example, roles
				' {"Admin","Sales"} become "NOT_ANONYMOUS;Admin;Sales", and Nothing becomes
				' "NOT_ANONYMOUS;" with a trailing delimiter.
				If IsNothing(userRoles) OrElse Array.IndexOf(userRoles, ROLE_NOT_ANONYMOUS) < 0 Then
					roles = "NOT_ANONYMOUS;"
				End If
				If Not IsNothing(userRoles) Then
					roles &= Join(userRoles, ";")
				End If
				Dim tableName As String = user.TableAccess.TableDefinition.Name
				' LogOut runs before the new values are written, so whatever it clears cannot wipe
				' the login info stored on the next line.
				SysPage.LogOut()
				SetLoginInfo(user.GetUserId(), userName, tableName, roles)
				Return True
			End If
			Return False
		End Function

		Public Function GetLoginId() As String
			Return GetUserLoginId()
		End Function

		''' <summary>
		''' This queries the user identity table with a filter on the stored user id and returns the
		''' user name of the first record. It returns Nothing when nobody is logged in.
		''' </summary>
		Private Function GetUserLoginId() As String
			If Not IsLoggedIn() Then
				Return Nothing
			End If
			Dim joinFilter As BaseFilter = Nothing
			Dim user As IUserIdentityRecord
			Dim userTable As IUserIdentityTable = CType(BaseClasses.Configuration.ApplicationSettings.Current.GetUserIdentityTable(), IUserIdentityTable)
			Dim totalRecords As Integer = 0
			' The arguments ask for page 0 with size 1, so at most one record comes back;
			' totalRecords receives the match count.
			user = CType(CType(userTable, ITable).GetRecordList(joinFilter, BaseFilter.CreateUserIdFilter(userTable, GetUserID()), Nothing, New OrderBy(False, False), 0, 1, totalRecords)(0), IUserIdentityRecord)
			Return user.GetUserName()
		End Function

		''' <summary>
		''' This returns the stored semicolon-delimited role string. When nobody is logged in it
		''' returns the single role ANONYMOUS.
		''' </summary>
		Public Function GetUserRole() As String
			If Not IsLoggedIn() Then
				Return ROLE_ANONYMOUS
			End If
			Return CStr(sessionData("UserRole"))
		End Function

		''' <summary>
		''' The entries are not trimmed. A trailing delimiter leaves an empty last entry: "A;B;"
		''' gives {"A","B",""}.
		''' </summary>
		Public Shared Function SplitRolesString(ByVal roles As String) As String()
			Return Split(roles, ";")
		End Function

		''' <summary>
		''' This works like SplitRolesString, but each entry is trimmed: "A; B" gives {"A","B"}
		''' rather than {"A"," B"}.
		''' </summary>
		Public Shared Function SplitRolesStringToArray(ByVal roles As String) As String()
			Dim roleList As String() = Split(roles, ";")
			If roleList IsNot Nothing AndAlso roleList.Length > 0 Then
				For i As Integer = 0 To roleList.Length - 1
					roleList(i) = roleList(i).Trim()
				Next
			End If
			Return roleList
		End Function

		''' <summary>
		''' Backslashes are doubled before each ";" becomes "\S". If the order were reversed, the
		''' backslash of "\S" would be doubled as well. For example, "a;b\c" becomes "a;b\\c" and
		''' then "a\Sb\\c". role must not be Nothing, because IndexOf is called on it.
		''' </summary>
		Public Shared Function EncodeCustomRole(ByVal role As String) As String
			If role.IndexOf("\"c) >= 0 OrElse role.IndexOf(";") >= 0 Then
				role = role.Replace("\", "\\")
				role = role.Replace(";", "\S")
			End If
			Select Case role
				Case ROLE_ANONYMOUS, ROLE_NOT_ANONYMOUS, ROLE_NO_ACCESS
					role = CUSTOM_ROLE_PREFIX & role
			End Select
			Return role
		End Function

		''' <summary>
		''' Roles match by exact, case-sensitive string equality, with no trimming. An empty
		''' requiredRoles allows everyone, and an empty userRoles is treated as ANONYMOUS.
		''' </summary>
		Public Function IsUserHasAllowedRole(ByVal requiredRoles As String, ByVal userRoles As String) As Boolean
			If Len(requiredRoles) < 1 Then
				Return True
			End If
			If Len(userRoles) < 1 Then
				userRoles = ROLE_ANONYMOUS
			End If
			Dim allowNotAnonymous As Boolean
			Dim userRole As String
			Dim userRoleList As String()
			Dim requiredRoleList As String() = SplitRolesString(requiredRoles)
			userRoleList = SplitRolesString(userRoles)
			' NO_ACCESS overrides every other required role, including roles the user holds.
			If Array.IndexOf(requiredRoleList, ROLE_NO_ACCESS) >= 0 Then
				Return False
			End If
			' For example, with required "NOT_ANONYMOUS;Admin", user roles "ANONYMOUS" are
			' rejected, while "Sales" is accepted through the NOT_ANONYMOUS rule even though Sales
			' is not listed.
			allowNotAnonymous = Array.IndexOf(requiredRoleList, ROLE_NOT_ANONYMOUS) >= 0
			For Each userRole In userRoleList
				If allowNotAnonymous AndAlso userRole <> ROLE_ANONYMOUS Then
					Return True
				End If
				If Array.IndexOf(requiredRoleList, userRole) >= 0 Then
					Return True
				End If
			Next
			Return False
		End Function

		''' <summary>
		''' This getter and GetUserName below return "" when nobody is logged in. Otherwise they
		''' return the field stored by SetLoginInfo.
		''' </summary>
		Public Function GetUserID() As String
			If Not IsLoggedIn() Then
				Return ""
			End If
			Return CStr(sessionData("UserId"))
		End Function

		Public Function GetUserName() As String
			If Not IsLoggedIn() Then
				Return ""
			End If
			Return CStr(sessionData("UserName"))
		End Function

		''' <summary>
		''' This copies the current user id and name from SecurityControls into the
		''' DataAccessSettings object that DataAccessSettings.Current returns.
		''' </summary>
		Public Sub SetDataAccessSettings()
			Dim settings As DataAccessSettings = DataAccessSettings.Current
			settings.SignedInUserId = SecurityControls.GetCurrentUserID()
			settings.SignedInUserName = SecurityControls.GetCurrentUserName()
		End Sub

		''' <summary>
		''' Any existing entry is removed first, so the new value replaces the old one and does not
		''' collide with it in Add.
		''' </summary>
		Public Sub SetDataAccessSettingsParameterValue(ByVal param As String, ByVal val As String)
			RemoveDataAccessSettingsParameterValue(param)
			Dim settings As DataAccessSettings = DataAccessSettings.Current
			settings.Add(param, val)
		End Sub

		''' <summary>
		''' DirectCast needs the stored value to be a String (or Nothing), or it throws.
		''' </summary>
		Public Function GetDataAccessSettingsParameterValue(ByVal param As String) As String
			Dim settings As DataAccessSettings = DataAccessSettings.Current
			Return DirectCast(settings(param), String)
		End Function

		Public Sub RemoveDataAccessSettingsParameterValue(ByVal param As String)
			Dim settings As DataAccessSettings = DataAccessSettings.Current
			If settings.ContainsKey(param) Then
				settings.Remove(param)
			End If
		End Sub

		Public Sub RedirectToErrorPage(ByVal errorMsg As String)
			MiscUtils.RegisterJScriptAlert(SysPage, "UnableToEndTransactionAlert", errorMsg)
			' Response.End stops the request, so nothing after this call runs. The alert shows
			' errorMsg.
			SysPageResponse.End()
		End Sub

		''' <summary>
		''' GenerateEnterKeyCaptureEndTag supplies the matching "&lt;/div&gt;". Both return "" for
		''' Nothing, so the opening and closing tags stay balanced. Colons in UniqueID become "$":
		''' for example, "ctl00:Save" is passed as "ctl00$Save".
		''' </summary>
		Public Function GenerateEnterKeyCaptureBeginTag(ByVal c As System.Web.UI.Control) As String
			If IsNothing(c) Then
				Return ""
			End If
			Dim tag As String = String.Format("<div onkeypress=""return (!Fev_HandleFormSubmitKeyPress('{0}', event));"" >", c.UniqueID.Replace(":", "$"))
			Return tag
		End Function

		''' <summary>
		''' Each of the four known pagination ids returns the control's UniqueID with both ":" and
		''' "$" turned into "_". For example, "ctl00$Grid1$_PageSize" gives "ctl00_Grid1__PageSize".
		''' Any other control gets the grid id of its nearest qualifying ancestor.
		''' </summary>
		Public Function InfinitePagination(ByVal c As System.Web.UI.Control) As String
			If IsNothing(c) Then
				Return ""
			End If
			Dim pageSizeId As String
			If c.ID.ToString().Equals("_PageSize") Then
				pageSizeId = c.UniqueID.Replace(":", "$")
				pageSizeId = pageSizeId.Replace("$", "_")
				Return pageSizeId
			End If
			Dim currentPageId As String
			If c.ID.ToString().Equals("_CurrentPage") Then
				currentPageId = c.UniqueID.Replace(":", "$")
				currentPageId = currentPageId.Replace("$", "_")
				Return currentPageId
			End If
			Dim nextPageId As String
			If c.ID.ToString().Equals("_NextPage") Then
				nextPageId = c.UniqueID.Replace(":", "$")
				nextPageId = nextPageId.Replace("$", "_")
				Return nextPageId
			End If
			Dim frameId As String
			If c.ID.ToString().Equals("Infiniteframe") Then
				frameId = c.UniqueID.Replace(":", "$")
				frameId = frameId.Replace("$", "_")
				Return frameId
			End If
			Dim searching As String
			searching = "True"
			Dim firstMatch As Boolean = True
			Dim parentControl As System.Web.UI.Control
			Dim gridId As String = ""
			parentControl = c
			' This walks up the parent chain until it finds a match or reaches the root. Ancestors
			' with an empty ClientID are skipped.
			While searching.Equals("True")
				If parentControl.Parent IsNot Nothing Then
					parentControl = parentControl.Parent
					If parentControl.ClientID <> Nothing Then
						If firstMatch Then
							' The base-type chain is searched starting from the ancestor's base
							' type, so only types derived from a class named
							' BaseApplicationTableControl match. The first match gives the
							' ancestor's ID plus "Grid", for example "OrdersTableControl" gives
							' "OrdersTableControlGrid".
							Dim baseType As Type = parentControl.GetType().BaseType
							While baseType IsNot Nothing
								If baseType.Name.Equals("BaseApplicationTableControl") Then
									gridId = parentControl.ID & "Grid"
									baseType = Nothing
									firstMatch = False
									searching = "False"
								Else
									baseType = baseType.BaseType
								End If
							End While
						End If
					End If
				Else
					searching = "False"
				End If
			End While
			' This returns "" when no ancestor matches.
			Return gridId
		End Function

		Public Function GenerateEnterKeyCaptureEndTag(ByVal c As System.Web.UI.Control) As String
			If IsNothing(c) Then
				Return ""
			End If
			Return "</div>"
		End Function

		''' <summary>
		''' The buttons are built only when the current user is validated in role; otherwise the
		''' result is "". controlToDeal and its Page must be set, because the page is read before
		''' the other overload checks for Nothing.
		''' </summary>
		Public Function GenerateIncrementDecrementButtons(ByVal isFrameWork20 As Boolean, ByVal controlToDeal As System.Web.UI.Control, ByVal controlType As String, ByVal pattern As String, ByVal subPattern As String, ByVal info As String, ByVal role As String) As String
			If CType(controlToDeal.Page, BaseClasses.Web.UI.BasePage).CurrentSecurity.ValidateCurrentUser(role) = SecurityControls.ValidationResults.Validated_inRole Then
				Return GenerateIncrementDecrementButtons(isFrameWork20, controlToDeal, controlType, pattern, subPattern, info)
			End If
			Return ""
		End Function

		''' <summary>
		''' This returns HTML for an increment and decrement pair that calls client-side script on
		''' the element with the control's ClientID. An unrecognised controlType or a Nothing
		''' control gives "".
		''' </summary>
		Public Function GenerateIncrementDecrementButtons(ByVal isFrameWork20 As Boolean, ByVal controlToDeal As System.Web.UI.Control, ByVal controlType As String, ByVal pattern As String, ByVal subPattern As String, ByVal info As String) As String
			If IsNothing(controlToDeal) Then
				Return ""
			End If
			Dim clientId As String, buttons As String, template As String
			' Both sides are upper-cased before matching, so controlType matches
			' case-insensitively.
			Dim controlTypeUpper As String = StringUtils.InvariantUCase(controlType)
			buttons = ""
			clientId = controlToDeal.ClientID
			template = ""
			Dim datePattern As String, currencySymbol As String
			Dim isPrefix As Boolean
			Dim decimalSeparator As String
			Select Case controlTypeUpper
				Case StringUtils.InvariantUCase("PaginationTextBox1")
					' Both pagination types produce the same markup. The two anchors differ only
					' in the code passed to adjustPageSize: 38 for the increment anchor and 40 for
					' the decrement anchor.
					buttons = String.Format("<td class=""prbg""><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustPageSize(document.getElementById('{0}'),38,1,999);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarIncrement.gif';"" title=""Increment""><img src=""../Images/ButtonBarIncrement.gif"" border=""0"" alt=""Increment""/></a><br/><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustPageSize(document.getElementById('{0}'),40,1,999);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarDecrement.gif';"" title=""Decrement""><img src=""../Images/ButtonBarDecrement.gif"" border=""0"" alt=""Decrement""/></a></td>", clientId)
				Case StringUtils.InvariantUCase("PaginationTextBox2")
					buttons = String.Format("<td class=""prbg""><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustPageSize(document.getElementById('{0}'),38,1,999);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarIncrement.gif';"" title=""Increment""><img src=""../Images/ButtonBarIncrement.gif"" border=""0"" alt=""Increment""/></a><br/><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustPageSize(document.getElementById('{0}'),40,1,999);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarDecrement.gif';"" title=""Decrement""><img src=""../Images/ButtonBarDecrement.gif"" border=""0"" alt=""Decrement""/></a></td>", clientId)
				Case StringUtils.InvariantUCase("DateTextBox")
					datePattern = ""
					' With no pattern the date format is "m/d/yyyy". The pattern is spliced into
					' the template before String.Format, so it must not contain braces, which
					' Format would read as format items.
					If Not IsNothing(pattern) AndAlso pattern <> "" Then
						datePattern = pattern
					Else
						datePattern = "m/d/yyyy"
					End If
					' When a SharePoint context is present, the span uses a 1px font and top
					' alignment; otherwise it uses a 4px font.
					If BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions IsNot Nothing AndAlso BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions.IsSPContextPresent() Then
						template = "<span style=""font-size:1px;padding:0px;vertical-align:top""><a onclick=""if(checkDisable(document.getElementById('{0}'))) DateFormat(document.getElementById('{0}'),document.getElementById('{0}').value,38,'" & datePattern & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a><a onclick=""if(checkDisable(document.getElementById('{0}')))DateFormat(document.getElementById('{0}'),document.getElementById('{0}').value,40,'" & datePattern & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a></span>"
					Else
						template = "<span style=""font-size:4px;padding:0px;""><a onclick=""if(checkDisable(document.getElementById('{0}'))) DateFormat(document.getElementById('{0}'),document.getElementById('{0}').value,38,'" & datePattern & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a><a onclick=""if(checkDisable(document.getElementById('{0}')))DateFormat(document.getElementById('{0}'),document.getElementById('{0}').value,40,'" & datePattern & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a></span>"
					End If
					buttons = String.Format(template, clientId)
				Case StringUtils.InvariantUCase("CurrencyTextBox")
					currencySymbol = ""
					decimalSeparator = ""
					isPrefix = True
					' All three values must be non-empty for custom currency settings to apply.
					' Otherwise the defaults "$", "." and prefix True are used. A Nothing info
					' compares equal to "" here, so it also falls back to the defaults.
					If Not IsNothing(pattern) AndAlso pattern <> "" AndAlso Not IsNothing(subPattern) AndAlso subPattern <> "" AndAlso info <> "" Then
						currencySymbol = pattern
						decimalSeparator = subPattern
						' Boolean.Parse accepts only "True" or "False", in any case, and throws on
						' anything else. isPrefix.ToString() then writes "True" or "False" into
						' the script call.
						isPrefix = Boolean.Parse(info)
					Else
						currencySymbol = "$"
						decimalSeparator = "."
					End If
					If BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions IsNot Nothing AndAlso BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions.IsSPContextPresent() Then
						template = "<span style=""font-size:1px;padding:0px;vertical-align:top""><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustCurrency(document.getElementById('{0}'),38,'" & currencySymbol & "','" & decimalSeparator & "','" & isPrefix.ToString() & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustCurrency(document.getElementById('{0}'),40,'" & currencySymbol & "','" & decimalSeparator & "', '" & isPrefix.ToString() & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a></span>"
					Else
						template = "<span style=""font-size:1px;padding:0px;""><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustCurrency(document.getElementById('{0}'),38,'" & currencySymbol & "','" & decimalSeparator & "','" & isPrefix.ToString() & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustCurrency(document.getElementById('{0}'),40,'" & currencySymbol & "','" & decimalSeparator & "', '" & isPrefix.ToString() & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a></span>"
					End If
					buttons = String.Format(template, clientId)
				Case StringUtils.InvariantUCase("NumberTextBox")
					If BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions IsNot Nothing AndAlso BaseClasses.Configuration.ApplicationSettings.Current.CurrentSharePointFunctions.IsSPContextPresent() Then
						template = "<span style=""font-size:1px;padding:0px;vertical-align:top""><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustInteger(document.getElementById('{0}'),38);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;"" /></a><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustInteger(document.getElementById('{0}'),40);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a></span>"
					Else
						template = "<span style=""font-size:1px;padding:0px;""><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustInteger(document.getElementById('{0}'),38);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustInteger(document.getElementById('{0}'),40);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a></span>"
					End If
					buttons = String.Format(template, clientId)
				Case Else
					Return ""
			End Select
			Return buttons
		End Function

		''' <summary>
		''' This returns the first user whose email column equals uemail, or Nothing when none does.
		''' </summary>
		Public Shared Function GetUserInfoEmailAddr(ByVal uemail As String) As IUserIdentityRecord
			Dim totalRecords As Integer
			Try
				Dim emailFilter As ColumnValueFilter
				Dim joinFilter As BaseFilter
				Dim sortOrder As OrderBy
				Dim recList As ArrayList
				Dim userTable As IUserIdentityTable = CType(BaseClasses.Configuration.ApplicationSettings.Current.GetUserIdentityTable(), IUserIdentityTable)
				sortOrder = New OrderBy(False, False)
				recList = New ArrayList()
				joinFilter = Nothing
				emailFilter = New ColumnValueFilter(userTable.UserEmailColumn, uemail, BaseFilter.ComparisonOperator.EqualsTo, False)
				recList = CType(userTable, ITable).GetRecordList(joinFilter, emailFilter, Nothing, sortOrder, 0, 1, totalRecords)
				' Any exception is passed on to the caller, so a failed lookup is distinct from
				' no match.
				If totalRecords > 0 Then
					Dim user As IUserIdentityRecord = CType(recList(0), IUserIdentityRecord)
					Return user
				End If
			Catch ex As Exception
				Throw
			End Try
			Return Nothing
		End Function

		''' <summary>
		''' The user is found by user name. When a userID is given, the id column must also match,
		''' through a KeyValue passed to the query.
		''' </summary>
		Public Shared Function GetUserInfoNoPassword(ByVal userName As String, Optional ByVal userID As String = "") As IUserIdentityRecord
			Dim totalRecords As Integer
			Try
				Dim sortOrder As OrderBy
				Dim recList As ArrayList
				Dim userTable As IUserIdentityTable = CType(BaseClasses.Configuration.ApplicationSettings.Current.GetUserIdentityTable(), IUserIdentityTable)
				sortOrder = New OrderBy(False, False)
				If userID IsNot Nothing AndAlso userID <> "" Then
					Dim idColumnName As String = userTable.UserIdColumn.Name
					Dim joinFilter As BaseFilter
					Dim key As New KeyValue()
					key.AddElement(idColumnName, userID)
					joinFilter = Nothing
					recList = CType(userTable, ITable).GetRecordList(key, joinFilter, BaseFilter.CreateUserNameFilter(userTable, userName), Nothing, sortOrder, 0, 1, totalRecords)
				Else
					Dim joinFilter As BaseFilter = Nothing
					recList = CType(userTable, ITable).GetRecordList(joinFilter, BaseFilter.CreateUserNameFilter(userTable, userName), Nothing, sortOrder, 0, 1, totalRecords)
				End If
				If totalRecords > 0 Then
					Dim user As IUserIdentityRecord = CType(recList(0), IUserIdentityRecord)
					Return user
				End If
			Catch ex As Exception
			End Try
			' The empty Catch above means a failed query also ends here. Unlike
			' GetUserInfoEmailAddr, this method returns Nothing both for no match and for an
			' error.
			Return Nothing
		End Function

		''' <summary>
		''' This returns the matching user or Nothing. errMsg is set only when an exception is
		''' caught; a mismatch or a failed CheckType leaves it unchanged.
		''' </summary>
		Public Shared Function GetUserInfo(ByVal userName As String, ByVal userPassword As String, ByRef errMsg As String) As IUserIdentityRecord
			Dim totalRecords As Integer
			Try
				Dim joinFilter As BaseFilter
				Dim sortOrder As OrderBy
				Dim recList As ArrayList
				Dim userTable As IUserIdentityTable = CType(BaseClasses.Configuration.ApplicationSettings.Current.GetUserIdentityTable(), IUserIdentityTable)
				sortOrder = New OrderBy(False, False)
				' An empty password becomes Nothing before the filters are built, so "" and
				' Nothing give the same password filter.
				If Len(userPassword) < 1 Then
					userPassword = Nothing
				End If
				' Values that the name or password columns cannot parse are rejected here, before
				' any query runs.
				If Not CheckType(userTable, userName, userPassword) Then
					Return Nothing
				End If
				joinFilter = Nothing
				recList = CType(userTable, ITable).GetRecordList(joinFilter, BaseFilter.CreateUserAuthenticationFilter(userTable, userName, userPassword), Nothing, sortOrder, 0, 1, totalRecords)
				If totalRecords > 0 Then
					Dim user As IUserIdentityRecord = CType(recList(0), IUserIdentityRecord)
					Return user
				End If
			Catch ex As Exception
				errMsg = ex.Message
			End Try
			Return Nothing
		End Function

		''' <summary>
		''' This builds the user name and password filters that the authentication query would use.
		''' It returns False if either column's ParseValue throws on the filter's value, and True
		''' only when both values parse.
		''' </summary>
		Public Shared Function CheckType(ByVal uTable As IUserIdentityTable, ByVal userName As String, ByVal userPassword As String) As Boolean
			Dim passwordFilter As ColumnValueFilter
			Dim nameFilter As ColumnValueFilter = BaseFilter.CreateUserNameFilter(uTable, userName)
			Try
				nameFilter.Column.ParseValue(nameFilter.ColumnValue)
			Catch ex As Exception
				Return False
			End Try
			passwordFilter = BaseFilter.CreateUserPasswordFilter(uTable, userPassword)
			Try
				passwordFilter.Column.ParseValue(passwordFilter.ColumnValue)
			Catch ex As Exception
				Return False
			End Try
			Return True
		End Function

		''' <summary>
		''' This returns the semicolon-terminated list of roles that apply to the given domain.
		''' Nothing, "" or a single space returns "Everyone". The result can also be "" when no
		''' entry applies.
		''' </summary>
		Public Shared Function GetAppRolesForDomain(ByVal appRoles As String, ByVal domain As String) As String
			Dim roleList As String()
			Dim domainSeparators As Char(), roleSeparators As Char()
			Dim result As String, role As String
			Dim parts As String()
			roleSeparators = New Char() {","c, ";"c}
			domainSeparators = New Char() {"/"c, "\"c}
			result = ""
			If appRoles Is Nothing Or appRoles = "" Or appRoles = " " Then
				Return ROLE_EVERYONE
			End If
			If domain IsNot Nothing Then
				domain = domain.ToLower()
			End If
			' Commas and semicolons both separate roles, and empty entries are dropped. Spaces
			' around entries are kept, so "Admin, Sales" gives "Admin; Sales;".
			roleList = appRoles.Split(roleSeparators, StringSplitOptions.RemoveEmptyEntries)
			role = ""
			For Each role In roleList
				' A role with no "/" or "\" applies in every domain and is kept unchanged.
				If Not role.Contains("/") And Not role.Contains("\") Then
					result = result & role & ";"
				Else
					parts = role.Split(domainSeparators, StringSplitOptions.None)
					' Only entries that split into exactly two parts are considered, so "A/B/C" is
					' dropped. The domain part must be "All Domains" or equal the given domain,
					' ignoring case. A blank role part becomes "Everyone". For example,
					' "Admin,CORP/Sales,Other/Ops,CORP/" with domain "corp" gives
					' "Admin;Sales;Everyone;".
					If parts.Length = 2 Then
						If StringUtils.InvariantLCase(parts(0)) = StringUtils.InvariantLCase("All Domains") OrElse (domain IsNot Nothing AndAlso StringUtils.InvariantLCase(parts(0)) = StringUtils.InvariantLCase(domain)) Then
							If parts(1).Trim() = "" Then
								result &= "Everyone;"
							Else
								result = result & parts(1) & ";"
							End If
						End If
					End If
				End If
			Next
			Return result
		End Function

	End Class

End Namespace
