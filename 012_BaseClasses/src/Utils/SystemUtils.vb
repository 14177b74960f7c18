' Collects per-page helpers for a web application: login state kept in the session, building and
' matching role strings, user lookups against the configured user identity table, shared
' data-access parameters, client-side markup for enter-key capture, infinite scrolling and
' increment/decrement buttons, and a registry scan of installed .NET Framework versions. An
' instance is built from a page and keeps that page's Server, Request, Response and Session. The
' login state is a Hashtable stored under the session key "LoginInfo" with the keys UserId,
' UserName, UserTable and UserRole. IsLoggedIn reloads that Hashtable into sessionData, and
' GetUserRole, GetUserID and GetUserName read sessionData only after calling IsLoggedIn. Logging
' in runs GetUserInfo, which checks the input with CheckType before querying, and then stores the
' result through the four-string SetLoginInfo.
Imports BaseClasses.Data
Imports BaseClasses.Configuration

Namespace Utils

    ''' <summary>
    ''' Instances are tied to one page: the constructor copies that page's request objects, so an
    ''' instance reads and writes the session of the page it was built from. The framework string,
    ''' role encoding, user lookups, CheckType and GetAppRolesForDomain are Shared and need no
    ''' instance.
    ''' </summary>
    Public Class SystemUtils

