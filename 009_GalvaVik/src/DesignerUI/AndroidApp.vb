Imports System.IO

Namespace DesignerUI
    ''' <summary>
    ''' Generates an Android project for the configured app from the Android templates, copies the
    ''' chosen logo and icon images into its drawable folders, creates its signing key with the JDK's
    ''' keytool and builds the signed package with ant (the tools the deployment wizard checks for).
    ''' </summary>
    Public Class AndroidApp
        Inherits NativeMobileApp

        Private Const PROPERTIES_GROUP As String = "GeneralAppOptions/AndroidAppProperties"

        ''' <summary>The settings an Android app needs, as option group under AndroidAppProperties and name.</summary>
        Private Shared ReadOnly RequiredSettings As String(,) = { _
            {"", "AndroidAppName"}, {"", "MessageNoInternet"}, {"", "VersionCode"}, {"", "VersionName"}, _
            {"/AndroidKeyGenerationOptions", "Password"}, {"/AndroidKeyGenerationOptions", "KeyAlias"}, _
            {"/AndroidLogo", "AppLogoMedium"}, {"/AndroidLogo", "AppLogoHighDensity"}, _
            {"/AndroidLogo", "AppLogoExtraHighDensity"}, {"/AndroidLogo", "AppLogoExtraExtraHighDensity"}, _
            {"/AndroidAppIcon", "AppIconMedium"}, {"/AndroidAppIcon", "AppIconHighDensity"}, _
            {"/AndroidAppIcon", "AppIconExtraHighDensity"}, {"/AndroidAppIcon", "AppIconExtraExtraHighDensity"}}

        ''' <summary>Image setting suffixes and the drawable folder of each screen density.</summary>
        Private Shared ReadOnly Densities As String(,) = { _
            {"Medium", "drawable-mdpi"}, {"HighDensity", "drawable-hdpi"}, _
            {"ExtraHighDensity", "drawable-xhdpi"}, {"ExtraExtraHighDensity", "drawable-xxhdpi"}}

        Public Sub New()
            MyBase.New()
            ' The copied images get these names, so the templates' image tokens can be filled
            ' when the project is generated.
            AppLogo = "logo"
            AppIcon = "icon"
        End Sub

        Private ReadOnly Property ProjectFolder() As String
            Get
                Return Path.Combine(AppFolderPath, AppName)
            End Get
        End Property

        Private ReadOnly Property KeyStorePath() As String
            Get
                Return Path.Combine(ProjectFolder, AppName & ".keystore")
            End Get
        End Property

#Region "Property checks"

        ''' <summary>
        ''' Checks the Android properties (the AndroidAppProperties group) of the table the options
        ''' dialog edits. Only properties that are present are checked; the first failure sets errMsg
        ''' and returns False.
        ''' </summary>
        Public Overloads Shared Function CheckProperties(ByVal ptable As Designer.PropertyTable, ByRef errMsg As String) As Boolean
            For Each prop As Designer.PropertySpec In ptable.Properties
                If prop.Name = "AndroidAppProperties" AndAlso TypeOf prop.Value Is Designer.PropertyTable Then
                    Return CheckGroup(DirectCast(prop.Value, Designer.PropertyTable), errMsg)
                End If
            Next
            Return True
        End Function

        Private Shared Function CheckGroup(ByVal ptable As Designer.PropertyTable, ByRef errMsg As String) As Boolean
            For Each prop As Designer.PropertySpec In ptable.Properties
                If TypeOf prop.Value Is Designer.PropertyTable Then
                    If Not CheckGroup(DirectCast(prop.Value, Designer.PropertyTable), errMsg) Then Return False
                ElseIf IsRequired(prop.Name) AndAlso Not CheckValue(prop.Name, If(prop.Value Is Nothing, "", prop.Value.ToString()), errMsg) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>Checks the saved Android settings of the application; a missing one counts as empty.</summary>
        Public Overloads Shared Function CheckProperties(ByRef errMsg As String) As Boolean
            For i As Integer = 0 To RequiredSettings.GetLength(0) - 1
                Dim value As String = Designer.AppInfoSettings.Current.GetOptionString(RequiredSettings(i, 1), PROPERTIES_GROUP & RequiredSettings(i, 0), "", Designer.Cdf.Constants.DeviceSizeEnum.Large)
                If Not CheckValue(RequiredSettings(i, 1), value, errMsg) Then Return False
            Next
            Return True
        End Function

        Private Shared Function IsRequired(ByVal name As String) As Boolean
            For i As Integer = 0 To RequiredSettings.GetLength(0) - 1
                If RequiredSettings(i, 1) = name Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Every value is required. The app name becomes folder, file and project names, so it is
        ''' letters and digits starting with a letter; keytool takes passwords of 6 characters or
        ''' more; the version code is a whole number.
        ''' </summary>
        Private Shared Function CheckValue(ByVal name As String, ByVal value As String, ByRef errMsg As String) As Boolean
            If String.IsNullOrEmpty(value) Then
                errMsg = "Please specify values for all the properties."
            ElseIf name = "AndroidAppName" AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(value, "^[a-zA-Z][0-9a-zA-Z]*$") Then
                errMsg = "Application name cannot contain special characters. It should start with an alphabet and contain only alphabets and digits."
            ElseIf name = "Password" AndAlso value.Length < 6 Then
                errMsg = "The key password must be at least 6 characters long."
            ElseIf name = "VersionCode" AndAlso Not Integer.TryParse(value, Nothing) Then
                errMsg = "The version code must be a whole number."
            Else
                Return True
            End If
            Return False
        End Function

#End Region

#Region "Main Methods"

        ''' <summary>
        ''' Copies the Android templates to AppFolderPath\AppName, replacing an earlier copy, and
        ''' fills their tokens. Failures are reported through ErrorMessages.
        ''' </summary>
        Public Overrides Sub GenerateApp()
            Try
                If Directory.Exists(ProjectFolder) Then Directory.Delete(ProjectFolder, True)
                Designer.SharedUtils.DirectoryCopy(Designer.CommonUtils.GetAndroidAppTemplatesPath(), ProjectFolder, True)
                For Each filePath As String In Directory.GetFiles(ProjectFolder, "*", SearchOption.AllDirectories)
                    If Not filePath.EndsWith(".png", StringComparison.OrdinalIgnoreCase) Then ReplacePlaceholders(filePath, True)
                Next
            Catch ex As Exception
                ErrorMessages = vbCrLf & "Cannot generate an application in " & ProjectFolder & ". " & ex.Message
            End Try
        End Sub

        ''' <summary>Also fills the signing tokens, which the base class leaves alone.</summary>
        Protected Overrides Sub ReplacePlaceholders(ByVal filePath As String, Optional ByVal replaceImages As Boolean = False)
            MyBase.ReplacePlaceholders(filePath, replaceImages)
            If Not File.Exists(filePath) Then Return
            Dim buffer As New System.Text.StringBuilder(Designer.CommonUtils.ReadTextFile(filePath))
            buffer.Replace(KEY_STORE_LOCATION, KeyStorePath.Replace("\", "\\"))
            buffer.Replace(KEY_STORE_PASSWORD, Password)
            buffer.Replace(KEY_ALIAS, KeyAlias)
            buffer.Replace(APP_PATH, ProjectFolder.Replace("\", "\\"))
            buffer.Replace(APPLICATION_URL, AppURL)
            WriteTextFile(filePath, buffer.ToString(), False, True, "UTF8")
        End Sub

        Public Overrides Sub CopyLogo()
            CopyImages(appLogoHT, "AppLogo", AppLogo)
        End Sub

        Public Overrides Sub CopyIcon()
            CopyImages(appIconHT, "AppIcon", AppIcon)
        End Sub

        ''' <summary>Android has no spotlight icons; its launcher icon is copied by CopyIcon.</summary>
        Public Overrides Sub CopySpotlightIcon()
        End Sub

        ''' <summary>
        ''' Copies each density's image (settings keyPrefix & density) to res\drawable-*\name.png. A
        ''' path starting with "../" is taken from the application folder.
        ''' </summary>
        Private Sub CopyImages(ByVal images As Hashtable, ByVal keyPrefix As String, ByVal name As String)
            For i As Integer = 0 To Densities.GetLength(0) - 1
                Dim imagePath As String = CStr(images(keyPrefix & Densities(i, 0)))
                If String.IsNullOrEmpty(imagePath) Then Continue For
                If imagePath.Trim().StartsWith("../") Then
                    imagePath = Path.Combine(Designer.SharedUtils.GetApplicationDirectory(), imagePath.Trim().Substring(3).Replace("/", "\"))
                End If
                Try
                    Dim folder As String = Path.Combine(ProjectFolder, "res\" & Densities(i, 1))
                    Directory.CreateDirectory(folder)
                    File.Copy(imagePath, Path.Combine(folder, name & ".png"), True)
                Catch ex As Exception
                    ErrorMessages = vbCrLf & "Could not copy an image at " & imagePath & ". Make sure that image paths specified in the Configure step are valid."
                End Try
            Next
        End Sub

        ''' <summary>Creates the signing key store with keytool, unless the project already has one.</summary>
        Public Overrides Sub GenerateKeys()
            If File.Exists(KeyStorePath) Then Return
            ' The certificate names the settings give; the app name when they give none.
            Dim names As New List(Of String)
            For Each part As String In New String() {"CN=" & CommonName, "OU=" & OrganizationUnit, "O=" & OrganizationName, "L=" & LocalityName, "ST=" & StateName, "C=" & CountryCode}
                If Not part.EndsWith("=") Then names.Add(part)
            Next
            If names.Count = 0 Then names.Add("CN=" & AppName)
            Dim dname As String = String.Join(", ", names.ToArray())
            RunTool("keytool", String.Format("-genkeypair -keystore ""{0}"" -alias ""{1}"" -keyalg RSA -keysize 2048 -validity {2} -storepass ""{3}"" -keypass ""{3}"" -dname ""{4}""", _
                KeyStorePath, KeyAlias, KeyValidity, Password, dname))
        End Sub

        ''' <summary>Creates the key, then builds the signed release package with ant in the project folder.</summary>
        Public Overrides Function Build() As Boolean
            GenerateKeys()
            If Not String.IsNullOrEmpty(ErrorMessages) Then Return False
            Return RunTool("cmd.exe", "/c ant release")
        End Function

        ''' <summary>Runs a tool in the project folder; a failure puts its error output in ErrorMessages.</summary>
        Private Function RunTool(ByVal fileName As String, ByVal arguments As String) As Boolean
            Try
                Dim info As New ProcessStartInfo(fileName, arguments)
                info.WorkingDirectory = ProjectFolder
                info.UseShellExecute = False
                info.CreateNoWindow = True
                info.RedirectStandardOutput = True
                info.RedirectStandardError = True
                Using proc As Process = Process.Start(info)
                    Dim output As String = proc.StandardOutput.ReadToEnd()
                    Dim errors As String = proc.StandardError.ReadToEnd()
                    proc.WaitForExit()
                    If proc.ExitCode = 0 Then Return True
                    ErrorMessages = vbCrLf & fileName & " failed. " & If(errors.Trim() <> "", errors, output)
                End Using
            Catch ex As Exception
                ErrorMessages = vbCrLf & fileName & " could not be run. " & ex.Message
            End Try
            Return False
        End Function

        ''' <summary>Deletes the generated project folder; True when it is gone.</summary>
        Public Overrides Function DeleteGeneratedApp() As Boolean
            Try
                If Directory.Exists(ProjectFolder) Then Directory.Delete(ProjectFolder, True)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

    End Class
End Namespace
