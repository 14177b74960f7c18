' Holds one process-wide set of web application settings read from appSettings and
' connectionStrings, and from them resolves page URLs, role management, encryption defaults and
' database connection details. The private constructor reads each configured key once, turns
' boolean text into flags, prefixes relative URLs with the application root, and then picks a
' role-management object from the RoleManagement setting. Property getters fill in defaults on
' first read; the page URL getters also re-root a stored URL when it no longer contains the
' current application root path. AppRootPath depends on HttpContext and on
' CurrentSharePointFunctions, which callers assign after construction. In a SharePoint context, a
' mismatched root path makes that getter rebuild the singleton and clear the session, and the
' connection helpers parse connection strings afresh on every call.
Imports System.Configuration
Imports System.Web
Imports System.Web.Configuration
Imports System.Collections.Generic
Imports System
Imports BaseClasses.Utils
Imports BaseClasses.Resources

Namespace Configuration
Public Class ApplicationSettings

#Region "Public Enums"

    ''' <summary>
    ''' Each member's name is used verbatim as an appSettings key by GetAppSetting, so renaming a
    ''' member changes which key is read; for example EmailFrom reads the key "EmailFrom".
    ''' </summary>
    <Serializable()> _
    Public Enum ConfigurationKey As Integer
        ApplicationNamespace
        EmailFrom
        EmailServer
        WebServer
        FileCacheSize
        PrecompilePageFiles
        DefaultPageUrl
        SignInPageUrl
        ForgotUserPageUrl
        SendUserInfoPageUrl
        SignedOutPageUrl
        SignInTemplate
        SignOutTemplate
        ForbiddenPageUrl
        ErrorPageUrl
        UserIdentityTable
        LogEvents
        LogCommitExceptions
        LogDatabaseExceptions
        LogDatabaseCommands
        TraceDatabaseCommands
        TraceTransactionCache
        TraceDataAccessMethods
        DbCommandTimeout
        RegenerateAll
        ViewStateLocation
        ApplicationName
        AuthenticationType
        RoleManagement
        SearchNestedGroups
        SecurityDisabled
        ADDomainControllers
        CookieEncryptionKey
        URLEncryptionKey
        URLParametersEncrypted
        DefaultEncryptionKey
        DefaultEncryptionProvider
        ShowRememberUserCheckBox
        ShowRememberPasswordCheckBox
        ShowAutoSignInCheckBox
        SmtpSSLEnabled
        MobileDefaultPageUrl
        MobileSignInPageUrl
        MobileForgotUserPageUrl
        MobileSendUserInfoPageUrl
        MobileSignedOutPageUrl
        MobileForbiddenPageUrl
        MobileErrorPageUrl
        MobileUserAgents
        GoogleKey
        GoogleClientID
        GoogleSignature
        DefaultDistanceUnit
        DefaultLatitude
        DefaultLongitude
        RestfulHost
        RestfulEnabled
        RestfulPrivateKey
        RestfulPublicKey
        RestfulEnforcePublicPrivateKey
        RestfulEnforceEncryption
        SupportConcurrency
    End Enum

#End Region