#Region "Variable Section"
        ''' <summary>
        ''' Typed as BasePage although the constructor takes a plain Page, so the assignment narrows
        ''' at run time and a page that is not a BasePage makes the constructor throw
        ''' InvalidCastException. RedirectToErrorPage registers its alert on this page.
        ''' </summary>
        Public SysPage As BaseClasses.Web.UI.BasePage
        Public SysPageServer As System.Web.HttpServerUtility
        Public SysPageRequest As System.Web.HttpRequest
        Public SysPageResponse As System.Web.HttpResponse
        Public SysPageSession As System.Web.SessionState.HttpSessionState
        ''' <summary>
        ''' Copy of the session's "LoginInfo" Hashtable. It is replaced on every IsLoggedIn call and
        ''' every SetLoginInfo, and the getters below read it right after IsLoggedIn, so it is only
        ''' known to be current directly after one of those calls.
        ''' </summary>
        Public sessionData As Hashtable

        Public pageApplicationId As Integer

        ''' <summary>
        ''' Reserved role names. IsUserHasAllowedRole treats NO_ACCESS in the required list as an
        ''' outright denial and NOT_ANONYMOUS as matching any user role other than ANONYMOUS.
        ''' ANONYMOUS is the role stored for a visitor who is not signed in.
        ''' </summary>
        Public Const ROLE_NO_ACCESS As String = "NO_ACCESS"
        Public Const ROLE_ANONYMOUS As String = "ANONYMOUS"
        Public Const ROLE_NOT_ANONYMOUS As String = "NOT_ANONYMOUS"
        ''' <summary>
        ''' GetAppRolesForDomain returns this for an empty role string and substitutes it for a
        ''' blank role after a domain separator.
        ''' </summary>
        Public Const ROLE_EVERYONE As String = "Everyone"
        Public Const ROLE_DELIMITER As String = ";"
        ''' <summary>
        ''' EncodeCustomRole doubles this character and writes ";" as this character followed by
        ''' "S", so in an encoded role it never appears alone.
        ''' </summary>
        Public Const ROLE_ESCAPE_CHAR As Char = "\"c
        ''' <summary>
        ''' Begins with the escape character. An encoded custom role can only begin with that
        ''' character doubled or followed by S, so a prefixed reserved name can never be produced by
        ''' encoding a user string.
        ''' </summary>
        Public Const CUSTOM_ROLE_PREFIX As String = "\CUSTOM_"
        Public Const ROLE_SITE_SEPARATOR As String = "|"
        Public Const ROLE_DOMAIN_SEPARATOR As String = "/"

        ''' <summary>
        ''' Built once, when the type is initialised, from the resource messages for a data-access
        ''' error and for contacting the administrator, wrapped in centred HTML. It is Shared and
        ''' public, so assigning it changes the default that every later constructor copies into
        ''' transactionErrorMsg.
        ''' </summary>
        Public Shared ERR_TRANSACTION_ERROR_MSG As String = "<BR/><BR/><H1 ALIGN=CENTER>" & BaseClasses.Resources.RU.GetErrMsg(BaseClasses.Resources.RU.ErrRes.AccessData) & "</H1><P ALIGN=CENTER>" & BaseClasses.Resources.RU.GetStdMsg(BaseClasses.Resources.RU.StdMsg.ContactSystemAdministrator) & "</P><BR/><BR/>"

        ''' <summary>
        ''' Set to DBNull in the constructor. With the two flags and transactionErrorMsg below it
        ''' forms per-instance transaction state, which starts as no rollback, show the error, and
        ''' the shared default message.
        ''' </summary>
        Private transactionObj As Object
        Public shouldRollBackTransaction As Boolean
        Public shouldDisplayTransactionError As Boolean
        Public transactionErrorMsg As String
#End Region

#Region "Constructor for SystemUtils"

        ''' <summary>
        ''' The request objects are cached first because IsLoggedIn and GetUserRole, called next,
        ''' read the session through SysPageSession.
        ''' </summary>
        Public Sub New(ByVal page As System.Web.UI.Page)
            Me.SysPage = page
            Me.SysPageServer = page.Server
            Me.SysPageRequest = page.Request
            Me.SysPageResponse = page.Response
            Me.SysPageSession = page.Session

            '
            '  If we are logged in, make sure the login information can be read, if not, log out
            '
            If (Me.IsLoggedIn()) Then
                ' GetUserRole throws if the stored UserRole cannot be converted by CStr. The
                ' unreadable login is then replaced by the anonymous record, so the page carries
                ' on as an anonymous visitor instead of failing.
                Try
                    Me.GetUserRole()
                Catch ex As Exception
                    Me.ClearLoginInfo()
                End Try
            End If
            ' initialize transaction variables
            transactionObj = System.DBNull.Value
            shouldRollBackTransaction = False
            shouldDisplayTransactionError = True
            ' Each instance copies the shared message at construction, so changing
            ' transactionErrorMsg later affects only this instance.
            transactionErrorMsg = SystemUtils.ERR_TRANSACTION_ERROR_MSG
        End Sub

#End Region

#Region "Get the installed Framework version string from registry"
        ' This code was copied and changed from msdn article at http://msdn.microsoft.com/en-us/library/hh925568(v=vs.110).aspx
        ' This code snippet is used strictly for Framework version identification only and MAY change in future .NET releases.
        Public Const FRAMEWORKNDPREGPATH As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\"
        Public Const FRAMEWORK4FULLREGPATH As String = "Software\Microsoft\NET Framework Setup\NDP\v4\Full"
        Public Const FRAMEWORK4CLIENTREGPATH As String = "Software\Microsoft\NET Framework Setup\NDP\v4\Client"
        ''' <summary>
        ''' Cache for FrameworksInstalledString, shared by all instances. The empty string also
        ''' means "not computed yet", so a machine where nothing is found is scanned again on every
        ''' read.
        ''' </summary>
        Private Shared _frameworksString As String = ""

        ''' <summary>
        ''' Gets the install Framework Version(s) string from the registry. These will be semi-colon delimited. Possibly includes Service Pack level.
        ''' </summary>
        ''' <value>The Version string or an emapty string if not found</value>
        ''' <returns>Return string from the property FrameworksInstalledString.</returns>
        ''' <remarks>This is read-only.</remarks>
        Public Shared ReadOnly Property FrameworksInstalledString() As String
            Get
                If _frameworksString <> "" Then
                    Return _frameworksString
                End If
                ' The scan result is stored before it is returned, and from the first non-empty
                ' result onward reads come from the cache without touching the registry.
                _frameworksString = GetFrameworkVersionStringFromRegistry()
                Return _frameworksString
            End Get
        End Property

        ''' <summary>
        ''' This method is initially from Microsoft article found here. 
        ''' 
        ''' http://msdn.microsoft.com/en-us/library/hh925568(v=vs.110).aspx
        ''' 
        ''' However it has been mostly rewritten, changed and enhanced.
        ''' 
        ''' Gets the Framework Versions constructed as a string. This may include Service Pack Level.
        ''' </summary>
        ''' <returns>The Version string or an emapty string if not found</returns>
        Private Shared Function GetFrameworkVersionStringFromRegistry() As String
            Dim framestr As String
            Dim Sep As String
            Dim FrameFound As Boolean
            Dim RegVersion As String
            Dim FrameworkKey As Microsoft.Win32.RegistryKey
            Dim RegSP As String
            Dim SubKey As String
            Dim FrameworkVersionListArray As List(Of String) = New List(Of String)()
            Dim InstallStr As String
            ' Starts as Nothing so the Finally block can tell whether any version key was ever
            ' opened.
            Dim SPKey As Microsoft.Win32.RegistryKey = Nothing
            Dim CompVersionSubKey As String

            ' framestr accumulates the result and Sep is the prefix put before the next entry. Sep
            ' becomes ", " at the separator check at the bottom of the loop once FrameFound is
            ' True, and every later entry is prefixed with it.
            framestr = ""
            Sep = ""
            FrameFound = False

            ' Opened read-only under HKEY_LOCAL_MACHINE. If the key is absent this returns
            ' Nothing, GetSubKeyNames then throws inside the Try, and the empty Catch lets the
            ' function return the empty framestr.
            FrameworkKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(FRAMEWORKNDPREGPATH)

            ' The whole scan, from the NDP enumeration to the v4 Release check, sits in one Try,
            ' so a failure at any point stops the scan and keeps only what was appended so far.
            Try
                ' Pre V4.0
                For Each SubKey In FrameworkKey.GetSubKeyNames()
                    ' Only subkeys whose names start with a lower-case "v" are treated as version
                    ' keys; other entries under NDP leave framestr unchanged.
                    If SubKey.StartsWith("v") Then
                        SPKey = FrameworkKey.OpenSubKey(SubKey)
                        ' GetValue returns the supplied default "" when a value is missing.
                        ' Version goes through DirectCast, so it must be stored as a string; SP
                        ' and Install go through ToString, so numeric DWORD values work too.
                        RegVersion = DirectCast(SPKey.GetValue("Version", ""), String)
                        RegSP = SPKey.GetValue("SP", "").ToString()
                        InstallStr = SPKey.GetValue("Install", "").ToString()
                        ' A version key either carries its own Version value, handled here, or
                        ' holds child keys that carry it, handled in the Else branch.
                        If String.IsNullOrEmpty(RegVersion) = False Then
                            ' Before Framework 2.0 or after 4.0
                            If InstallStr = "" Then ' Install string will be absent in pre-2.0 installs.
                                framestr &= Sep & RegVersion
                                FrameFound = True
                            ElseIf (Not RegSP = "") AndAlso (InstallStr = "1") Then
                                ' Example: Version "2.0.9", SP "2", Install "1" appends "2.0.9
                                ' with  SP2", with two spaces on each side of "with". Install "1"
                                ' with no SP, or an Install value other than "1", adds nothing in
                                ' this branch.
                                framestr &= Sep & RegVersion & "  with  SP" & RegSP
                                FrameFound = True
                            End If
                            ' Closed here because SPKey is reused on the next pass. Continue For
                            ' jumps past the separator check at the bottom of the loop, so Sep is
                            ' updated only by a later pass that reaches it.
                            SPKey.Close()
                            Continue For
                        Else
                            ' Version-less key: each child key is examined for its own Version, SP
                            ' and Install values, and the child's name is written into the output.
                            For Each CompVersionSubKey In SPKey.GetSubKeyNames()
                                ' Using disposes each child key, also when Continue For leaves the
                                ' body early.
                                Using CVK As Microsoft.Win32.RegistryKey = SPKey.OpenSubKey(CompVersionSubKey)
                                RegVersion = DirectCast(CVK.GetValue("Version", ""), String)
                                ' Ignore version 4.5 due to 4.5.2 registry changes. See https://msdn.microsoft.com/en-us/library/hh925568(v=vs.110).aspx#Net_r
                                If RegVersion.StartsWith("4.5") Then
                                    ' Children whose Version starts with "4.5" or "4.6" are
                                    ' skipped here; those versions are reported from the Release
                                    ' value read after this loop.
                                    Continue For
                                End If
                                If RegVersion.StartsWith("4.6") Then
                                    Continue For
                                End If

                                If RegVersion <> "" Then
                                    RegSP = CVK.GetValue("SP", "").ToString()
                                End If
                                ' Example: child "Full" with Version "4.0.1", Install "1" and no
                                ' SP appends "4.0.1  Full"; with SP "1" it appends "4.0.1  Full
                                ' with  SP1". A missing Install, or any value other than "1", adds
                                ' nothing.
                                InstallStr = CVK.GetValue("Install", "").ToString()
                                If InstallStr <> "" Then
                                    If (Not RegSP = "") AndAlso (InstallStr = "1") Then
                                        framestr &= Sep & RegVersion & "  " & CompVersionSubKey & "  with  SP" & RegSP
                                        FrameFound = True
                                    Else
                                        If InstallStr = "1" Then
                                            framestr &= Sep & RegVersion & "  " & CompVersionSubKey
                                            FrameFound = True
                                        End If
                                    End If
                                End If
                                End Using
                            Next
                            SPKey.Close()
                        End If
                    End If
                    ' If one found then add seperator for the next one
                    If FrameFound = True Then
                        ' Sep only ever changes from empty to ", " and is never reset during the
                        ' scan.
                        If Sep = "" Then
                            Sep = ", "
                        End If
                    End If
                Next

                ' Must be 4.0 or higher

                ' Open the ".NET Framework\NDP\v4\Full subkey in the HKLM registry view.
                Using NetFrameVersionKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
                                                                      FRAMEWORK4FULLREGPATH)
                ' Make sure that there's actually something in the registry
                ' under the Full key. If there is, check the Release DWORD value.
                If Not IsNothing(NetFrameVersionKey) Then
                    ' Get the Release value of the Full key.
                    Dim ReleaseKeyValue As Integer = CInt(NetFrameVersionKey.GetValue("Release"))
                    ' Check the release key, and set the framestr string appropriately.
                    If ReleaseKeyValue > 378000 Then
                        ' Release is read with CInt, and a missing value gives 0, which fails the
                        ' 378000 test so nothing is appended. Listed values map to fixed prefixes,
                        ' e.g. 379893 appends "4.5.2.379893", while 378575 and 378681 also get "
                        ' Preview" and " RC".
                        Select Case ReleaseKeyValue
                            Case 378389
                                framestr &= Sep & "4.5." & ReleaseKeyValue
                                FrameFound = True
                            Case 378675, 378758
                                framestr &= Sep & "4.5.1." & ReleaseKeyValue
                                FrameFound = True
                            Case 379893
                                framestr &= Sep & "4.5.2." & ReleaseKeyValue
                                FrameFound = True
                            Case 378575 ' Preview
                                framestr &= Sep & "4.5.1." & ReleaseKeyValue & " Preview"
                                FrameFound = True
                            Case 378681 ' RC
                                framestr &= Sep & "4.5.1." & ReleaseKeyValue & " RC"
                                FrameFound = True
                            Case 393295, 393297
                                ' https://msdn.microsoft.com/en-us/library/hh925568(v=vs.110).aspx#net_b
                                framestr &= Sep & "4.6." & ReleaseKeyValue
                                FrameFound = True
                            ' Any other Release above 378000 is still reported, as "4.X." followed
                            ' by the number, so installs without a matching case are not lost.
                            Case Else
                                framestr &= Sep & "4.X." & ReleaseKeyValue
                                FrameFound = True
                        End Select
                    End If
                End If
                End Using
            Catch ex As Exception

            Finally
                ' Runs after success and after a swallowed exception alike, closing the last
                ' version key and the NDP key; the v4 key is closed by its Using block.
                If SPKey IsNot Nothing Then SPKey.Close()
                If FrameworkKey IsNot Nothing Then FrameworkKey.Close()
            End Try

            ' An empty result means nothing matched or the NDP key could not be read;
            ' FrameworksInstalledString does not cache it.
            Return framestr
        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Has side effects: every call reloads sessionData from the session, and when the session
        ''' has no "LoginInfo" entry it writes the anonymous record. An existing entry with an empty
        ''' or missing UserId returns False and is left untouched. Example: UserId "42" gives True,
        ''' UserId "" gives False.
        ''' </summary>
        Public Function IsLoggedIn() As Boolean
            ' The entry must be a Hashtable or Nothing; DirectCast throws for any other type, and
            ' in the constructor this call sits outside the Try.
            sessionData = DirectCast(SysPageSession("LoginInfo"), Hashtable)

            If Not IsNothing(sessionData) Then
                Dim userId As String = CStr(sessionData.Item("UserId"))
                ' CStr of a missing key gives Nothing and Len(Nothing) is 0, so a missing UserId
                ' counts as logged out.
                If Len(userId) > 0 Then
                    Return True
                End If
                Return False
            End If

            Call Me.ClearLoginInfo()

            Return False

        End Function

        ''' <summary>
        ''' Passing Nothing as userId makes SetLoginInfo store the anonymous record rather than
        ''' remove the session entry, so IsLoggedIn later finds an entry with an empty UserId.
        ''' </summary>
        Public Sub ClearLoginInfo()
            Me.SetLoginInfo(Nothing, Nothing, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Always replaces the whole "LoginInfo" entry with a new Hashtable and points sessionData
        ''' at the same object, so the session and this instance agree right after the call.
        ''' </summary>
        Public Sub SetLoginInfo(ByVal userId As String, ByVal userName As String, ByVal userTableName As String, ByVal userRoles As String)
            Dim sessionInfo As Hashtable = New Hashtable

            ' Len treats Nothing and "" alike, so either stores the anonymous record: empty id,
            ' name and table and the role ANONYMOUS. userName, userTableName and userRoles are
            ' then ignored.
            If Len(userId) > 0 Then
                sessionInfo.Add("UserId", userId)
                sessionInfo.Add("UserName", userName)
                sessionInfo.Add("UserTable", userTableName)
                sessionInfo.Add("UserRole", userRoles)
            Else
                sessionInfo.Add("UserId", "")
                sessionInfo.Add("UserName", "")
                sessionInfo.Add("UserTable", "")
                sessionInfo.Add("UserRole", SystemUtils.ROLE_ANONYMOUS)

            End If

            SysPageSession("LoginInfo") = sessionInfo
            Me.sessionData = sessionInfo
        End Sub

        ''' <summary>
        ''' Login path: GetUserInfo checks name and password against the user table, and only a
        ''' found record leads to the session being rewritten. On failure errorMessage holds the
        ''' exception text if the lookup threw, and is otherwise left as passed in.
        ''' </summary>
        Public Function SetLoginInfo(ByVal userName As String, ByVal userPassword As String, ByRef errorMessage As String) As Boolean

            Dim uRecord As IUserIdentityRecord
            uRecord = GetUserInfo(userName, userPassword, errorMessage) 'also checks the password
            If Not IsNothing(uRecord) Then

                Dim uRoles() As String = uRecord.GetUserRoles()
                Dim roles2 As String = ""

                ' NOT_ANONYMOUS is put first unless the record's roles already contain it.
                ' Example: roles {"Admin","Sales"} give "NOT_ANONYMOUS;Admin;Sales"; no roles give
                ' "NOT_ANONYMOUS;", whose trailing delimiter leaves an empty entry after
                ' splitting.
                If IsNothing(uRoles) OrElse Array.IndexOf(uRoles, SystemUtils.ROLE_NOT_ANONYMOUS) < 0 Then
                    roles2 = SystemUtils.ROLE_NOT_ANONYMOUS & ";"
                End If
                If Not IsNothing(uRoles) Then
                    roles2 = roles2 & Join(uRoles, ";")
                End If


                ' The table name comes from the record's table definition and is stored as
                ' UserTable in the session.
                Dim uTableName As String = uRecord.TableAccess.TableDefinition.Name

                'Clear any anonymous state after login
                Me.SysPage.LogOut()

                ' Written after LogOut returns, so the session ends up holding the new user's
                ' record.
                Me.SetLoginInfo(uRecord.GetUserId(), userName, uTableName, roles2)

                Return True

            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the user name as stored in the user table for the signed-in user id, not the
        ''' UserName kept in the session; Nothing when no one is signed in.
        ''' </summary>
        Public Function GetLoginId() As String
            Return GetUserLoginId()
        End Function
        Private Function GetUserLoginId() As String
            If Not Me.IsLoggedIn() Then
                Return Nothing
            End If

            Dim filter As BaseFilter = Nothing
            Dim uTable As IUserIdentityTable = Configuration.ApplicationSettings.Current.GetUserIdentityTable()
            Dim uRecord As IUserIdentityRecord

            ' Queries the user identity table with a user-id filter built from the session's
            ' UserId and takes the first item of the returned list.
            uRecord = uTable.GetRecordList(filter, BaseFilter.CreateUserIdFilter(uTable, Me.GetUserID()), _
                Nothing, New OrderBy(False, False), 0, 1, 0)(0)

            Return uRecord.GetUserName()
        End Function

        ''' <summary>
        ''' Anonymous visitors get ANONYMOUS; a signed-in user gets the stored role string, such as
        ''' "NOT_ANONYMOUS;Admin", which callers split with SplitRolesString.
        ''' </summary>
        Public Function GetUserRole() As String
            If Not Me.IsLoggedIn() Then
                Return SystemUtils.ROLE_ANONYMOUS
            End If

            'sessionData was set in IsLoggedIn()
            Dim sessionInfo As IDictionary = Me.sessionData

            Return CStr(sessionInfo.Item("UserRole"))

        End Function


        ''' <summary>
        ''' Splits on ";" only. Entries keep their spaces and any escapes from EncodeCustomRole, so
        ''' " Admin" and "Admin" stay different.
        ''' </summary>
        Public Shared Function SplitRolesString(ByVal roles As String) As String()
            Return Split(roles, ROLE_DELIMITER)
        End Function
        ''' <summary>
        ''' Same split with every entry trimmed: "Admin; Sales " gives {"Admin","Sales"}.
        ''' </summary>
        Public Shared Function SplitRolesStringToArray(ByVal roles As String) As String()
            Dim arrRoles As String() = Split(roles, ROLE_DELIMITER)
            If Not arrRoles Is Nothing AndAlso arrRoles.Length > 0 Then
                Dim i As Integer
                For i = 0 To arrRoles.Length - 1
                    arrRoles(i) = arrRoles(i).Trim()
                Next
            End If
            Return arrRoles
        End Function


        ''' <summary>
        ''' Escape the characters "\" and ";" in the input string before outputting it as the part of the role list.
        ''' Because "\" is our active escape char, we need to escape that before outputting it as the part of the role list,
        ''' so the list is not ambiguous for parsing.
        ''' </summary>
        ''' <param name="role"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function EncodeCustomRole(ByVal role As String) As String
            ' The escape character is doubled first, so the "\S" written for ";" on the next step
            ' is not doubled again. Example: "a\b;c" becomes "a\\b;c" and then "a\\b\Sc".
            If role.IndexOf(ROLE_ESCAPE_CHAR) >= 0 OrElse role.IndexOf(ROLE_DELIMITER) >= 0 Then
                role = role.Replace(ROLE_ESCAPE_CHAR, ROLE_ESCAPE_CHAR & ROLE_ESCAPE_CHAR)
                role = role.Replace(ROLE_DELIMITER, ROLE_ESCAPE_CHAR & "S")
            End If

            ' A custom role equal to a reserved name gets the prefix so it cannot be taken for
            ' that reserved role: "ANONYMOUS" becomes "\CUSTOM_ANONYMOUS".
            Select Case role
                Case ROLE_ANONYMOUS, ROLE_NOT_ANONYMOUS, ROLE_NO_ACCESS
                    role = CUSTOM_ROLE_PREFIX & role
            End Select

            Return role
        End Function

        ''' <summary>
        ''' True when requiredRoles is empty, False when it contains NO_ACCESS, and otherwise True
        ''' if any user role appears in it, or if it contains NOT_ANONYMOUS and the user holds any
        ''' role other than ANONYMOUS. Roles are compared as exact strings, without trimming.
        ''' </summary>
        Public Function IsUserHasAllowedRole(ByVal requiredRoles As String, ByVal userRoles As String) As Boolean
            If Len(requiredRoles) < 1 Then
                Return True
            End If
            ' An empty user role string is treated as the anonymous visitor.
            If Len(userRoles) < 1 Then
                userRoles = SystemUtils.ROLE_ANONYMOUS
            End If

            Dim requiredRolesArr() As String = SplitRolesString(requiredRoles)
            Dim userRolesArr() As String = SplitRolesString(userRoles)

            ' NO_ACCESS overrides every other entry, so "Admin;NO_ACCESS" denies even a user
            ' holding Admin.
            If Array.IndexOf(requiredRolesArr, SystemUtils.ROLE_NO_ACCESS) >= 0 Then
                Return False
            End If

            Dim notAnonymousIsRequired As Boolean
            notAnonymousIsRequired = (Array.IndexOf(requiredRolesArr, SystemUtils.ROLE_NOT_ANONYMOUS) >= 0)

            Dim role As String
            ' Worked cases with required "Admin;NOT_ANONYMOUS": user "ANONYMOUS" gives False and
            ' user "Sales" gives True through the NOT_ANONYMOUS rule. With required "Admin" alone,
            ' user "Sales" gives False and "NOT_ANONYMOUS;Admin" gives True.
            For Each role In userRolesArr
                If notAnonymousIsRequired AndAlso role <> SystemUtils.ROLE_ANONYMOUS Then
                    Return True
                End If
                If Array.IndexOf(requiredRolesArr, role) >= 0 Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Empty string, not Nothing, when no one is signed in; otherwise the stored UserId.
        ''' </summary>
        Public Function GetUserID() As String
            If Not Me.IsLoggedIn() Then
                Return ""
            End If

            Dim sessionInfo As IDictionary
            sessionInfo = Me.sessionData

            Return CStr(sessionInfo.Item("UserId"))

        End Function

        ''' <summary>
        ''' The session copy of the name given at login, which can differ from the table value
        ''' GetLoginId returns.
        ''' </summary>
        Public Function GetUserName() As String
            If Not Me.IsLoggedIn() Then
                Return ""
            End If

            Dim sessionInfo As IDictionary
            sessionInfo = Me.sessionData

            Return CStr(sessionInfo.Item("UserName"))

        End Function

        ''' <summary>
        ''' Copies the signed-in user's id and name, as reported by SecurityControls, into the
        ''' current DataAccessSettings object, overwriting any earlier values.
        ''' </summary>
        Public Sub SetDataAccessSettings()
            Dim data As BaseClasses.Data.DataAccessSettings = BaseClasses.Data.DataAccessSettings.Current
            data.SignedInUserId = SecurityControls.GetCurrentUserID()
            data.SignedInUserName = SecurityControls.GetCurrentUserName()
        End Sub


        ''' <summary>
        ''' Remove then Add, so setting a key that already exists replaces its value.
        ''' </summary>
        Public Sub SetDataAccessSettingsParameterValue(ByVal param As String, ByVal val As String)
            RemoveDataAccessSettingsParameterValue(param)

            Dim data As BaseClasses.Data.DataAccessSettings = BaseClasses.Data.DataAccessSettings.Current
            data.Add(param, val)
        End Sub

        ''' <summary>
        ''' DirectCast requires the stored value to be a String or Nothing; any other type throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function GetDataAccessSettingsParameterValue(ByVal param As String) As String
            Dim data As BaseClasses.Data.DataAccessSettings = BaseClasses.Data.DataAccessSettings.Current
            Return DirectCast(data.Item(param), String)
        End Function


        ''' <summary>
        ''' Checking ContainsKey first makes removing an absent key do nothing.
        ''' </summary>
        Public Sub RemoveDataAccessSettingsParameterValue(ByVal param As String)
            Dim data As BaseClasses.Data.DataAccessSettings = BaseClasses.Data.DataAccessSettings.Current
            If data.ContainsKey(param) Then
                data.Remove(param)
            End If
        End Sub

        ''' <summary>
        ''' Shows errorMsg as a script alert, then ends the response. Response.End stops
        ''' the request by throwing ThreadAbortException, so nothing after this call runs.
        ''' </summary>
        Public Sub RedirectToErrorPage(ByVal errorMsg As String)
            MiscUtils.RegisterJScriptAlert(Me.SysPage, "UnableToEndTransactionAlert", errorMsg)
            Me.SysPageResponse.End()
        End Sub

        ''' <summary>
        ''' support function for making scripts that can capture the enter-key for client element and then cause a form submission based on that
        ''' </summary>
        ''' <param name="c">The control whose unique ID is passed to the key press handler</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GenerateEnterKeyCaptureBeginTag(ByVal c As System.Web.UI.Control) As String
            ' Returns "" for Nothing, as GenerateEnterKeyCaptureEndTag does, so a pair of calls
            ' for the same control opens and closes the div together.
            If IsNothing(c) Then
                Return ""
            End If
            'need the enter-key capture if the form is client-dependent, not if it is server-dependent
            Dim skeleton As String = "<div onkeypress=""return (!Fev_HandleFormSubmitKeyPress('{0}', event));"" >"

            ' Colons in the UniqueID become "$": "ctl00:Main:Grid" yields a div whose handler
            ' receives 'ctl00$Main$Grid'. The handler's result is negated, so a true return from
            ' Fev_HandleFormSubmitKeyPress cancels the key press.
            Return String.Format(skeleton, c.UniqueID.Replace(":", "$"))
        End Function

        ''' <summary>
        ''' Support function for Infinite Scrolling that can find control Id if control is not in the Grid
        ''' </summary>
        ''' <param name="c">The control to find the scroll Id for</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function InfinitePagination(ByVal c As System.Web.UI.Control) As String

            ' Controls whose ID is one of four fixed names get their own UniqueID with every ":"
            ' and "$" turned into "_", e.g. "ctl00$List$_PageSize" gives "ctl00_List__PageSize".
            ' Any other control gets the ID of its nearest table-control ancestor plus "Grid", or
            ' "" if none is found.
            If IsNothing(c) Then
                Return ""
            End If

            If c.ID.ToString.Equals("_PageSize") Then
                Dim newScrollId As String
                newScrollId = c.UniqueID.Replace(":", "$")
                newScrollId = newScrollId.Replace("$", "_")
                Return newScrollId
            End If

            If c.ID.ToString.Equals("_CurrentPage") Then
                Dim newScrollId As String
                newScrollId = c.UniqueID.Replace(":", "$")
                newScrollId = newScrollId.Replace("$", "_")
                Return newScrollId
            End If

            If c.ID.ToString.Equals("_NextPage") Then
                Dim newScrollId As String
                newScrollId = c.UniqueID.Replace(":", "$")
                newScrollId = newScrollId.Replace("$", "_")
                Return newScrollId
            End If

            Dim newScrollId2 As String
            If c.ID.ToString.Equals("Infiniteframe") Then
                newScrollId2 = c.UniqueID.Replace(":", "$")
                newScrollId2 = newScrollId2.Replace("$", "_")
                Return newScrollId2
            End If
            ' controlIsUnique and breaker are loop flags: the outer loop runs until the root is
            ' reached or a match is found, and breaker stops further type checks once one matches.
            Dim controlIsUnique As String
            Dim myIteration As Integer = 0
            controlIsUnique = "True"
            Dim breaker As Boolean = True
            Dim customFind As String = ""
            Dim currentControl As System.Web.UI.Control
            currentControl = c
            While controlIsUnique.Equals("True")
                ' Moves up one parent per pass, starting with c's parent, so c itself is never
                ' tested.
                If Not currentControl.Parent Is Nothing Then
                    currentControl = currentControl.Parent
                    ' Ancestors whose ClientID is empty are stepped over without a type check.
                    If Not currentControl.ClientID = Nothing Then

                        If breaker = True Then
                            ' The chain starts at the base type, so an ancestor whose own class is
                            ' named BaseApplicationTableControl does not match, while a class
                            ' derived from it at any depth does. Only the simple type name is
                            ' compared, not the namespace.
                            Dim aType As Type = currentControl.GetType().BaseType()
                            While Not aType Is Nothing
                                If (aType.Name.Equals("BaseApplicationTableControl")) Then
                                    ' Example: an ancestor with ID "OrdersTableControl" derived
                                    ' from BaseApplicationTableControl yields
                                    ' "OrdersTableControlGrid".
                                    customFind = currentControl.ID & "Grid"
                                    aType = Nothing
                                    breaker = False
                                    controlIsUnique = "False"
                                Else
                                    aType = aType.BaseType()
                                End If
                            End While

                        End If


                    End If
                Else
                    ' Reaching a control with no parent ends the search with customFind still
                    ' empty.
                    controlIsUnique = "False"
                End If
            End While

            Return customFind
        End Function

        ''' <summary>
        ''' support function for ending a capture of enter-key for client element and then cause a form submission based on that
        ''' </summary>
        ''' <param name="c">The control the enter-key capture was generated for</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GenerateEnterKeyCaptureEndTag(ByVal c As System.Web.UI.Control) As String
            ' Returns "" for Nothing, matching GenerateEnterKeyCaptureBeginTag, so the div is
            ' closed only when it was opened.
            If IsNothing(c) Then
                Return ""
            End If

            Return "</div>"

        End Function


        ''' <summary>
        ''' Support function to generate the increment decrement buttons based on control type and clientId.
        ''' </summary>
        ''' <param name="controlToDeal">The control that gets the increment decrement buttons assigned</param>
        ''' <param name="controlType">Control type passed to indicate which type of functions to assign. Different Controls will trigger different script types.</param>
        ''' <param name="string">pattern is the currency symbol, subPattern is the decimal separator, info is the number of decimals allowed.</param>
        ''' <param name="role">User role needed to see these buttons.</param>
        ''' <returns></returns>
        ''' <remarks>Calls the standard function to generate these buttons, but adds some validation based on the user's current security credentials.</remarks>

        Public Function GenerateIncrementDecrementButtons(ByVal isFrameWork20 As Boolean, ByVal controlToDeal As System.Web.UI.Control, ByVal controlType As String, ByVal pattern As String, ByVal subPattern As String, ByVal info As String, role As String) As String

            ' Buttons are produced only when the page's CurrentSecurity reports Validated_inRole
            ' for role; any other validation result gives "". The control's Page must be a
            ' BasePage, or DirectCast throws.
            If DirectCast(controlToDeal.Page, BaseClasses.Web.UI.BasePage).CurrentSecurity.ValidateCurrentUser(role) = SecurityControls.ValidationResults.Validated_inRole Then
                Return GenerateIncrementDecrementButtons(isFrameWork20, controlToDeal, controlType, pattern, subPattern, info)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Support function to generate the increment decrement buttons based on control type and clientId. This is the original function.
        ''' </summary>
        ''' <param name="controlToDeal">The control that gets the increment decrement buttons assigned</param>
        ''' <param name="controlType">Control type passed to indicate which type of functions to assign. Different Controls will trigger different script types.</param>
        ''' <param name="string">pattern is the currency symbol, subPattern is the decimal separator, info is the number of decimals allowed.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GenerateIncrementDecrementButtons(ByVal isFrameWork20 As Boolean, ByVal controlToDeal As System.Web.UI.Control, ByVal controlType As String, ByVal pattern As String, ByVal subPattern As String, ByVal info As String) As String
            ' Each case fills a markup template whose "{0}" placeholders all receive the control's
            ' ClientID, so the scripts find the text box by id.
            If IsNothing(controlToDeal) Then
                Return ""
            End If
            ' Both the input and every case label are upper-cased with the invariant culture, so
            ' "datetextbox" matches the DateTextBox case.
            Dim ctrlType As String = StringUtils.InvariantUCase(controlType)
            Dim mainOutput As String = ""
            Dim clientID As String
            clientID = controlToDeal.ClientID
            Dim ipSkeleton As String = ""

            Select Case ctrlType
                ' Handle Pagination case.
                Case StringUtils.InvariantUCase("PaginationTextBox1")
                    ' The increment and decrement links pass 38 and 40 respectively to
                    ' adjustPageSize, together with the fixed arguments 1 and 999; checkDisable
                    ' must succeed for either link to act.
                    mainOutput = String.Format("<td class=""prbg""><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustPageSize(document.getElementById('{0}'),38,1,999);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarIncrement.gif';"" title=""Increment""><img src=""../Images/ButtonBarIncrement.gif"" border=""0"" alt=""Increment""/></a><br/><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustPageSize(document.getElementById('{0}'),40,1,999);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarDecrement.gif';"" title=""Decrement""><img src=""../Images/ButtonBarDecrement.gif"" border=""0"" alt=""Decrement""/></a></td>", clientID)

                ' Produces exactly the same markup as PaginationTextBox1.
                Case StringUtils.InvariantUCase("PaginationTextBox2")
                    mainOutput = String.Format("<td class=""prbg""><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustPageSize(document.getElementById('{0}'),38,1,999);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarIncrement.gif';"" title=""Increment""><img src=""../Images/ButtonBarIncrement.gif"" border=""0"" alt=""Increment""/></a><br/><a onclick=""if(checkDisable(document.getElementById('{0}')))adjustPageSize(document.getElementById('{0}'),40,1,999);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonBarDecrement.gif';"" title=""Decrement""><img src=""../Images/ButtonBarDecrement.gif"" border=""0"" alt=""Decrement""/></a></td>", clientID)

                    ' Handle Dates case.
                Case StringUtils.InvariantUCase("DateTextBox")
                    Dim dtPattern As String
                    dtPattern = ""
                    ' A Nothing or empty pattern falls back to "m/d/yyyy"; the pattern is placed
                    ' verbatim in quotes as the last DateFormat argument, after 38 or 40.
                    If Not IsNothing(pattern) AndAlso Not pattern = "" Then
                        dtPattern = pattern
                    Else
                        dtPattern = "m/d/yyyy"
                    End If

                    ' With a SharePoint context present the span uses a 1px font and top
                    ' alignment, otherwise a 4px font and no alignment; the links and scripts are
                    ' the same in both.
                    If Not ApplicationSettings.Current.CurrentSharePointFunctions Is Nothing AndAlso ApplicationSettings.Current.CurrentSharePointFunctions.IsSPContextPresent Then
                        ipSkeleton = "<span style=""font-size:1px;padding:0px;vertical-align:top"">" & "<a onclick=""if(checkDisable(document.getElementById('{0}'))) DateFormat(document.getElementById('{0}'),document.getElementById('{0}').value,38,'" & dtPattern & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a>" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))DateFormat(document.getElementById('{0}'),document.getElementById('{0}').value,40,'" & dtPattern & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a>" & "</span>"
                    Else
                        ipSkeleton = "<span style=""font-size:4px;padding:0px;"">" & "<a onclick=""if(checkDisable(document.getElementById('{0}'))) DateFormat(document.getElementById('{0}'),document.getElementById('{0}').value,38,'" & dtPattern & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a>" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))DateFormat(document.getElementById('{0}'),document.getElementById('{0}').value,40,'" & dtPattern & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a>" & "</span>"
                    End If
                    mainOutput = String.Format(ipSkeleton, clientID)

                    ' Handle the Currency case.
                Case StringUtils.InvariantUCase("CurrencyTextBox")
                    Dim newPattern As String
                    Dim newSubPattern As String
                    Dim newInfoBool As Boolean

                    newPattern = ""
                    newSubPattern = ""
                    newInfoBool = True
                    ' Overrides apply only when pattern, subPattern and info are all non-empty; if
                    ' any is missing, all three fall back to "$", "." and True. Example: "€", ",",
                    ' "False" makes the links call adjustCurrency with '€', ',' and 'False'.
                    If Not IsNothing(pattern) AndAlso Not pattern = "" AndAlso Not IsNothing(subPattern) AndAlso Not subPattern = "" AndAlso Not info = "" Then
                        newPattern = pattern
                        newSubPattern = subPattern
                        ' Boolean.Parse accepts only True or False, ignoring case and surrounding
                        ' spaces; any other info text throws FormatException out of this method.
                        newInfoBool = Boolean.Parse(info)
                    Else
                        newPattern = "$"
                        newSubPattern = "."
                    End If
                    ' Same SharePoint switch as the date case; here both variants use a 1px font
                    ' and differ only in vertical alignment.
                    If Not ApplicationSettings.Current.CurrentSharePointFunctions Is Nothing AndAlso ApplicationSettings.Current.CurrentSharePointFunctions.IsSPContextPresent Then
                        ipSkeleton = "<span style=""font-size:1px;padding:0px;vertical-align:top"">" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))adjustCurrency(document.getElementById('{0}'),38,'" & newPattern & "','" & newSubPattern & "','" & newInfoBool.ToString & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a>" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))adjustCurrency(document.getElementById('{0}'),40,'" & newPattern & "','" & newSubPattern & "', '" & newInfoBool.ToString & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a>" & "</span>"
                    Else
                        ipSkeleton = "<span style=""font-size:1px;padding:0px;"">" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))adjustCurrency(document.getElementById('{0}'),38,'" & newPattern & "','" & newSubPattern & "','" & newInfoBool.ToString & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a>" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))adjustCurrency(document.getElementById('{0}'),40,'" & newPattern & "','" & newSubPattern & "', '" & newInfoBool.ToString & "');"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a>" & "</span>"
                    End If
                    mainOutput = String.Format(ipSkeleton, clientID)

                    ' Handle the number/Integer case.
                Case StringUtils.InvariantUCase("NumberTextBox")
                    ' Integer buttons call adjustInteger with only 38 or 40 and no formatting
                    ' arguments.
                    If Not ApplicationSettings.Current.CurrentSharePointFunctions Is Nothing AndAlso ApplicationSettings.Current.CurrentSharePointFunctions.IsSPContextPresent Then
                        ipSkeleton = "<span style=""font-size:1px;padding:0px;vertical-align:top"">" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))adjustInteger(document.getElementById('{0}'),38);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;"" /></a>" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))adjustInteger(document.getElementById('{0}'),40);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a>" & "</span>"
                    Else
                        ipSkeleton = "<span style=""font-size:1px;padding:0px;"">" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))adjustInteger(document.getElementById('{0}'),38);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonIncrement.gif';"" title =""Increment""><img src=""../Images/ButtonIncrement.gif"" border=""0"" alt=""Increment"" style=""display: block; padding-bottom: 2px;""/></a>" & "<a onclick=""if(checkDisable(document.getElementById('{0}')))adjustInteger(document.getElementById('{0}'),40);"" onmouseover=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrementOver.gif';"" onmouseout=""var lImgNode=this.getElementsByTagName('img');lImgNode[0].src='../Images/ButtonDecrement.gif';"" title =""Decrement""><img src=""../Images/ButtonDecrement.gif"" border=""0"" alt=""Decrement""/></a>" & "</span>"
                    End If
                    mainOutput = String.Format(ipSkeleton, clientID)
                ' Unrecognised control types produce no buttons.
                Case Else
                    Return ""
            End Select

            Return mainOutput
        End Function

        ''' <summary>
        ''' Extend standard methods - lookup user by email address
        ''' </summary>
        ''' <param name="uemail">From logged in user's email address - external authentication</param>
        ''' <returns>User record or nothing</returns>
        Public Shared Function GetUserInfoEmailAddr(ByVal uemail As String) As IUserIdentityRecord
            ' Any exception from the lookup is swallowed and the result is Nothing, the same as
            ' when no user matches, so callers cannot tell the two apart.
            Try
                Dim uTable As IUserIdentityTable = Configuration.ApplicationSettings.Current.GetUserIdentityTable()

                Dim OrderBy As New OrderBy(False, False)

                Dim TotalRecordCount As Integer

                Dim arrReturn As ArrayList = New ArrayList()

                Dim filter As BaseFilter                                                               ' Search criteria
                filter = Nothing

                Dim TheuFilter As ColumnValueFilter = New ColumnValueFilter(uTable.UserEmailColumn, uemail, BaseFilter.ComparisonOperator.EqualsTo, False)

                arrReturn = uTable.GetRecordList(filter, TheuFilter, Nothing, OrderBy, 0, 1, TotalRecordCount)
                ' TotalRecordCount, filled by GetRecordList, decides whether the first list item
                ' is returned; only that first record is used even if several users share the
                ' address.
                If TotalRecordCount > 0 Then                                                    ' Return from list if found
                    Return CType(arrReturn(0), IUserIdentityRecord)
                End If
            Catch ex As Exception
                ' Status of User already set to false
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Get the user record without the password. Used with external authentication.
        ''' </summary>
        ''' <param name="userName">UserName for Current Application</param>
        ''' <returns>Record or nothing</returns>
        Public Shared Function GetUserInfoNoPassword(ByVal userName As String, Optional ByVal userID As String = "") As IUserIdentityRecord
            ' Looks a user up by name without any password check. With a non-empty userID the
            ' query also passes a KeyValue holding userID for the user id column.
            Try
                Dim uTable As IUserIdentityTable = Configuration.ApplicationSettings.Current.GetUserIdentityTable()

                Dim OrderBy As New OrderBy(False, False)

                Dim arrReturn As ArrayList
                Dim TotalRecordCount As Integer

                If Not (userID Is Nothing) AndAlso Not (userID = "") Then
                    Dim cname As String = uTable.UserIdColumn.Name
                    Dim cvalue As New KeyValue
                    cvalue.AddElement(cname, userID)
                    Dim TheuFilter As BaseFilter = Nothing
                    arrReturn = uTable.GetRecordList(cvalue, TheuFilter, BaseFilter.CreateUserNameFilter(uTable, userName), Nothing, OrderBy, 0, 1, TotalRecordCount)

                Else
                    Dim TheuFilter As BaseFilter
                    TheuFilter = Nothing
                    arrReturn = uTable.GetRecordList(TheuFilter, BaseFilter.CreateUserNameFilter(uTable, userName), Nothing, OrderBy, 0, 1, TotalRecordCount)

                End If

                ' As in GetUserInfoEmailAddr, an exception and no match both give Nothing.
                If TotalRecordCount > 0 Then                                                    ' Return from list if found
                    Return CType(arrReturn(0), IUserIdentityRecord)
                End If

            Catch ex As Exception
                ' Status of User already set to false
            End Try

            Return Nothing

        End Function

        ''' <summary>
        ''' Get the user record for the user name and password.
        ''' </summary>
        ''' <param name="userName"></param>
        ''' <param name="userPassword"></param>
        ''' <param name="errMsg">Receives the error message if the lookup fails</param>
        ''' <returns></returns>
        Public Shared Function GetUserInfo(ByVal userName As String, ByVal userPassword As String, ByRef errMsg As String) As IUserIdentityRecord

            ' errMsg is written only when an exception is caught; a wrong name or password, or
            ' values that fail CheckType, return Nothing with errMsg unchanged.
            Try
                Dim uTable As IUserIdentityTable = Configuration.ApplicationSettings.Current.GetUserIdentityTable()

                Dim OrderBy As New OrderBy(False, False)


                ' An empty password becomes Nothing before it reaches CheckType and the
                ' authentication filter.
                If Len(userPassword) < 1 Then
                    userPassword = Nothing
                End If

                ' Values the user name or password column cannot parse end the login here, before
                ' any query runs.
                If Not (CheckType(uTable, userName, userPassword)) Then

                    Return Nothing

                End If

                Dim arrReturn As ArrayList
                Dim TotalRecordCount As Integer

                Dim filter As BaseFilter
                filter = Nothing

                ' One authentication filter covers both name and password; the first matching
                ' record is returned.
                arrReturn = uTable.GetRecordList(filter, BaseFilter.CreateUserAuthenticationFilter(uTable, userName, userPassword), Nothing, OrderBy, 0, 1, TotalRecordCount)
                If TotalRecordCount > 0 Then
                    Return CType(arrReturn(0), IUserIdentityRecord)
                End If

            Catch ex As Exception
                errMsg = ex.Message
            End Try
            Return Nothing

        End Function

        ''' <summary>
        ''' Builds the same name and password filters the login uses and asks each filter's column
        ''' to parse its value; any exception means the value does not fit the column and gives
        ''' False. Example: a user name column that parses numbers rejects "abc".
        ''' </summary>
        Public Shared Function CheckType(ByVal uTable As IUserIdentityTable, ByVal userName As String, ByVal userPassword As String) As Boolean
            Dim userNameFilter As ColumnValueFilter = BaseFilter.CreateUserNameFilter(uTable, userName)
            Try
                userNameFilter.Column.ParseValue(userNameFilter.ColumnValue)
            Catch e As Exception
                Return False
            End Try

            Dim userPasswordFilter As ColumnValueFilter = BaseFilter.CreateUserPasswordFilter(uTable, userPassword)
            Try
                userPasswordFilter.Column.ParseValue(userPasswordFilter.ColumnValue)
            Catch e As Exception
                Return False
            End Try
            Return True

        End Function

        ''' <summary>
        ''' Take the user entered roles (string) and convert domain Everyone entry (if no other roles and no commas)
        ''' </summary>
        ''' <param name="appRoles">The user entered roles (string)</param>
        ''' <param name="domain">At runtime we call with current domain name, in the interface uses the currently selected domain</param>
        ''' <returns>User roles for specified domain</returns>
        ''' <remarks></remarks>
        Public Shared Function GetAppRolesForDomain(ByVal appRoles As String, ByVal domain As String) As String
            ' Turns a role list that mixes plain roles and "domain/role" entries into a
            ' ";"-terminated list of the roles that apply to domain. Example:
            ' "Admin;CORP/Sales;All Domains/;HR/Ops" with domain "Corp" gives
            ' "Admin;Sales;Everyone;".
            Dim rolesSplitLeft() As String
            Dim DelimitersChar As Char() = {","c, ";"c}
            ' Either slash splits a domain entry, so "CORP\Sales" and "CORP/Sales" are treated
            ' alike.
            Dim cv As Char() = {"/"c, "\"c}
            Dim rolesCombined As String = ""
            Dim DomainMatch As String()

            ' Nothing, "" or a single space return "Everyone" with no trailing ";", unlike a built
            ' list.
            If appRoles Is Nothing = True Or appRoles = "" Or appRoles = " " Then
                Return ROLE_EVERYONE
            End If

            ' The domain is lower-cased up front; with a Nothing domain only "All Domains" entries
            ' can match.
            If Not domain Is Nothing Then
                domain = domain.ToLower
            End If

            ' Splits on both "," and ";" and drops empty pieces. Pieces are not trimmed, so "
            ' CORP/Sales" compares its domain as " corp" and does not match "corp".
            rolesSplitLeft = appRoles.Split(DelimitersChar, StringSplitOptions.RemoveEmptyEntries)

            Dim arole As String = ""
            For Each arole In rolesSplitLeft             ' Process each entry 
                If arole.Contains("/") = False And arole.Contains("\") = False Then
                    rolesCombined = (rolesCombined & arole & ";")          ' No domain feature specified (all domains)
                Else
                    DomainMatch = arole.Split(cv, StringSplitOptions.None)
                    ' Entries with more than one slash, such as "A/B/C", split into three parts
                    ' and are dropped.
                    If DomainMatch.Length = 2 Then                              ' Must be 2 elements due to /, / split and blank allowed
                        ' Either All Domains and matches Everyone, or specific matches the selected domain (or current if runtime)
                        If StringUtils.InvariantLCase(DomainMatch(0)) = StringUtils.InvariantLCase("All Domains") OrElse Not domain Is Nothing AndAlso StringUtils.InvariantLCase(DomainMatch(0)) = StringUtils.InvariantLCase(domain) Then
                            ' A blank role after the separator stands for everyone in that domain:
                            ' "CORP/" gives "Everyone;".
                            If DomainMatch(1).Trim = "" Then
                                rolesCombined = (rolesCombined & "Everyone;")      ' No group so replace blank with Everyone
                            Else
                                rolesCombined = (rolesCombined & DomainMatch(1) & ";") ' Just use the one after the /
                            End If
                        End If
                    End If
                End If
            Next
            ' Every appended role ends with ";", and an input where no entry applies gives "".
            Return rolesCombined
        End Function
#End Region
    End Class
End Namespace
