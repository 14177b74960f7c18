' Holds the settings for generating a native mobile app from template files, plus the shared
' helpers that subclasses use to fill in and write those templates. The brace-delimited constants
' are tokens searched for in template text. ReplacePlaceholders reads a file, swaps tokens for the
' current property values and writes it back through WriteTextFile, which retries while the file
' cannot be written. Key-signing properties such as Password and KeyAlias fall back to the stored
' application options when no value has been set. Subclasses supply the generation, image copying,
' key creation, build and delete steps.
Imports GalvaVik.Designer
Imports System.IO
Imports System.Text

Namespace DesignerUI

    Public MustInherit Class NativeMobileApp

        ''' <summary>
        ''' Each constant is the literal token, braces included, that a template file contains;
        ''' StringBuilder.Replace matches it exactly and case-sensitively.
        ''' </summary>
        Public Const TEMPLATE_DEFAULT_NAMESPACE As String = "{ProjectNamespace}"
        Public Const TEMPLATE_DEFAULT_PROJECT As String = "{ProjectTemplate}"
        Public Const MOBILE_URL As String = "{MobileURL}"
        Public Const APPLICATION_URL As String = "{ApplicationURL}"
        Public Const BACKGROUND_COLOR As String = "{BackgroundColor}"
        Public Const APPICON_FILENAME As String = "{AppIcon}"
        Public Const APP_LOGO As String = "{AppLogo}"
        Public Const VERSION_CODE As String = "{VersionCode}"
        Public Const VERSION_NAME As String = "{VersionName}"
        Public Const TARGET_SDK_VERSION As String = "{TargetSDKVersion}"
        Public Const iOS_VERSION_NAME As String = "{iOSVersionName}"
        Public Const NO_INTERNET_MESSAGE As String = "{NoInternetMessage}"
        Public Const ANDOID_SDK_LOCATION As String = "{AndroidSDKDirectory}"
        Public Const KEY_STORE_LOCATION As String = "{KeyStoreLocation}"
        Public Const KEY_STORE_PASSWORD As String = "{KeyStorePassword}"
        Public Const KEY_ALIAS As String = "{KeyAlias}"
        Public Const COMMON_NAME As String = "{CommonName}"
        Public Const ORG_UNIT As String = "{OrgUnit}"
        Public Const ORG_NAME As String = "{OrgName}"
        Public Const LOCALITY_NAME As String = "{LocalityName}"
        Public Const STATE_NAME As String = "{StateName}"
        Public Const COUNTRY_CODE As String = "{CountryCode}"
        Public Const APP_PATH As String = "{AppPath}"
        Public Const KEY_VALIDITY As String = "{KeyValidity}"

        Private _errorMessages As String = ""
        Private _appFolderPath As String = ""
        Private _appName As String = ""
        Private _appURL As String = ""
        Private _appIcon As String = ""
        Private _appLogo As String = ""
        Private _messageNoInternet As String = ""
        ''' <summary>
        ''' Location is treated as required unless a caller turns it off.
        ''' </summary>
        Private _requiresUserLocation As Boolean = True
        Private _versionName As String = ""
        ''' <summary>
        ''' Integer fields default to 0, so an unset VersionCode or TargetSDKVersion is written into
        ''' templates as 0.
        ''' </summary>
        Private _versionCode As Integer
        Private _targetSDKVersion As Integer
        Private _backgroundColor As String = ""
        Private _password As String = ""
        Private _keyValidity As Integer
        Private _keyAlias As String = ""

        Private _commonName As String
        Private _organizationUnit As String
        Private _organizationName As String
        Private _localityName As String
        Private _stateName As String
        Private _countryCode As String
        Private _androidSDKLoc As String = ""

        Public appLogoHT As Hashtable
        Public appIconHT As Hashtable
        Public appSpotlightIconHT As Hashtable

        Public Property ErrorMessages As String
            Get
                Return _errorMessages
            End Get
            Set(value As String)
                _errorMessages = value
            End Set
        End Property

        Public Property AppFolderPath As String
            Get
                Return _appFolderPath
            End Get
            Set(value As String)
                _appFolderPath = value
            End Set
        End Property


        Public Property AppName As String
            Get
                Return _appName
            End Get
            Set(value As String)
                _appName = value
            End Set
        End Property

        Public Property AppURL As String
            Get
                Return _appURL
            End Get
            Set(value As String)
                _appURL = value
            End Set
        End Property

        Public Property AppIcon As String
            Get
                Return _appIcon
            End Get
            Set(value As String)
                _appIcon = value
            End Set
        End Property

        Public Property AppLogo As String
            Get
                Return _appLogo
            End Get
            Set(value As String)
                _appLogo = value
            End Set
        End Property


        Public Property MessageNoInternet As String
            Get
                Return _messageNoInternet
            End Get
            Set(value As String)
                _messageNoInternet = value
            End Set
        End Property

        Public Property RequiresUserLocation As Boolean
            Get
                Return _requiresUserLocation
            End Get
            Set(value As Boolean)
                _requiresUserLocation = value
            End Set
        End Property

        Public Property VersionName As String
            Get
                Return _versionName
            End Get
            Set(value As String)
                _versionName = value
            End Set
        End Property

        Public Property VersionCode As Integer
            Get
                Return _versionCode
            End Get
            Set(value As Integer)
                _versionCode = value
            End Set
        End Property

        Public Property TargetSDKVersion As Integer
            Get
                Return _targetSDKVersion
            End Get
            Set(value As Integer)
                _targetSDKVersion = value
            End Set
        End Property


        Public Property BackgroundColor As String
            Get
                Return _backgroundColor
            End Get
            Set(value As String)
                _backgroundColor = value
            End Set
        End Property

        Public Property Password As String
            Get
                ' Loaded lazily: when the field holds Nothing or empty text, the value is read
                ' from the Android key generation options for the large device size and cached. If
                ' that option is also empty, the next read queries the settings again. Setting
                ' empty text therefore does not clear the value; it makes the next read reload it.
                If String.IsNullOrEmpty(_password) Then
                    _password = AppInfoSettings.Current.GetOptionString("Password", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return _password
            End Get

            Set(value As String)
                _password = value
            End Set
        End Property

        Public Property KeyValidity As Integer
            Get
                Return _keyValidity
            End Get
            Set(value As Integer)
                _keyValidity = value
            End Set
        End Property

        Public Property KeyAlias As String
            Get
                ' Same lazy load as Password, keyed by the KeyAlias option.
                If String.IsNullOrEmpty(_keyAlias) Then
                    _keyAlias = AppInfoSettings.Current.GetOptionString("KeyAlias", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return _keyAlias
            End Get
            Set(value As String)
                _keyAlias = value
            End Set
        End Property

        ''' <summary>
        ''' This and the certificate subject fields below follow the same lazy load, each from its
        ''' own option name.
        ''' </summary>
        Friend Property CommonName As String
            Get
                If String.IsNullOrEmpty(_commonName) Then
                    _commonName = AppInfoSettings.Current.GetOptionString("CommonName", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return _commonName
            End Get
            Set(value As String)
                _commonName = value
            End Set
        End Property

        Friend Property OrganizationUnit As String
            Get
                If String.IsNullOrEmpty(_organizationUnit) Then
                    _organizationUnit = AppInfoSettings.Current.GetOptionString("OrganizationUnit", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return _organizationUnit
            End Get
            Set(value As String)
                _organizationUnit = value
            End Set
        End Property

        Friend Property OrganizationName As String
            Get
                If String.IsNullOrEmpty(_organizationName) Then
                    _organizationName = AppInfoSettings.Current.GetOptionString("OrganizationName", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return _organizationName
            End Get
            Set(value As String)
                _organizationName = value
            End Set
        End Property

        Friend Property LocalityName As String
            Get
                If String.IsNullOrEmpty(_localityName) Then
                    _localityName = AppInfoSettings.Current.GetOptionString("LocalityName", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return _localityName
            End Get
            Set(value As String)
                _localityName = value
            End Set
        End Property

        Friend Property StateName As String
            Get
                If String.IsNullOrEmpty(_stateName) Then
                    _stateName = AppInfoSettings.Current.GetOptionString("StateName", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return _stateName
            End Get
            Set(value As String)
                _stateName = value
            End Set
        End Property

        Friend Property CountryCode As String
            Get
                If String.IsNullOrEmpty(_countryCode) Then
                    _countryCode = AppInfoSettings.Current.GetOptionString("CountryCode", "GeneralAppOptions/AndroidAppProperties/AndroidKeyGenerationOptions", "", Cdf.Constants.DeviceSizeEnum.Large)
                End If
                Return _countryCode
            End Get
            Set(value As String)
                _countryCode = value
            End Set
        End Property

        Public Property AndroidSDKLoc As String
            Get
                Return _androidSDKLoc
            End Get
            Set(value As String)
                _androidSDKLoc = value
            End Set
        End Property

        ''' <summary>
        ''' Steps each platform implements; Build and DeleteGeneratedApp report their outcome as a
        ''' Boolean, and the other steps return nothing.
        ''' </summary>
        Public MustOverride Sub GenerateApp()
        Public MustOverride Sub CopyLogo()
        Public MustOverride Sub CopyIcon()
        Public MustOverride Sub CopySpotlightIcon()
        Public MustOverride Sub GenerateKeys()
        Public MustOverride Function Build() As Boolean
        Public MustOverride Function DeleteGeneratedApp() As Boolean

        ''' <summary>
        ''' Rewrites one template file in place. A missing file is skipped silently, so callers may
        ''' pass paths that a given template lacks.
        ''' </summary>
        Protected Overridable Sub ReplacePlaceholders(filePath As String, Optional ByVal replaceImages As Boolean = False)
            Dim importFile As String
            Dim sb As StringBuilder

            If Not File.Exists(filePath) Then Return

            ' The whole file is read into a StringBuilder so every token can be replaced in memory
            ' before a single write.
            importFile = CommonUtils.ReadTextFile(filePath)
            sb = New StringBuilder(importFile)

            ' The namespace token becomes a reverse-domain package name; for example, an
            ' application namespace of MyApp gives com.MyApp.
            sb.Replace(NativeMobileApp.TEMPLATE_DEFAULT_NAMESPACE, "com." + ApplicationFunctions.GetApplicationNamespace)
            sb.Replace(NativeMobileApp.TEMPLATE_DEFAULT_PROJECT, AppName)
            sb.Replace(NativeMobileApp.MOBILE_URL, AppURL)
            sb.Replace(NativeMobileApp.BACKGROUND_COLOR, BackgroundColor)
            ' Numbers are written with CStr, so a VersionCode of 12 becomes the text 12.
            sb.Replace(NativeMobileApp.VERSION_CODE, CStr(VersionCode))
            sb.Replace(NativeMobileApp.VERSION_NAME, VersionName)
            sb.Replace(NativeMobileApp.TARGET_SDK_VERSION, CStr(TargetSDKVersion))
            sb.Replace(NativeMobileApp.NO_INTERNET_MESSAGE, MessageNoInternet)
            ' Forward slashes are first turned into backslashes, then every backslash is doubled,
            ' so C:/sdk\tools becomes C:\\sdk\\tools. The order matters: doubling first would
            ' leave the converted slashes single.
            sb.Replace(NativeMobileApp.ANDOID_SDK_LOCATION, AndroidSDKLoc.Replace("/", "\").Replace("\", "\\"))

            ' Image tokens are replaced only on request; otherwise they stay in the file as
            ' literal tokens.
            If (replaceImages = True) Then
                sb.Replace(NativeMobileApp.APPICON_FILENAME, AppIcon)
                sb.Replace(NativeMobileApp.APP_LOGO, AppLogo)
            End If

            ' The file is written back whole, with no append, and with canOverride set, which
            ' clears a read-only flag first.
            WriteTextFile(filePath, sb.ToString(), False, True, "UTF8")

        End Sub

        ''' <summary>
        ''' Writes text to a file, creating its folder first, and retries on failure. Output is
        ''' UTF-8 without a byte order mark.
        ''' </summary>
        Protected Sub WriteTextFile(ByVal filename As String, ByVal text As String, _
                            Optional ByVal append As Boolean = False, Optional ByVal canOverride As Boolean = True, Optional ByVal encodingString As String = "UTF8")

            Dim path As String = Left(filename, InStrRev(filename, "\"))

            ' CreateDirectory builds every missing parent folder, so a deep path can be written to
            ' a fresh location.
            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If

            Dim success As Boolean = False
            Dim writer As StreamWriter = Nothing
            Dim maxRetries As Integer = 0

            ' try writing... it may fail the first time due to a lock held by another process
            While Not success
                Try
                    If canOverride Then
                        ' With canOverride, the read-only attribute is removed so StreamWriter can
                        ' open the file.
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
                    Else
                        Dim fileAttr As FileAttributes = System.IO.File.GetAttributes(filename)
                        ' Without canOverride, a read-only file is left untouched, and the method
                        ' returns without writing or raising an error.
                        If ((fileAttr And FileAttributes.ReadOnly) > 0) Then
                            ' we can't override the file, so just exit
                            Exit Sub
                        End If
                    End If
                    Dim enc As New System.Text.UTF8Encoding(False)
                    ' The append flag goes straight to StreamWriter: True adds to the end of the
                    ' file, and False replaces its whole content.
                    writer = New StreamWriter(filename, append, enc)
                    writer.Write(text)
                    writer.Flush()
                    ' Flush and Close complete before success is set, so a failure while closing
                    ' also leads to a retry.
                    writer.Close()
                    success = True
                Catch ex As System.Exception
                    ' maxRetries counts failed attempts: the first try plus ten retries, with a
                    ' one-second pause after each failure. The eleventh failure is rethrown after
                    ' about ten seconds of waiting.
                    If (maxRetries >= 10) Then
                        Throw ex
                    End If

                    Try
                        ' The half-opened writer is closed so its handle does not block the next
                        ' attempt; errors from that close are ignored.
                        If Not IsNothing(writer) Then writer.Close()
                    Catch
                    End Try

                    Threading.Thread.Sleep(1000)
                    maxRetries += 1
                End Try
            End While

            Try
                ' Runs only after a successful write; a failure here is swallowed so the finished
                ' write still counts as success.
                CacheUtilsCommon.RemoveFile(filename)
            Catch ex As Exception
                ' eat exception; we tried our best
            End Try

        End Sub
    End Class
End Namespace