#Region " Singleton Pattern Implementation "

    ''' <summary>
    ''' Set by UpdateSecuritySettings during construction from the RoleManagement setting; stays
    ''' Nothing when that setting matches none of the names it recognises.
    ''' </summary>
    Public CurrentRoleManagement As IRolesManagement
    ''' <summary>
    ''' Assigned from outside after construction and read by AppRootPath, ReInitialize and
    ''' IsSharePointApplication; an instance built by ReInitialize starts with this field unset.
    ''' </summary>
    Public CurrentSharePointFunctions As BaseClasses.Utils.ISharePointFunctions
    'set and check for versioning to determine whether to do validations on appearance properties
    'during this versioning execution.
    Public RRFNIApp As Boolean = False

    ''' <summary>
    ''' Created on first use of the type, so the constructor may run outside any request; the page
    ''' URL getters make up for that by re-rooting later. ReInitialize replaces this reference.
    ''' </summary>
    Private Shared _Current As New ApplicationSettings()

    ''' <summary>
    ''' Returns whatever instance _Current holds at the moment; a reference kept by a caller still
    ''' points at the old instance after ReInitialize swaps it.
    ''' </summary>
    Public Shared ReadOnly Property Current() As ApplicationSettings
        Get
            Return _Current
        End Get
    End Property

    ' Prevent any programmatic instantiation 
    Private Sub New()

        'Built-in default key; set DefaultEncryptionKey in the configuration to override it
        _DefaultEncryptionKey = New Byte(31) {}

        ' Built-in provider choice; GetDefaultEncryptionProvider later replaces it when the
        ' DefaultEncryptionProvider setting names a Crypto.Providers member.
        _DefaultEncryptionProvider = BaseClasses.Utils.Crypto.Providers.DES

        ' Relative URLs get the application root prepended, while http:, https: and "/"-rooted
        ' URLs are kept, and a missing key stays Nothing so the getter supplies its default.
        ' CurrentSharePointFunctions is still Nothing at this point, so only the request's
        ' application path can go into the root.
        _DefaultPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.DefaultPageUrl))
        _SignInPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.SignInPageUrl))
        _ForgotUserPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.ForgotUserPageUrl))
        _SendUserInfoPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.SendUserInfoPageUrl))
        _SignedOutPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.SignedOutPageUrl))
        _ForbiddenPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.ForbiddenPageUrl))
        _ErrorPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.ErrorPageUrl))

        ' Mobile page URLs follow the same rooting rule; their getters fall back to desktop or
        ' mobile defaults when these stay Nothing.
        _MobileDefaultPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileDefaultPageUrl))
        _MobileSignInPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileSignInPageUrl))
        _MobileSignedOutPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileSignedOutPageUrl))
        _MobileForbiddenPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileForbiddenPageUrl))
        _MobileErrorPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileErrorPageUrl))
        _MobileForgotUserPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileForgotUserPageUrl))
        ' Kept as the raw setting text; no splitting or checking happens here.
        _MobileUserAgents = GetAppSetting(ConfigurationKey.MobileUserAgents)

        ' Holds the text that GetUserIdentityTable later passes to BaseTable.CreateInstance.
        _UserIdentityTable = GetAppSetting(ConfigurationKey.UserIdentityTable)

        ' Stored as text; the LogEvents getter turns Nothing into "true".
        _LogEvents = GetAppSetting(ConfigurationKey.LogEvents)

        ' Adds a trailing slash to a non-empty host so later concatenation needs none, e.g. "svc"
        ' becomes "svc/"; a missing or empty value passes through unchanged.
        Dim RestfulHost As String = GetAppSetting(ConfigurationKey.RestfulHost)
        If Not String.IsNullOrEmpty(RestfulHost) Then
            If Not RestfulHost.EndsWith("/") Then
                RestfulHost = RestfulHost + "/"
            End If
        End If
        _RestfulHost = RestfulHost

        Dim boolValueFromWebConfig As String = GetAppSetting(ConfigurationKey.RestfulEnabled)
        ' Comparing a string to Nothing in VB treats Nothing as the empty string, so a
        ' whitespace-only value also leaves the field at its default of False.
        If IsNothing(boolValueFromWebConfig) OrElse boolValueFromWebConfig.Trim() = Nothing Then
            'Assign Default value 
        Else
            ' TryParse accepts "true" or "false" in any case; on failure it writes False, so
            ' unparsable text such as "yes" leaves the feature off.
            Boolean.TryParse(boolValueFromWebConfig, _RestfulEnabled)
        End If


        ' Kept as text; the DbCommandTimeout getter parses it and maps failures to -1.
        _DbCommandTimeout = GetAppSetting(ConfigurationKey.DbCommandTimeout)

        Dim boolValueFromWebConfig_SecuirityDisabled As String = GetAppSetting(ConfigurationKey.SecurityDisabled)
        ' Uses the same missing-or-whitespace rule as RestfulEnabled; otherwise TryParse decides,
        ' and it writes False for unparsable text.
        If Not boolValueFromWebConfig_SecuirityDisabled Is Nothing AndAlso Not boolValueFromWebConfig_SecuirityDisabled.Trim() = Nothing Then
            Boolean.TryParse(boolValueFromWebConfig_SecuirityDisabled, _SecurityDisabled)
        End If

        Dim boolValueFromWebConfig_SearchNestedGroups As String = GetAppSetting(ConfigurationKey.SearchNestedGroups)
        ' Every path that does not hold a parseable boolean ends in an explicit False.
        If Not boolValueFromWebConfig_SearchNestedGroups Is Nothing AndAlso Not boolValueFromWebConfig_SearchNestedGroups.Trim() = Nothing Then
            If Not Boolean.TryParse(boolValueFromWebConfig_SearchNestedGroups, _SearchNestedGroups) Then
                _SearchNestedGroups = False
            End If
        Else
            _SearchNestedGroups = False
        End If
        Dim boolValueFromWebConfig_SupportConcurrency As String = GetAppSetting(ConfigurationKey.SupportConcurrency)
        ' IsNullOrEmpty lets a whitespace-only value reach TryParse, which fails on it, so the
        ' outcome is still False.
        If Not String.IsNullOrEmpty(boolValueFromWebConfig_SupportConcurrency) Then
            If Not Boolean.TryParse(boolValueFromWebConfig_SupportConcurrency, _SupportConcurrency) Then
                _SupportConcurrency = False
            End If
        Else
            _SupportConcurrency = False
        End If
        Dim boolValueFromWebConfig_URLParametersEncrypted As String = GetAppSetting(ConfigurationKey.URLParametersEncrypted)
        ' URL parameter encryption can be turned on only by text that parses as True.
        If Not String.IsNullOrEmpty(boolValueFromWebConfig_URLParametersEncrypted) Then
            If Not Boolean.TryParse(boolValueFromWebConfig_URLParametersEncrypted, _URLParametersEncrypted) Then
                _URLParametersEncrypted = False
            End If
        Else
            _URLParametersEncrypted = False
        End If

        ' RoleManagement and AuthenticationType stay Nothing when missing; their getters
        ' substitute "None".
        _RoleManagement = GetAppSetting(ConfigurationKey.RoleManagement)

        _AuthenticationType = GetAppSetting(ConfigurationKey.AuthenticationType)

        _ADDomainControllers = GetAppSetting(ConfigurationKey.ADDomainControllers)

        ' A missing cookie key or URL key stays Nothing here; the getters fall back to the
        ' ApplicationName setting.
        _CookieEncryptionKey = GetAppSetting(ConfigurationKey.CookieEncryptionKey)
        ' These values stay Nothing when missing; their getters return "" instead.
        _GoogleKey = GetAppSetting(ConfigurationKey.GoogleKey)
        _GoogleClientID = GetAppSetting(ConfigurationKey.GoogleClientID)
        _GoogleSignature = GetAppSetting(ConfigurationKey.GoogleSignature)
        _DefaultDistanceUnit = GetAppSetting(ConfigurationKey.DefaultDistanceUnit)
        _DefaultLatitude = GetAppSetting(ConfigurationKey.DefaultLatitude)
        _DefaultLongitude = GetAppSetting(ConfigurationKey.DefaultLongitude)

        _URLEncryptionKey = GetAppSetting(ConfigurationKey.URLEncryptionKey)

        ' Runs after the built-in defaults above so that configured values override them; an
        ' unrecognised provider name leaves DES in place.
        GetDefaultEncryptionProvider()
        GetDefaultEncryptionKey()

        ' Stored as raw strings; nothing here parses them as booleans.
        _ShowAutoSignInCheckBox = GetAppSetting(ConfigurationKey.ShowAutoSignInCheckBox)
        _ShowRememberPasswordCheckBox = GetAppSetting(ConfigurationKey.ShowRememberPasswordCheckBox)
        _ShowRememberUserCheckBox = GetAppSetting(ConfigurationKey.ShowRememberUserCheckBox)

        ' Must follow the reads of both settings. It goes through the properties, so a missing
        ' RoleManagement becomes "None" and selects NoneRoles.
        UpdateSecuritySettings(Me.AuthenticationType, Me.RoleManagement)

        _RestfulPrivateKey = GetAppSetting(ConfigurationKey.RestfulPrivateKey)
        _RestfulPublicKey = GetAppSetting(ConfigurationKey.RestfulPublicKey)

        Dim boolValueFromWebConfig_RestfulEnforcePublicPrivateKey As String = GetAppSetting(ConfigurationKey.RestfulEnforcePublicPrivateKey)
        ' A present but empty value gives False directly. A missing value reaches TryParse, which
        ' fails on Nothing and also gives False, so only text that parses as true turns
        ' enforcement on.
        If Not IsNothing(boolValueFromWebConfig_RestfulEnforcePublicPrivateKey) AndAlso String.IsNullOrEmpty(boolValueFromWebConfig_RestfulEnforcePublicPrivateKey) Then
            _RestfulEnforcePublicPrivateKey = False
        Else
            If Not Boolean.TryParse(boolValueFromWebConfig_RestfulEnforcePublicPrivateKey, _RestfulEnforcePublicPrivateKey) Then
                _RestfulEnforcePublicPrivateKey = False
            End If
        End If

        ' Follows the same rule as the public/private key flag: encryption enforcement is on only
        ' when the setting parses as true.
        Dim boolValueFromWebConfig_EnforceEncryption As String = GetAppSetting(ConfigurationKey.RestfulEnforceEncryption)
        If Not IsNothing(boolValueFromWebConfig_EnforceEncryption) AndAlso String.IsNullOrEmpty(boolValueFromWebConfig_EnforceEncryption) Then
            _RestfulEnforceEncryption = False
        Else
            If Not Boolean.TryParse(boolValueFromWebConfig_EnforceEncryption, _RestfulEnforceEncryption) Then
                _RestfulEnforceEncryption = False
            End If
        End If


    End Sub

#End Region

#Region "Private methods dealing with the initialization of private members"

    ''' <summary>
    ''' Compares the setting with each enum member's name ignoring case, e.g. "des" matches DES, and
    ''' stops at the first match. A missing, empty or unmatched value leaves the current provider as
    ''' it was. Being public, it can be called again to re-read the setting.
    ''' </summary>
    Public Sub GetDefaultEncryptionProvider()
        Dim ProviderIdFromConfig As String = GetAppSetting(ConfigurationKey.DefaultEncryptionProvider)

        If Not IsNothing(ProviderIdFromConfig) AndAlso Not String.IsNullOrEmpty(ProviderIdFromConfig) Then
            Dim AllProviders As Array = [Enum].GetValues(GetType(Crypto.Providers))
            For Each provider As Crypto.Providers In AllProviders
                If LCase(provider.ToString()).Equals(LCase(ProviderIdFromConfig)) Then
                    _DefaultEncryptionProvider = provider
                    Exit Sub
                End If
            Next
        End If

    End Sub

    Public Sub GetDefaultEncryptionKey()
        Dim EncryptionKeyFromConfig As String = GetAppSetting(ConfigurationKey.DefaultEncryptionKey)
        ' Only a non-empty setting replaces the current key; otherwise the constructor's built-in
        ' key stays.
        If Not IsNothing(EncryptionKeyFromConfig) AndAlso Not String.IsNullOrEmpty(EncryptionKeyFromConfig) Then
            Try
                Dim keys As New System.Collections.Generic.List(Of Byte)
                Dim s As [String], ch As Byte
                ' Splits on commas and keeps only entries that parse as bytes. Byte.TryParse
                ' tolerates surrounding spaces, so "10, 20,abc,300" yields {10, 20}.
                For Each s In EncryptionKeyFromConfig.Split(",")
                    If Byte.TryParse(s, ch) Then
                        keys.Add(ch)
                    End If
                Next
                ' Replaces the key with whatever parsed, even when no entry was valid. If an
                ' exception occurs, the previous key is kept because the Catch ignores it.
                _DefaultEncryptionKey = keys.ToArray
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the root path on this instance the same way AppRootPath does, then builds a fresh
    ''' singleton and empties the current user's session. Only the AppRootPath getter calls it. The
    ''' new instance reruns the constructor and so re-reads all configuration; its
    ''' CurrentRoleManagement comes from its own construction, and its CurrentSharePointFunctions is
    ''' Nothing until assigned again.
    ''' </summary>
    Private Sub ReInitialize()
        Try
            If HttpContext.Current Is Nothing Then
                _AppRootPath = Nothing
            Else
                ' Reading Request can throw when no request is available in the current context,
                ' hence the Try that falls back to Nothing.
                _AppRootPath = HttpContext.Current.Request.ApplicationPath
            End If
        Catch
            _AppRootPath = Nothing
        End Try

        If Not IsNothing(_AppRootPath) Then
            ' Makes the root end in "/" so relative page paths can be appended directly, e.g.
            ' "/App" becomes "/App/".
            If Not _AppRootPath.EndsWith("/", StringComparison.InvariantCulture) Then
                _AppRootPath = _AppRootPath & "/"
            End If
        End If
        Try
            ' In a SharePoint context the root moves under _layouts, e.g. "/site/" becomes
            ' "/site/_layouts/<ApplicationName>/"; errors from the SharePoint check are ignored.
            If Not CurrentSharePointFunctions Is Nothing AndAlso CurrentSharePointFunctions.IsSPContextPresent Then
                _AppRootPath = _AppRootPath + "_layouts/" + GetAppSetting(ConfigurationKey.ApplicationName) + "/"
            End If
        Catch ex As Exception
        End Try

        'Forcibly re-initialize the application settings instance 
        _Current = New ApplicationSettings()
        ' The session is cleared only when both an HTTP context and a session exist.
        If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Session IsNot Nothing Then
            HttpContext.Current.Session.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Picks the role-management object by matching the RoleMan text against the names it knows,
    ''' creates that object and stores it in CurrentRoleManagement. Any other value leaves
    ''' CurrentRoleManagement as it was.
    ''' </summary>
    Private Sub UpdateSecuritySettings(ByVal AuthType As String, ByVal RoleMan As String)
        Select Case RoleMan
            Case "AzMan"
                _AzManRoles = New BaseClasses.Utils.AzManRoles()
                If Not _AzManRoles Is Nothing Then
                    CurrentRoleManagement = _AzManRoles
                End If
            Case "WindowsUsersGroups"
                _ADGroups = New ActiveDirectoryGroups()
                If Not _ADGroups Is Nothing Then
                    CurrentRoleManagement = _ADGroups
                End If
            Case "None"
                _NoneRoles = New NoneRoles()
                If Not _NoneRoles Is Nothing Then
                    CurrentRoleManagement = _NoneRoles
                End If
            Case "ProprietoryRoles"
                _PrRoles = New ProprietoryRoles()
                If Not _PrRoles Is Nothing Then
                    CurrentRoleManagement = _PrRoles
                End If
            Case "SharePoint"
                _SPGroups = New SharePointGroups()
                If Not _SPGroups Is Nothing Then
                    CurrentRoleManagement = _SPGroups
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Prefixes AppRootPath only to a non-empty URL that does not start with "http:", "https:"
    ''' (ignoring case) or "/". With root "/App/", "Shared/Default.aspx" becomes
    ''' "/App/Shared/Default.aspx", while "/Other.aspx", "" and Nothing come back unchanged. Reading
    ''' AppRootPath here can itself trigger ReInitialize in a SharePoint context.
    ''' </summary>
    Private Function AppendRootPathIfNecessary(ByVal url As String) As String
        If Not IsNothing(url) AndAlso url.Length > 0 AndAlso Not url.StartsWith("http:", StringComparison.InvariantCultureIgnoreCase) AndAlso Not url.StartsWith("https:", StringComparison.InvariantCultureIgnoreCase) AndAlso Not url.StartsWith("/", StringComparison.InvariantCulture) Then
            Return AppRootPath + url
        Else
            Return url
        End If
    End Function

#End Region

#Region " Initialized Private Members "

    'AppName & Version are set by Compatibility Layer
    Private _AppRootPath As String

    ''' <summary>
    ''' Nothing in these fields means no configured value; the matching getter then builds a default
    ''' under AppRootPath.
    ''' </summary>
    Private _DefaultPageUrl As String
    Private _SignInPageUrl As String
    Private _ForgotUserPageUrl As String
    Private _SendUserInfoPageUrl As String
    Private _SignedOutPageUrl As String
    Private _ForbiddenPageUrl As String
    Private _ErrorPageUrl As String

    ''' <summary>
    ''' Text naming the user table, read from the UserIdentityTable setting.
    ''' </summary>
    Private _UserIdentityTable As String

    Private _LogEvents As String

    ''' <summary>
    ''' Stored as text so an unparsable setting is only detected when the getter reads it.
    ''' </summary>
    Private _DbCommandTimeout As String


    ''' <summary>
    ''' Raw RoleManagement text; the constructor uses it once to pick CurrentRoleManagement.
    ''' </summary>
    Private _RoleManagement As String

    Private _SearchNestedGroups As Boolean

    Private _AuthenticationType As String

    Private _SecurityDisabled As Boolean

    Private _ADDomainControllers As String
    ''' <summary>
    ''' Only the object for the selected role-management mode is created; the others stay Nothing.
    ''' </summary>
    Private _AzManRoles As BaseClasses.Utils.AzManRoles
    Private _ADGroups As ActiveDirectoryGroups
    Private _NoneRoles As BaseClasses.Utils.NoneRoles
    Private _PrRoles As ProprietoryRoles
    Private _SPGroups As SharePointGroups
    ''' <summary>
    ''' Starts True and changes only through the IsPermissionsEnoughForAzMan setter.
    ''' </summary>
    Private _IsPermissionsEnoughForAzMan As Boolean = True

    Private _CookieEncryptionKey As String

    Private _SupportConcurrency As Boolean = False

    Private _URLEncryptionKey As String
    Private _URLParametersEncrypted As Boolean

    ''' <summary>
    ''' Replaced by GetDefaultEncryptionKey when the configuration supplies a key.
    ''' </summary>
    Private _DefaultEncryptionKey As Byte()
    Private _DefaultEncryptionProvider As BaseClasses.Utils.Crypto.Providers

    Private _ShowAutoSignInCheckBox As String
    Private _ShowRememberPasswordCheckBox As String
    Private _ShowRememberUserCheckBox As String

    Private _MobileDefaultPageUrl As String
    Private _MobileSignInPageUrl As String
    Private _MobileForgotUserPageUrl As String
    Private _MobileSendUserInfoPageUrl As String
    Private _MobileSignedOutPageUrl As String
    Private _MobileForbiddenPageUrl As String
    Private _MobileErrorPageUrl As String
    Private _MobileUserAgents As String

    Private _GoogleKey As String
    Private _GoogleClientID As String
    Private _GoogleSignature As String

    Private _DefaultDistanceUnit As String
    Private _DefaultLatitude As String
    Private _DefaultLongitude As String

    ''' <summary>
    ''' Ends in "/" when taken from a non-empty configured value.
    ''' </summary>
    Private _RestfulHost As String
    Private _RestfulEnabled As Boolean
    Private _RestfulPrivateKey As String
    Private _RestfulPublicKey As String
    ''' <summary>
    ''' Never read from configuration; only the RestfulEnforceHTTPS setter changes it from False.
    ''' </summary>
    Private _RestfulEnforceHTTPS As Boolean
    Private _RestfulEnforcePublicPrivateKey As Boolean
    Private _RestfulEnforceEncryption As Boolean

    ''' <summary>
    ''' Caches "True" or "False" as text; Nothing or "" means not yet computed.
    ''' </summary>
    Private _IsSharePointApplication As String

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Returns the stored flag, which is True unless a caller set it otherwise.
    ''' </summary>
    Public Property IsPermissionsEnoughForAzMan As Boolean
        Get
            If IsNothing(_IsPermissionsEnoughForAzMan) Then
                Return True
            Else
                Return _IsPermissionsEnoughForAzMan
            End If
        End Get
        Set(value As Boolean)
            _IsPermissionsEnoughForAzMan = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves the URL root for application pages: the request's ApplicationPath with a trailing
    ''' "/", plus "_layouts/&lt;ApplicationName&gt;/" in a SharePoint context, e.g. "/sites/hr"
    ''' becomes "/sites/hr/_layouts/&lt;ApplicationName&gt;/". The result is cached in _AppRootPath
    ''' and is recomputed when it is Nothing, or when SharePoint functions are assigned but the
    ''' cached path lacks "_layouts/".
    ''' </summary>
    Public ReadOnly Property AppRootPath() As String
        Get
            If IsNothing(_AppRootPath) OrElse (Not CurrentSharePointFunctions Is Nothing AndAlso Not _AppRootPath.ToLowerInvariant().Contains("_layouts/")) Then
                Try
                    If HttpContext.Current Is Nothing Then
                        _AppRootPath = Nothing
                    Else
                        _AppRootPath = HttpContext.Current.Request.ApplicationPath
                    End If
                Catch
                    _AppRootPath = Nothing
                End Try

                If Not IsNothing(_AppRootPath) Then
                    If Not _AppRootPath.EndsWith("/", StringComparison.InvariantCulture) Then
                        _AppRootPath = _AppRootPath & "/"
                    End If
                End If
                Try
                    If Not CurrentSharePointFunctions Is Nothing AndAlso CurrentSharePointFunctions.IsSPContextPresent Then
                        _AppRootPath = _AppRootPath + "_layouts/" + GetAppSetting(ConfigurationKey.ApplicationName) + "/"
                    End If
                Catch ex As Exception
                    ' If the SharePoint check throws, the plain application path computed so far
                    ' is returned.
                    Return _AppRootPath
                End Try
            ElseIf _AppRootPath IsNot Nothing AndAlso Not CurrentSharePointFunctions Is Nothing AndAlso CurrentSharePointFunctions.IsSPContextPresent() AndAlso Not _AppRootPath.ToLowerInvariant().EndsWith((GetAppSetting(ConfigurationKey.ApplicationName) + "/").ToLowerInvariant()) Then
                ReInitialize()
            End If

            Return _AppRootPath
        End Get
    End Property


    Public Property ADDomainControllers() As String
        Get
            Return _ADDomainControllers
        End Get
        Set(ByVal value As String)
            _ADDomainControllers = value
        End Set
    End Property

    ''' <summary>
    ''' True when CurrentSharePointFunctions was assigned at the first read. The answer is cached as
    ''' text, so assigning it later does not change what this returns.
    ''' </summary>
    Public ReadOnly Property IsSharePointApplication() As Boolean
        Get
            If _IsSharePointApplication = "" Then
                _IsSharePointApplication = Convert.ToString(False)
                Try
                    If Not CurrentSharePointFunctions Is Nothing Then
                        _IsSharePointApplication = Convert.ToString(True)
                    End If
                Catch ex As Exception
                End Try
            End If
            Return Convert.ToBoolean(_IsSharePointApplication)
        End Get
    End Property

    ''' <summary>
    ''' Holds the constructor's parse result, False unless the setting parsed as true; the setter
    ''' changes it for every caller sharing Current.
    ''' </summary>
    Public Property SearchNestedGroups() As Boolean
        Get
            If IsNothing(_SearchNestedGroups) Then
                _SearchNestedGroups = False
            End If

            Return _SearchNestedGroups
        End Get
        Set(ByVal value As Boolean)
            _SearchNestedGroups = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the constructor's parse result, False unless the SecurityDisabled setting parsed as
    ''' true.
    ''' </summary>
    Public Property SecurityDisabled() As Boolean
        Get
            If IsNothing(_SecurityDisabled) Then
                _SecurityDisabled = False
            End If

            Return _SecurityDisabled
        End Get
        Set(ByVal value As Boolean)
            _SecurityDisabled = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the constructor's parse result, False unless the setting parsed as true; the setter
    ''' changes it for every caller sharing Current.
    ''' </summary>
    Public Property SupportConcurrency() As Boolean
        Get
            If IsNothing(_SupportConcurrency) Then
                _SupportConcurrency = False
            End If
            Return _SupportConcurrency
        End Get
        Set(ByVal value As Boolean)
            _SupportConcurrency = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the constructor's parse result, False unless URLParametersEncrypted parsed as true.
    ''' </summary>
    Public Property URLParametersEncrypted() As Boolean
        Get
            If IsNothing(_URLParametersEncrypted) Then
                _URLParametersEncrypted = False
            End If

            Return _URLParametersEncrypted
        End Get
        Set(ByVal value As Boolean)
            _URLParametersEncrypted = value
        End Set
    End Property

    ''' <summary>
    ''' Falls back to "None" when the setting is missing; the constructor passes this value to
    ''' UpdateSecuritySettings.
    ''' </summary>
    Public Property AuthenticationType() As String
        Get
            If IsNothing(_AuthenticationType) Then
                _AuthenticationType = "None"
            End If

            Return _AuthenticationType
        End Get
        Set(ByVal value As String)
            _AuthenticationType = value
        End Set
    End Property

    ''' <summary>
    ''' Falls back to "None". Setting a new value later leaves CurrentRoleManagement as chosen at
    ''' construction, since only the constructor calls UpdateSecuritySettings.
    ''' </summary>
    Public Property RoleManagement() As String
        Get
            If IsNothing(_RoleManagement) Then
                _RoleManagement = "None"
            End If

            Return _RoleManagement
        End Get
        Set(ByVal value As String)
            _RoleManagement = value
        End Set
    End Property

    ''' <summary>
    ''' An empty or missing key is replaced by the ApplicationName setting and stored, so later
    ''' reads return that value directly.
    ''' </summary>
    Public Property CookieEncryptionKey() As String
        Get
            If IsNothing(_CookieEncryptionKey) Or _CookieEncryptionKey = "" Then
                _CookieEncryptionKey = GetAppSetting(ConfigurationKey.ApplicationName)
            End If
            Return _CookieEncryptionKey
        End Get
        Set(ByVal value As String)
            _CookieEncryptionKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same fallback as CookieEncryptionKey: the ApplicationName setting supplies the key
    ''' when none is configured.
    ''' </summary>
    Public Property URLEncryptionKey() As String
        Get
            If IsNothing(_URLEncryptionKey) Or _URLEncryptionKey = "" Then
                _URLEncryptionKey = GetAppSetting(ConfigurationKey.ApplicationName)
            End If
            Return _URLEncryptionKey
        End Get
        Set(ByVal value As String)
            _URLEncryptionKey = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the provider chosen by the constructor: DES unless the setting named another
    ''' Crypto.Providers member.
    ''' </summary>
    Public Property DefaultEncryptionProvider() As BaseClasses.Utils.Crypto.Providers
        Get
            If IsNothing(_DefaultEncryptionProvider) Then
                GetDefaultEncryptionProvider()
            End If
            Return _DefaultEncryptionProvider
        End Get
        Set(ByVal Value As BaseClasses.Utils.Crypto.Providers)
            _DefaultEncryptionProvider = Value
        End Set
    End Property

    ''' <summary>
    ''' A Nothing key, for example after the setter assigned Nothing, makes the getter re-read the
    ''' DefaultEncryptionKey setting.
    ''' </summary>
    Public Property DefaultEncryptionKey() As Byte()
        Get
            If IsNothing(_DefaultEncryptionKey) Then
                GetDefaultEncryptionKey()
            End If
            Return _DefaultEncryptionKey
        End Get
        Set(ByVal Value As Byte())
            _DefaultEncryptionKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Returned as stored text; nothing here interprets it as a boolean.
    ''' </summary>
    Public Property ShowAutoSignInCheckBox() As String
        Get
            Return _ShowAutoSignInCheckBox
        End Get
        Set(ByVal value As String)
            _ShowAutoSignInCheckBox = value
        End Set
    End Property

    Public Property ShowRememberPasswordCheckBox() As String
        Get
            Return _ShowRememberPasswordCheckBox
        End Get
        Set(ByVal value As String)
            _ShowRememberPasswordCheckBox = value
        End Set
    End Property

    Public Property ShowRememberUserCheckBox() As String
        Get
            Return _ShowRememberUserCheckBox
        End Get
        Set(ByVal value As String)
            _ShowRememberUserCheckBox = value
        End Set
    End Property

    ''' <summary>
    ''' A configured relative URL is stored already rooted. When the stored value no longer contains
    ''' AppRootPath (ignoring case), the setting is re-read and rooted again: built with no request,
    ''' "Shared/Home.aspx" stays as it is, and once AppRootPath is "/App/" the next read yields
    ''' "/App/Shared/Home.aspx". Without a setting, the default is "Shared/Default.aspx" under the
    ''' root.
    ''' </summary>
    Public Property DefaultPageUrl() As String
        Get
            If IsNothing(_DefaultPageUrl) Then
                _DefaultPageUrl = AppRootPath & "Shared/Default.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _DefaultPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _DefaultPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.DefaultPageUrl))
                If IsNothing(_DefaultPageUrl) Then
                    _DefaultPageUrl = AppRootPath & "Shared/Default.aspx"
                End If
            End If

            Return _DefaultPageUrl
        End Get
        Set(ByVal value As String)
            _DefaultPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rooting and re-read rule as DefaultPageUrl, with "Security/SignIn.aspx"
    ''' under the root as the default.
    ''' </summary>
    Public Property SignInPageUrl() As String
        Get
            If IsNothing(_SignInPageUrl) Then
                _SignInPageUrl = AppRootPath & "Security/SignIn.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _SignInPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _SignInPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.SignInPageUrl))
                If IsNothing(_SignInPageUrl) Then
                    _SignInPageUrl = AppRootPath & "Security/SignIn.aspx"
                End If
            End If

            Return _SignInPageUrl
        End Get
        Set(ByVal value As String)
            _SignInPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rule, with "Security/ForgotUser.aspx" under the root as the default.
    ''' </summary>
    Public Property ForgotUserPageUrl() As String
        Get
            If IsNothing(_ForgotUserPageUrl) Then
                _ForgotUserPageUrl = AppRootPath & "Security/ForgotUser.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _ForgotUserPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _ForgotUserPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.ForgotUserPageUrl))
                If IsNothing(_ForgotUserPageUrl) Then
                    _ForgotUserPageUrl = AppRootPath & "Security/ForgotUser.aspx"
                End If
            End If

            Return _ForgotUserPageUrl
        End Get
        Set(ByVal value As String)
            _ForgotUserPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rule, with "Security/SendUserInfo.aspx" under the root as the default;
    ''' SendUserInfoEmailUrl builds on this value.
    ''' </summary>
    Public Property SendUserInfoPageUrl() As String
        Get
            If IsNothing(_SendUserInfoPageUrl) Then
                _SendUserInfoPageUrl = AppRootPath & "Security/SendUserInfo.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _SendUserInfoPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _SendUserInfoPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.SendUserInfoPageUrl))
                If IsNothing(_SendUserInfoPageUrl) Then
                    _SendUserInfoPageUrl = AppRootPath & "Security/SendUserInfo.aspx"
                End If
            End If

            Return _SendUserInfoPageUrl
        End Get
        Set(ByVal value As String)
            _SendUserInfoPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Gives SendUserInfoPageUrl relative to the root by cutting everything up to and including
    ''' AppRootPath: "/App/Security/SendUserInfo.aspx" with root "/App/" becomes
    ''' "Security/SendUserInfo.aspx". This search is case-sensitive, unlike the getters' Contains
    ''' checks, and a URL without the root is returned whole.
    ''' </summary>
    Public ReadOnly Property SendUserInfoEmailUrl() As String
        Get
            Dim url As String = SendUserInfoPageUrl
            Dim index As Integer = If(AppRootPath Is Nothing, -1, url.IndexOf(AppRootPath))
            If index >= 0 Then
                Return url.Substring(index + AppRootPath.Length)
            Else
                Return url
            End If
        End Get
    End Property

    ''' <summary>
    ''' Applies the same rooting rule, with "Security/SignOut.aspx" under the root as the default.
    ''' </summary>
    Public Property SignedOutPageUrl() As String
        Get
            If IsNothing(_SignedOutPageUrl) Then
                _SignedOutPageUrl = AppRootPath & "Security/SignOut.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _SignedOutPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _SignedOutPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.SignedOutPageUrl))
                If IsNothing(_SignedOutPageUrl) Then
                    _SignedOutPageUrl = AppRootPath & "Security/SignOut.aspx"
                End If
            End If

            Return _SignedOutPageUrl
        End Get
        Set(ByVal value As String)
            _SignedOutPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rooting rule, with "Shared/Forbidden.aspx" under the root as the default.
    ''' </summary>
    Public Property ForbiddenPageUrl() As String
        Get
            If IsNothing(_ForbiddenPageUrl) Then
                _ForbiddenPageUrl = AppRootPath & "Shared/Forbidden.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _ForbiddenPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _ForbiddenPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.ForbiddenPageUrl))
                If IsNothing(_ForbiddenPageUrl) Then
                    _ForbiddenPageUrl = AppRootPath & "Shared/Forbidden.aspx"
                End If
            End If

            Return _ForbiddenPageUrl
        End Get

        Set(ByVal value As String)
            _ForbiddenPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rooting rule, with "Shared/Show_Error.aspx" under the root as the default;
    ''' MobileErrorPageUrl copies this value when unset.
    ''' </summary>
    Public Property ErrorPageUrl() As String
        Get
            If IsNothing(_ErrorPageUrl) Then
                _ErrorPageUrl = AppRootPath & "Shared/Show_Error.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _ErrorPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _ErrorPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.ErrorPageUrl))
                If IsNothing(_ErrorPageUrl) Then
                    _ErrorPageUrl = AppRootPath & "Shared/Show_Error.aspx"
                End If
            End If

            Return _ErrorPageUrl
        End Get
        Set(ByVal value As String)
            _ErrorPageUrl = value
        End Set
    End Property
    ''' <summary>
    ''' Falls back to DefaultPageUrl rather than to a mobile page, both when unset and when the
    ''' re-read setting is missing.
    ''' </summary>
    Public Property MobileDefaultPageUrl() As String
        Get
            If IsNothing(_MobileDefaultPageUrl) Then
                _MobileDefaultPageUrl = DefaultPageUrl
            ElseIf Not AppRootPath Is Nothing AndAlso Not _MobileDefaultPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _MobileDefaultPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileDefaultPageUrl))
                If IsNothing(_MobileDefaultPageUrl) Then
                    _MobileDefaultPageUrl = DefaultPageUrl
                End If
            End If

            Return _MobileDefaultPageUrl
        End Get
        Set(ByVal value As String)
            _MobileDefaultPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rooting rule, with "Security/SignInMobile.aspx" under the root as the
    ''' default.
    ''' </summary>
    Public Property MobileSignInPageUrl() As String
        Get
            If IsNothing(_MobileSignInPageUrl) Then
                _MobileSignInPageUrl = AppRootPath & "Security/SignInMobile.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _MobileSignInPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _MobileSignInPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileSignInPageUrl))
                If IsNothing(_MobileSignInPageUrl) Then
                    _MobileSignInPageUrl = AppRootPath & "Security/SignInMobile.aspx"
                End If
            End If

            Return _MobileSignInPageUrl
        End Get
        Set(ByVal value As String)
            _MobileSignInPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rooting rule, with "Security/ForgotUserMobile.aspx" under the root as the
    ''' default.
    ''' </summary>
    Public Property MobileForgotUserPageUrl() As String
        Get
            If IsNothing(_MobileForgotUserPageUrl) Then
                _MobileForgotUserPageUrl = AppRootPath & "Security/ForgotUserMobile.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _MobileForgotUserPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _MobileForgotUserPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileForgotUserPageUrl))
                If IsNothing(_MobileForgotUserPageUrl) Then
                    _MobileForgotUserPageUrl = AppRootPath & "Security/ForgotUserMobile.aspx"
                End If
            End If

            Return _MobileForgotUserPageUrl
        End Get
        Set(ByVal value As String)
            _MobileForgotUserPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rooting rule, with "Security/SignOutMobile.aspx" under the root as the
    ''' default.
    ''' </summary>
    Public Property MobileSignedOutPageUrl() As String
        Get
            If IsNothing(_MobileSignedOutPageUrl) Then
                _MobileSignedOutPageUrl = AppRootPath & "Security/SignOutMobile.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _MobileSignedOutPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _MobileSignedOutPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileSignedOutPageUrl))
                If IsNothing(_MobileSignedOutPageUrl) Then
                    _MobileSignedOutPageUrl = AppRootPath & "Security/SignOutMobile.aspx"
                End If
            End If

            Return _MobileSignedOutPageUrl
        End Get
        Set(ByVal value As String)
            _MobileSignedOutPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same rooting rule, with "Shared/ForbiddenMobile.aspx" under the root as the
    ''' default.
    ''' </summary>
    Public Property MobileForbiddenPageUrl() As String
        Get
            If IsNothing(_MobileForbiddenPageUrl) Then
                _MobileForbiddenPageUrl = AppRootPath & "Shared/ForbiddenMobile.aspx"
            ElseIf Not AppRootPath Is Nothing AndAlso Not _MobileForbiddenPageUrl.ToLowerInvariant().Contains(AppRootPath.ToLowerInvariant()) Then
                _MobileForbiddenPageUrl = AppendRootPathIfNecessary(GetAppSetting(ConfigurationKey.MobileForbiddenPageUrl))
                If IsNothing(_MobileForbiddenPageUrl) Then
                    _MobileForbiddenPageUrl = AppRootPath & "Shared/ForbiddenMobile.aspx"
                End If
            End If

            Return _MobileForbiddenPageUrl
        End Get

        Set(ByVal value As String)
            _MobileForbiddenPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other mobile URLs, this one is never re-rooted; when unset it copies ErrorPageUrl
    ''' once and keeps that value.
    ''' </summary>
    Public Property MobileErrorPageUrl() As String
        Get
            If IsNothing(_MobileErrorPageUrl) Then
                _MobileErrorPageUrl = ErrorPageUrl
            End If

            Return _MobileErrorPageUrl
        End Get
        Set(ByVal value As String)
            _MobileErrorPageUrl = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string rather than Nothing when unset and stores it.
    ''' </summary>
    Public Property MobileUserAgents() As String
        Get
            If IsNothing(_MobileUserAgents) Then
                _MobileUserAgents = ""
            End If

            Return _MobileUserAgents
        End Get
        Set(ByVal value As String)
            _MobileUserAgents = value
        End Set
    End Property

    ''' <summary>
    ''' Like the getters below, turns a missing setting into "" and stores it.
    ''' </summary>
    Public Property GoogleKey() As String
        Get
            If IsNothing(_GoogleKey) Then
                _GoogleKey = ""
            End If

            Return _GoogleKey
        End Get
        Set(ByVal value As String)
            _GoogleKey = value
        End Set
    End Property

    Public Property GoogleClientID() As String
        Get
            If IsNothing(_GoogleClientID) Then
                _GoogleClientID = ""
            End If

            Return _GoogleClientID
        End Get
        Set(ByVal value As String)
            _GoogleClientID = value
        End Set
    End Property

    Public Property GoogleSignature() As String
        Get
            If IsNothing(_GoogleSignature) Then
                _GoogleSignature = ""
            End If

            Return _GoogleSignature
        End Get
        Set(ByVal value As String)
            _GoogleSignature = value
        End Set
    End Property

    ''' <summary>
    ''' Latitude, longitude and distance unit are kept as text; nothing here parses them as numbers.
    ''' </summary>
    Public Property DefaultLatitude() As String
        Get
            If IsNothing(_DefaultLatitude) Then
                _DefaultLatitude = ""
            End If

            Return _DefaultLatitude
        End Get
        Set(ByVal value As String)
            _DefaultLatitude = value
        End Set
    End Property

    Public Property DefaultLongitude() As String
        Get
            If IsNothing(_DefaultLongitude) Then
                _DefaultLongitude = ""
            End If

            Return _DefaultLongitude
        End Get
        Set(ByVal value As String)
            _DefaultLongitude = value
        End Set
    End Property

    Public Property DefaultDistanceUnit() As String
        Get
            If IsNothing(_DefaultDistanceUnit) Then
                _DefaultDistanceUnit = ""
            End If

            Return _DefaultDistanceUnit
        End Get
        Set(ByVal value As String)
            _DefaultDistanceUnit = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the text "true" when not configured.
    ''' </summary>
    Public Property LogEvents() As String
        Get
            If IsNothing(_LogEvents) Then
                _LogEvents = "true"
            End If
            Return _LogEvents
        End Get
        Set(ByVal value As String)
            _LogEvents = value
        End Set
    End Property


    ''' <summary>
    ''' Parses the stored text on every read; missing or non-numeric text gives -1, so "30" gives 30
    ''' and "abc" gives -1. The setter stores the integer as text.
    ''' </summary>
    Public Property DbCommandTimeout() As Integer
        Get
            If IsNothing(_DbCommandTimeout) Then
                _DbCommandTimeout = "-1"
            End If

            Dim timeout As Integer
            Try
                timeout = Integer.Parse(_DbCommandTimeout)
            Catch ex As Exception
                timeout = -1
            End Try
            Return timeout
        End Get
        Set(ByVal value As Integer)
            _DbCommandTimeout = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' The constructor adds a trailing "/" to a configured host, but the setter stores its value as
    ''' given.
    ''' </summary>
    Public Property RestfulHost() As String
        Get
            If IsNothing(_RestfulHost) Then
                _RestfulHost = ""
            End If
            Return _RestfulHost
        End Get
        Set(ByVal value As String)
            _RestfulHost = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the constructor's parse result, False unless the RestfulEnabled setting parses as
    ''' true.
    ''' </summary>
    Public Property RestfulEnabled() As Boolean
        Get
            If IsNothing(_RestfulEnabled) Then
                _RestfulEnabled = False
            End If
            Return _RestfulEnabled
        End Get
        Set(ByVal value As Boolean)
            _RestfulEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' A missing key reads as "". The returned value is trimmed while the stored one is not; the
    ''' same holds for RestfulPublicKey.
    ''' </summary>
    Public Property RestfulPrivateKey() As String
        Get
            If IsNothing(_RestfulPrivateKey) Or _RestfulPrivateKey = "" Then
                _RestfulPrivateKey = ""
            End If
            Return _RestfulPrivateKey.Trim()
        End Get
        Set(ByVal value As String)
            _RestfulPrivateKey = value
        End Set
    End Property

    Public Property RestfulPublicKey() As String
        Get
            If IsNothing(_RestfulPublicKey) Or _RestfulPublicKey = "" Then
                _RestfulPublicKey = ""
            End If
            Return _RestfulPublicKey.Trim()
        End Get
        Set(ByVal value As String)
            _RestfulPublicKey = value
        End Set
    End Property

    ''' <summary>
    ''' Not backed by any configuration key; it stays False until set in code.
    ''' </summary>
    Public Property RestfulEnforceHTTPS() As Boolean
        Get
            If IsNothing(_RestfulEnforceHTTPS) Then
                _RestfulEnforceHTTPS = False
            End If
            Return _RestfulEnforceHTTPS
        End Get
        Set(ByVal value As Boolean)
            _RestfulEnforceHTTPS = value
        End Set
    End Property

    ''' <summary>
    ''' Reflects the constructor's parse: enforcement is on only when the setting parses as true, or
    ''' when set in code.
    ''' </summary>
    Public Property RestfulEnforcePublicPrivateKey() As Boolean
        Get
            If IsNothing(_RestfulEnforcePublicPrivateKey) Then
                _RestfulEnforcePublicPrivateKey = True
            End If
            Return _RestfulEnforcePublicPrivateKey
        End Get
        Set(ByVal value As Boolean)
            _RestfulEnforcePublicPrivateKey = value
        End Set
    End Property

    ''' <summary>
    ''' Reflects the constructor's parse: encryption enforcement is on only when the setting parses
    ''' as true, or when set in code.
    ''' </summary>
    Public Property RestfulEnforceEncryption() As Boolean
        Get
            If IsNothing(_RestfulEnforceEncryption) Then
                _RestfulEnforceEncryption = True
            End If
            Return _RestfulEnforceEncryption
        End Get
        Set(ByVal value As Boolean)
            _RestfulEnforceEncryption = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Uses the enum member's name as the appSettings key, so ConfigurationKey.GoogleKey reads the
    ''' key "GoogleKey".
    ''' </summary>
    Public Function GetAppSetting(key As ConfigurationKey) As String
        Return GetAppSetting(key.ToString())
    End Function

    ''' <summary>
    ''' Returns Nothing when the key is absent; the constructor and the getters test for Nothing to
    ''' apply their defaults.
    ''' </summary>
    Public Function GetAppSetting(key As String) As String
        Return ConfigurationManager.AppSettings(key)
    End Function

#End Region

#Region "Connection Strings"

    ''' <summary>
    ''' Builds the user table from the UserIdentityTable setting through BaseTable.CreateInstance. A
    ''' missing setting, a failed creation or a result that is not an IUserTable all give Nothing.
    ''' </summary>
    Public Function GetUserIdentityTable() As BaseClasses.IUserTable
        If Not IsNothing(_UserIdentityTable) Then
            Try
                Dim Table As BaseClasses.IUserTable = Nothing
                Table = CType(BaseClasses.Data.BaseTable.CreateInstance(_UserIdentityTable), BaseClasses.IUserTable)
                Return Table
            Catch
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Parses the named entry into a DatabaseConnection, copies the provider name onto it and
    ''' returns its rebuilt connection string. With no such entry it returns the text from
    ''' RU.GetErrMsg_MissingConnectionString instead, or "" if that call throws, so callers cannot
    ''' detect a missing entry by testing for Nothing.
    ''' </summary>
    Public Function GetConnectionString(connectionName As String) As String
        Dim connectionString As ConnectionStringSettings = WebConfigurationManager.ConnectionStrings(connectionName)

        If Not IsNothing(connectionString) Then
            ' The provider comes from the entry's providerName attribute rather than the
            ' connection string, so it is set after parsing and before the connection is rendered.
            Dim conn As DatabaseConnection = DatabaseConnection.Parse(connectionName, connectionString.ConnectionString)
            conn.ConnectionProvider = connectionString.ProviderName

            Return conn.ToConnectionString()
        Else
            Try
                Return RU.GetErrMsg_MissingConnectionString(connectionName)
            Catch ex As Exception
                Return ""
            End Try
        End If
    End Function

    ''' <summary>
    ''' Performs the same lookup and parse as GetConnectionString but reports the connection type; a
    ''' missing entry gives UNKNOWN.
    ''' </summary>
    Public Function GetConnectionType(connectionName As String) As DatabaseConnection.ConnectionType
        Dim connectionString As ConnectionStringSettings = WebConfigurationManager.ConnectionStrings(connectionName)

        If Not IsNothing(connectionString) Then
            Dim conn As DatabaseConnection = DatabaseConnection.Parse(connectionName, connectionString.ConnectionString)
            conn.ConnectionProvider = connectionString.ProviderName

            Return conn.TypeOfConnection()
        End If

        Return DatabaseConnection.ConnectionType.UNKNOWN
    End Function

    ''' <summary>
    ''' Parses every entry in the connectionStrings collection, including any inherited from
    ''' higher-level configuration, in collection order; returns an empty array when there are none.
    ''' </summary>
    Public Function GetConnections() As DatabaseConnection()
        Dim connections As New List(Of DatabaseConnection)()

        If Not WebConfigurationManager.ConnectionStrings Is Nothing Then
            For Each connectionString As ConnectionStringSettings In WebConfigurationManager.ConnectionStrings
                Dim conn As DatabaseConnection = DatabaseConnection.Parse(connectionString.Name, connectionString.ConnectionString)
                conn.ConnectionProvider = connectionString.ProviderName
                connections.Add(conn)
            Next
        End If

        Return connections.ToArray()
    End Function
    ''' <summary>
    ''' Returns True at once if any provider name contains System.Data.SqlServerCe (ignoring case).
    ''' Otherwise it looks for one connection with a non-empty provider, connection string and
    ''' database name, skipping the LocalSqlServer entry that attaches aspnetdb.mdf on SQL Express.
    ''' AllConnectionsAreEmpty becomes True when such a connection is found, and the function
    ''' returns True only when none was. So the LocalSqlServer entry alone gives True, while an
    ''' added SqlClient entry with database "Sales" gives False.
    ''' </summary>
    Public Function UseSQLCE() As Boolean
        Dim Connections As DatabaseConnection() = GetConnections()
        Dim AllConnectionsAreEmpty As Boolean = False
        For Each conn As DatabaseConnection In Connections
            ' Entries with no provider name are ignored entirely.
            If conn.ConnectionProvider IsNot Nothing Then
                If conn.ConnectionProvider.ToLowerInvariant().Contains("System.Data.SqlServerCe".ToLowerInvariant()) Then
                    Return True
                ElseIf conn.ConnectionName = "LocalSqlServer" AndAlso conn.ConnectionProvider.ToLowerInvariant().Contains("sqlclient") AndAlso conn.DatabaseName.ToLowerInvariant().Contains("sqlexpress") AndAlso conn.ConnectionString.ToLowerInvariant().Contains("aspnetdb.mdf") AndAlso conn.ConnectionString.ToLowerInvariant().Contains("attachdbfilename") Then
                    Continue For
                Else
                    If Not String.IsNullOrEmpty(conn.ConnectionProvider) Then
                        If String.IsNullOrEmpty(conn.ConnectionString) Then
                            Continue For
                        End If
                        If String.IsNullOrEmpty(conn.DatabaseName) Then
                            Continue For
                        End If
                        AllConnectionsAreEmpty = True
                    End If
                End If
            End If
        Next
        If AllConnectionsAreEmpty = False Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Works like GetConnectionType but returns the server type; a missing entry gives UNKNOWN.
    ''' </summary>
    Public Function GetServerType(connectionName As String) As DatabaseConnection.ServerType
        Dim connectionString As ConnectionStringSettings = WebConfigurationManager.ConnectionStrings(connectionName)

        If Not IsNothing(connectionString) Then
            Dim conn As DatabaseConnection = DatabaseConnection.Parse(connectionName, connectionString.ConnectionString)
            conn.ConnectionProvider = connectionString.ProviderName

            Return conn.TypeOfServer
        End If

        Return DatabaseConnection.ServerType.UNKNOWN
    End Function

#End Region

End Class

End Namespace
