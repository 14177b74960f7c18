' Generates an Xcode project folder for an iOS app from template files on disk, and checks that
' the iOS settings it needs are filled in. GenerateApp deletes and recreates AppFolderPath, copies
' project and source templates under names built from AppName, then runs ReplacePlaceholders on
' them to insert the app name, URL, version and offline message. CopyIcon, CopySpotlightIcon and
' CopyLogo read image paths from inherited tables and copy each image through CopyImage to a fixed
' file name in AppFolderPath\AppName, which is the folder GenerateApp creates. Failures are
' reported by assigning text to the inherited ErrorMessages rather than by throwing, except for
' the template copies in GenerateApp. The two CheckProperties overloads apply the same
' required-value and name-pattern checks, one to a designer property table and one to the saved
' application settings.
#Region " Imports "

Imports System.IO

Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.XmlUtils

Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.Utils.FileUtils

#End Region

Namespace DesignerUI
    ''' <summary>
    ''' iOS form of NativeMobileApp: supplies the generation, image-copy and placeholder steps,
    ''' working on inherited state such as AppFolderPath, AppName, the image tables and the
    ''' replacement values.
    ''' </summary>
    Public Class iOSApp
        Inherits NativeMobileApp

        ''' <summary>
        ''' Adds no iOS-specific setup; all state comes from NativeMobileApp.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

#Region "Main Methods"

        ''' <summary>
        ''' Deletes the whole generated folder and returns True on success or False when the delete
        ''' throws. When AppFolderPath is Nothing or empty, the If body is skipped and the function
        ''' ends without a Return, so VB yields the Boolean default False.
        ''' </summary>
        Public Overrides Function DeleteGeneratedApp() As Boolean
            If Not String.IsNullOrEmpty(AppFolderPath) Then
                Try
                    ' Any exception from the delete becomes False, so the caller learns only that
                    ' the delete failed, not why.
                    FileUtils.DeleteDirectory(AppFolderPath, True, True)
                Catch ex As Exception
                    ' Could not delete folder
                    Return False
                End Try
                Return True
            End If
        End Function

        ''' <summary>
        ''' Validates the values entered in a designer property table. Only the nested
        ''' "iOSAppProperties" table is inspected. Within it, each known property name gets its
        ''' check, and the icon and launch-image tables are checked the same way one level deeper. A
        ''' property missing from the table is not checked at all, so this only rejects values that
        ''' are present but empty or badly formed. The first failure sets errMsg and returns False;
        ''' on success errMsg is left untouched and True is returned.
        ''' </summary>
        Public Overloads Shared Function CheckProperties(ByVal ptable As Designer.PropertyTable, ByRef errMsg As String) As Boolean

            Dim prop As Designer.PropertySpec
            ' Every top-level entry is scanned, so duplicate "iOSAppProperties" entries are each
            ' validated; an entry whose value is not a PropertyTable is skipped silently.
            For Each prop In ptable.Properties
                If prop.Name = "iOSAppProperties" Then
                    If TypeOf prop.Value Is Designer.PropertyTable Then
                        Dim vptable As Designer.PropertyTable
                        vptable = DirectCast(prop.Value, Designer.PropertyTable)
                        Dim vprop As Designer.PropertySpec
                        For Each vprop In vptable.Properties
                            If vprop.Name = "iOSAppName" Then
                                ' Empty means "" after ToString. A value of only spaces passes
                                ' this check but then fails the name pattern below.
                                If String.IsNullOrEmpty(vprop.Value.ToString()) Then
                                    errMsg = "Please specify values for all the properties."
                                    Return False
                                End If

                                ' The pattern needs one leading letter followed by 5 to 19 letters
                                ' or digits, so 6 to 20 characters in total, with no spaces,
                                ' underscores or punctuation. For example, "MyApp1" passes;
                                ' "Abc12" fails for being 5 characters; "1App23" fails for
                                ' starting with a digit; "My_App" fails on the underscore. The
                                ' same name later becomes folder and file names in GenerateApp.
                                Dim CheckAppName As New System.Text.RegularExpressions.Regex("^[a-zA-Z][0-9a-zA-Z]{5,19}$")
                                If Not (CheckAppName.IsMatch(vprop.Value.ToString())) Then
                                    errMsg = "Application name cannot contain special characters. It should start with an alphabet and can contain 6 to 20 characters."
                                    Return False
                                End If

                            End If
                            ' MessageNoInternet is required here, while the settings-based
                            ' overload below does not check it.
                            If vprop.Name = "MessageNoInternet" Then
                                If String.IsNullOrEmpty(vprop.Value.ToString()) Then
                                    errMsg = "Please specify values for all the properties."
                                    Return False
                                End If
                            End If
                            If vprop.Name = "UserLocation" Then
                                If String.IsNullOrEmpty(vprop.Value.ToString()) Then
                                    errMsg = "Please specify values for all the properties."
                                    Return False
                                End If
                            End If
                            If vprop.Name = "VersionName" Then
                                If String.IsNullOrEmpty(vprop.Value.ToString()) Then
                                    errMsg = "Please specify values for all the properties."
                                    Return False
                                End If
                            End If

                            ' Each image group is a further PropertyTable keyed by image size;
                            ' these six spotlight keys are the same ones CopySpotlightIcon looks
                            ' up in its table.
                            If vprop.Name = "iOSSpotlightIcons" Then
                                If TypeOf vprop.Value Is Designer.PropertyTable Then
                                    Dim wptable As Designer.PropertyTable
                                    wptable = DirectCast(vprop.Value, Designer.PropertyTable)
                                    Dim wprop As Designer.PropertySpec
                                    For Each wprop In wptable.Properties
                                        If wprop.Name = "SpotlightIcon100x100" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "SpotlightIcon29x29" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "SpotlightIcon40x40" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "SpotlightIcon50x50" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "SpotlightIcon58x58" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "SpotlightIcon80x80" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                    Next
                                End If
                            End If

                            ' These seven launch-image keys match the ones CopyLogo copies to the
                            ' Default*.png names.
                            If vprop.Name = "iOSLaunchImage" Then
                                If TypeOf vprop.Value Is Designer.PropertyTable Then
                                    Dim wptable As Designer.PropertyTable
                                    wptable = DirectCast(vprop.Value, Designer.PropertyTable)
                                    Dim wprop As Designer.PropertySpec
                                    For Each wprop In wptable.Properties
                                        If wprop.Name = "LaunchImage1024x768" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "LaunchImage1536x2048" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "LaunchImage2048x1536" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "LaunchImage320x480" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "LaunchImage640x1136" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "LaunchImage640x960" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "LaunchImage768x1024" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                    Next
                                End If
                            End If

                            ' These seven app-icon keys match the ones CopyIcon copies to the
                            ' Icon*.png names.
                            If vprop.Name = "iOSAppIcon" Then
                                If TypeOf vprop.Value Is Designer.PropertyTable Then
                                    Dim wptable As Designer.PropertyTable
                                    wptable = DirectCast(vprop.Value, Designer.PropertyTable)
                                    Dim wprop As Designer.PropertySpec
                                    For Each wprop In wptable.Properties
                                        If wprop.Name = "AppIcon114x114" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "AppIcon120x120" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "AppIcon144x144" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "AppIcon152x152" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "AppIcon57x57" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "AppIcon72x72" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                        If wprop.Name = "AppIcon76x76" Then
                                            If String.IsNullOrEmpty(wprop.Value.ToString()) Then
                                                errMsg = "Please specify values for all the properties."
                                                Return False
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' Reached when no checked value was empty or badly named, including when the table has
            ' no iOSAppProperties entry at all.
            Return True
        End Function

        ''' <summary>
        ''' Same checks as the table-based overload, but run against the saved application settings
        ''' through AppInfoSettings.Current, reading each value by name under an option path for the
        ''' Large device size. Each required name is looked up explicitly, so a setting that was
        ''' never saved is caught if GetOptionString returns an empty string for it, whereas the
        ''' table overload skips missing entries. Checks run in a fixed order and stop at the first
        ''' failure, which sets errMsg.
        ''' </summary>
        Public Overloads Shared Function CheckProperties(ByRef errMsg As String) As Boolean

            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("iOSAppName", "GeneralAppOptions/iOSAppProperties", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If

            ' The name is fetched a second time for the pattern test, which is the same 6-to-20
            ' letters-and-digits rule used by the table overload.
            Dim CheckAppName As New System.Text.RegularExpressions.Regex("^[a-zA-Z][0-9a-zA-Z]{5,19}$")
            If Not (CheckAppName.IsMatch(Designer.AppInfoSettings.Current.GetOptionString("iOSAppName", "GeneralAppOptions/iOSAppProperties", "", Constants.DeviceSizeEnum.Large))) Then
                errMsg = "Application name cannot contain special characters. It should start with an alphabet and can contain 6 to 20 characters."
                Return False
            End If
            ' VersionName and UserLocation are required here as in the table overload;
            ' MessageNoInternet is not looked up by this overload.
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("VersionName", "GeneralAppOptions/iOSAppProperties", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("UserLocation", "GeneralAppOptions/iOSAppProperties", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If

            ' Image settings are read from one sub-path per image group under the iOS properties
            ' path: iOSSpotlightIcons, iOSLaunchImage and iOSAppIcon.
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("SpotlightIcon100x100", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("SpotlightIcon29x29", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("SpotlightIcon40x40", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("SpotlightIcon50x50", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("SpotlightIcon58x58", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("SpotlightIcon80x80", "GeneralAppOptions/iOSAppProperties/iOSSpotlightIcons", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If

            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("LaunchImage1024x768", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("LaunchImage1536x2048", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("LaunchImage2048x1536", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("LaunchImage320x480", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("LaunchImage640x1136", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("LaunchImage640x960", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("LaunchImage768x1024", "GeneralAppOptions/iOSAppProperties/iOSLaunchImage", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If

            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("AppIcon114x114", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("AppIcon120x120", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("AppIcon144x144", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("AppIcon152x152", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("AppIcon57x57", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("AppIcon72x72", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If
            If String.IsNullOrEmpty(Designer.AppInfoSettings.Current.GetOptionString("AppIcon76x76", "GeneralAppOptions/iOSAppProperties/iOSAppIcon", "", Constants.DeviceSizeEnum.Large)) Then
                errMsg = "Please specify values for all the properties."
                Return False
            End If

            Return True
        End Function

#End Region

#Region " Copy Methods "

        ''' <summary>
        ''' No build step is run for iOS output; the method always returns False, and the output is
        ''' the project folder produced by GenerateApp.
        ''' </summary>
        Public Overrides Function Build() As Boolean
            'Not required for iOS applications
            Return False
        End Function

        Public Overrides Sub CopyIcon()
            Dim strImgPath As String = ""
            ' This is the folder GenerateApp creates as AppFolderPath\AppName; it must exist
            ' before this runs, or each copy fails inside CopyImage.
            Dim appFolderTarget As String = AppFolderPath & "\" & AppName

            Try
                If appIconHT.ContainsKey("AppIcon114x114") Then
                    strImgPath = CType(appIconHT("AppIcon114x114"), String)
                    ' Takes the file name without its extension from a forward-slash path. For
                    ' "../images/logo.png" the last dot is at 14 and the last slash at 9, so
                    ' length is 14 - 1 - 10 = 3 and Substring(10, 4) gives "logo". If the last dot
                    ' comes before the last slash, length is negative, Substring throws, and the
                    ' outer Catch ends the method with the remaining icons uncopied.
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    ' CopyImage catches its own copy errors, so a missing source image records a
                    ' message and the checks continue with the next key.
                    CopyImage(strImgPath, appFolderTarget & "\Icon@2x.png")
                End If
                If appIconHT.ContainsKey("AppIcon120x120") Then
                    strImgPath = CType(appIconHT("AppIcon120x120"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-60@2x.png")
                End If
                If appIconHT.ContainsKey("AppIcon144x144") Then
                    strImgPath = CType(appIconHT("AppIcon144x144"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-72@2x.png")
                End If
                If appIconHT.ContainsKey("AppIcon152x152") Then
                    strImgPath = CType(appIconHT("AppIcon152x152"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-76@2x.png")
                End If
                If appIconHT.ContainsKey("AppIcon57x57") Then
                    strImgPath = CType(appIconHT("AppIcon57x57"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon.png")
                End If

                If appIconHT.ContainsKey("AppIcon72x72") Then
                    strImgPath = CType(appIconHT("AppIcon72x72"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-72.png")
                End If
                If appIconHT.ContainsKey("AppIcon76x76") Then
                    strImgPath = CType(appIconHT("AppIcon76x76"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-76.png")
                End If
            Catch ex As Exception
                ' Reached only for errors outside CopyImage, such as the name extraction above;
                ' icons after the failing one are not copied.
                ErrorMessages = vbCrLf & "Unable to copy logo images. Make sure that image paths specified in the Configure step are valid."
            End Try
        End Sub

        Public Overrides Sub CopySpotlightIcon()
            Dim strImgPath As String = ""
            Dim appFolderTarget As String = AppFolderPath & "\" & AppName

            Try
                If appSpotlightIconHT.ContainsKey("SpotlightIcon29x29") Then
                    strImgPath = CType(appSpotlightIconHT("SpotlightIcon29x29"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-Small.png")
                End If
                If appSpotlightIconHT.ContainsKey("SpotlightIcon58x58") Then
                    strImgPath = CType(appSpotlightIconHT("SpotlightIcon58x58"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-Small@2x.png")
                End If
                If appSpotlightIconHT.ContainsKey("SpotlightIcon80x80") Then
                    strImgPath = CType(appSpotlightIconHT("SpotlightIcon80x80"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-Small-40@2x.png")
                End If
                If appSpotlightIconHT.ContainsKey("SpotlightIcon50x50") Then
                    strImgPath = CType(appSpotlightIconHT("SpotlightIcon50x50"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-Small-50.png")
                End If
                If appSpotlightIconHT.ContainsKey("SpotlightIcon100x100") Then
                    strImgPath = CType(appSpotlightIconHT("SpotlightIcon100x100"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-Small-50@2x.png")
                End If
                If appSpotlightIconHT.ContainsKey("SpotlightIcon40x40") Then
                    strImgPath = CType(appSpotlightIconHT("SpotlightIcon40x40"), String)
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppIcon = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Icon-Small-40.png")
                End If

            Catch ex As Exception
                ' As in CopyIcon, only exceptions outside CopyImage land here, and any spotlight
                ' images after the failing one are skipped.
                ErrorMessages = vbCrLf & "Unable to copy logo images. Make sure that image paths specified in the Configure step are valid."
            End Try
        End Sub

        ''' <summary>
        ''' Copies one user image to destPath, overwriting any file already there. A path starting
        ''' with "../" is treated as relative to the application directory: slashes become
        ''' backslashes, everything before the first backslash is dropped, and the rest is combined
        ''' with GetApplicationDirectory. For "../Images/a.png" that gives "..\Images\a.png", then
        ''' "\Images\a.png" is passed to GetCombinedPath. Only the first segment is removed, so
        ''' "../../x/a.png" passes "\..\x\a.png". Other paths are used as given.
        ''' </summary>
        Private Sub CopyImage(ByVal imagePath As String, ByVal destPath As String)
            Dim appFolderTarget As String = AppFolderPath & "\" & AppName
            ' The path is kept as entered so the error message shows the user's value, not the
            ' rewritten one.
            Dim originalImagePath As String = imagePath
            ' Trim is applied only for the test. Leading spaces stay in imagePath, but they fall
            ' before the first backslash and are dropped by the Substring.
            If imagePath.Trim.StartsWith("../") Then
                imagePath = imagePath.Replace("/", "\")
                imagePath = Designer.SharedUtils.GetCombinedPath(Designer.SharedUtils.GetApplicationDirectory(), "", imagePath.Substring(imagePath.IndexOf("\")))
            End If

            ' Copy errors are caught here for each image, so one bad path does not stop the
            ' caller's remaining copies; only the message for it is recorded.
            Try
                File.Copy(imagePath, destPath, True)
            Catch ex As System.Exception
                ErrorMessages = vbCrLf & "Could not copy an image at " & originalImagePath & ". If this is a migrated application, please make sure to rebuild your application first. If you have changed the image paths in Configure step of deployment wizard, please make sure that specified image paths have corresponding images availablefor copying."
            End Try
        End Sub

        Public Overrides Sub CopyLogo()
            Dim strImgPath As String = ""
            Dim appFolderTarget As String = AppFolderPath & "\" & AppName

            Try
                If appLogoHT.ContainsKey("LaunchImage1024x768") Then
                    strImgPath = CType(appLogoHT("LaunchImage1024x768"), String)

                    ' Same base-name extraction as in CopyIcon: the characters between the last
                    ' "/" and the last ".".
                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppLogo = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Default-Landscape.png")
                End If
                If appLogoHT.ContainsKey("LaunchImage1536x2048") Then
                    strImgPath = CType(appLogoHT("LaunchImage1536x2048"), String)

                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppLogo = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Default-Portrait@2x.png")
                End If
                If appLogoHT.ContainsKey("LaunchImage2048x1536") Then
                    strImgPath = CType(appLogoHT("LaunchImage2048x1536"), String)

                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppLogo = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Default-Landscape@2x.png")
                End If
                If appLogoHT.ContainsKey("LaunchImage320x480") Then
                    strImgPath = CType(appLogoHT("LaunchImage320x480"), String)

                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppLogo = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Default.png")
                End If
                If appLogoHT.ContainsKey("LaunchImage640x1136") Then
                    strImgPath = CType(appLogoHT("LaunchImage640x1136"), String)

                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppLogo = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Default-568h@2x.png")
                End If
                If appLogoHT.ContainsKey("LaunchImage640x960") Then
                    strImgPath = CType(appLogoHT("LaunchImage640x960"), String)

                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppLogo = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Default@2x.png")
                End If
                If appLogoHT.ContainsKey("LaunchImage768x1024") Then
                    strImgPath = CType(appLogoHT("LaunchImage768x1024"), String)

                    Dim length As Integer = strImgPath.LastIndexOf(".") - 1 - (strImgPath.LastIndexOf("/") + 1)
                    AppLogo = strImgPath.Substring(strImgPath.LastIndexOf("/") + 1, length + 1)
                    CopyImage(strImgPath, appFolderTarget & "\Default-Portrait.png")
                End If

            Catch ex As Exception
                ' Any launch images after the one that raised the exception are not copied.
                ErrorMessages = vbCrLf & "Unable to copy logo images. Make sure that image paths specified in the Configure step are valid."
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the Xcode project from scratch. With AppName "MyApp1" the layout is
        ''' AppFolderPath\MyApp1\MyApp1.xcodeproj\project.pbxproj for the project,
        ''' AppFolderPath\MyApp1\MyApp1 for the sources, and AppFolderPath\MyApp1 for shared images.
        ''' Template files named with "{ProjectNamespace}" are copied under names starting with
        ''' AppName, for example MyApp1AppDelegate.h, and their contents then go through
        ''' ReplacePlaceholders. Each early failure assigns ErrorMessages and returns, leaving a
        ''' partial folder.
        ''' </summary>
        Public Overrides Sub GenerateApp()
            ' Previous output, including images copied by earlier runs, is removed recursively so
            ' stale files do not survive; an exception from this delete is not caught here and
            ' goes to the caller.
            If System.IO.Directory.Exists(AppFolderPath) Then
                System.IO.Directory.Delete(AppFolderPath, True)
            End If

            ' After a successful delete above the folder no longer exists, so this branch runs
            ' whenever that delete succeeded.
            If Not System.IO.Directory.Exists(AppFolderPath) Then
                Dim dir As System.IO.DirectoryInfo = Nothing
                Try
                    ' CreateDirectory also creates missing parents such as AppFolderPath and
                    ' AppFolderPath\AppName, so these two calls build the whole folder tree.
                    dir = System.IO.Directory.CreateDirectory(AppFolderPath & "\" & AppName & "\" & AppName)
                    dir = System.IO.Directory.CreateDirectory(AppFolderPath & "\" & AppName & "\" & AppName & ".xcodeproj")
                Catch ex As UnauthorizedAccessException
                    ' The handlers run from specific to general: ArgumentNullException before
                    ' ArgumentException, and PathTooLongException and DirectoryNotFoundException
                    ' before IOException, since they derive from those. Moving a base type earlier
                    ' would make the later handlers unreachable.
                    ErrorMessages = vbCrLf & "Application cannot be generated due to insufficient permissions to create application folder." & vbCrLf & AppFolderPath
                    Return
                Catch ex As ArgumentNullException
                    ErrorMessages = vbCrLf & "Application cannot be generated due to incorrect application folder path." & vbCrLf & AppFolderPath
                    Return
                Catch ex As ArgumentException
                    ErrorMessages = vbCrLf & "Application cannot be generated due to incorrect application folder path." & vbCrLf & AppFolderPath
                    Return
                Catch ex As System.IO.PathTooLongException
                    ErrorMessages = vbCrLf & "Application folder path is too long. Cannot generate an application." & vbCrLf & AppFolderPath
                    Return
                Catch ex As System.IO.DirectoryNotFoundException
                    ErrorMessages = vbCrLf & "Application folder path is invalid. Cannot generate an application." & vbCrLf & AppFolderPath
                    Return
                Catch ex As System.IO.IOException
                    ErrorMessages = vbCrLf & "Application folder path is read-only. Cannot generate an application." & vbCrLf & AppFolderPath
                    Return
                Catch ex As NotSupportedException
                    ErrorMessages = vbCrLf & "Application folder path contains a colon character that is not part of the drive label. Cannot generate an application." & vbCrLf & AppFolderPath
                    Return
                Catch ex As Exception
                    ErrorMessages = vbCrLf & "Cannot generate an application."
                    Return
                End Try

                ' Root of the iOS template tree; every source path below is relative to it. Unlike
                ' the folder creation, these copies are not wrapped in a Try, so a missing
                ' template throws to the caller.
                Dim pbxproj As String = Designer.CommonUtils.GetiOSAppTemplatesPath()

                Dim sourceFilePath As String = pbxproj & "\XcodeProjectTemplate\project.pbxproj"
                ' The project file goes into the .xcodeproj folder; it receives the same
                ' placeholder replacement as the source files below.
                File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & ".xcodeproj\project.pbxproj", True)

                sourceFilePath = pbxproj & "\Application Templates\main.m"
                File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\main.m", True)

                ' The literal "{ProjectNamespace}" is part of the template file name on disk; the
                ' destination name replaces it with AppName.
                sourceFilePath = pbxproj & "\Application Templates\{ProjectNamespace}AppDelegate.h"
                File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "AppDelegate.h", True)

                sourceFilePath = pbxproj & "\Application Templates\{ProjectNamespace}AppDelegate.m"
                File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "AppDelegate.m", True)

                sourceFilePath = pbxproj & "\Application Templates\{ProjectNamespace}Constants.h"
                File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "Constants.h", True)

                sourceFilePath = pbxproj & "\Application Templates\{ProjectNamespace}-Info.plist"
                File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "-Info.plist", True)

                sourceFilePath = pbxproj & "\Application Templates\{ProjectNamespace}-Prefix.pch"
                File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "-Prefix.pch", True)

                ' Both branches write the same destination names, so the placeholder pass below
                ' does not depend on which view controller variant was chosen.
                If Me.RequiresUserLocation Then
                    sourceFilePath = pbxproj & "\Application Templates\ViewControllerWithLocation\{ProjectNamespace}ViewController.h"
                    File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "ViewController.h", True)

                    sourceFilePath = pbxproj & "\Application Templates\ViewControllerWithLocation\{ProjectNamespace}ViewController.m"
                    File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "ViewController.m", True)
                Else
                    sourceFilePath = pbxproj & "\Application Templates\ViewControllerWithoutLocation\{ProjectNamespace}ViewController.h"
                    File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "ViewController.h", True)

                    sourceFilePath = pbxproj & "\Application Templates\ViewControllerWithoutLocation\{ProjectNamespace}ViewController.m"
                    File.Copy(sourceFilePath, AppFolderPath & "\" & AppName & "\" & AppName & "\" & AppName & "ViewController.m", True)
                End If
                ' These two images go to the project root, the same folder the Copy* methods write
                ' their icons and launch images into.
                File.Copy(pbxproj & "\Images\iOSMobileButtonBack.png", AppFolderPath & "\" & AppName & "\iOSMobileButtonBack.png", True)
                File.Copy(pbxproj & "\Images\Icon-Small-50-Transparent.png", AppFolderPath & "\" & AppName & "\Icon-Small-50-Transparent.png", True)

                ' Reached only after both CreateDirectory calls succeeded, since every handler
                ' above returns. The Base.lproj copy supplies the two storyboards processed below.
                If dir IsNot Nothing Then
                    Try
                        Designer.SharedUtils.DirectoryCopy(pbxproj & "\Application Templates\Base.lproj", AppFolderPath & "\" & AppName & "\" & AppName & "\Base.lproj", True)
                        Designer.SharedUtils.DirectoryCopy(pbxproj & "\Application Templates\en.lproj", AppFolderPath & "\" & AppName & "\" & AppName & "\en.lproj", True)
                    Catch ex As Exception
                        ErrorMessages = vbCrLf & "Unable to copy files inside application folder path. Cannot generate an application."
                        Return
                    End Try
                End If

                ' Equals the project root built above; the placeholder paths below are relative to
                ' it.
                Dim appFolderTarget As String = AppFolderPath & "\" & Me.AppName

                Try
                    ' Every generated text file is processed, including the two storyboards from
                    ' Base.lproj; a file absent from the templates is skipped silently by
                    ' ReplacePlaceholders.
                    ReplacePlaceholders(appFolderTarget & "\" & AppName & ".xcodeproj\project.pbxproj")
                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\main.m")

                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\" & AppName & "AppDelegate.h")
                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\" & AppName & "AppDelegate.m")
                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\" & AppName & "Constants.h")
                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\" & AppName & "-Info.plist")
                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\" & AppName & "-Prefix.pch")

                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\" & AppName & "ViewController.h")
                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\" & AppName & "ViewController.m")

                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\Base.lproj\Main_iPad.storyboard")
                    ReplacePlaceholders(appFolderTarget & "\" & AppName & "\Base.lproj\Main_iPhone.storyboard")
                Catch ex As Exception
                    ' Any exception stops the remaining replacements, so later files in this list
                    ' may still contain raw template tokens.
                    ErrorMessages = vbCrLf & "Unable to generate an application. Please check iOS application properties using Configure step."
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Rewrites a template file in place with the app's values. The whole file is read, every
        ''' occurrence of each token is replaced in a StringBuilder, and the result is written back
        ''' as UTF-8. Tokens are replaced in the order listed, so a value inserted by an earlier
        ''' step that contains a later token would itself be replaced. The replaceImages argument
        ''' has no effect in this override.
        ''' </summary>
        Protected Overrides Sub ReplacePlaceholders(ByVal filePath As String, Optional ByVal replaceImages As Boolean = False)
            ' Missing files are ignored rather than reported, which lets GenerateApp call this on
            ' every expected file.
            If Not File.Exists(filePath) Then
                Return
            End If

            Dim contents As String = (Designer.CommonUtils.ReadTextFile(filePath))
            Dim buffer As New System.Text.StringBuilder(contents)

            ' StringBuilder.Replace treats a Nothing replacement as empty, so an unset value
            ' removes the token from the file instead of failing.
            buffer.Replace(TEMPLATE_DEFAULT_NAMESPACE, AppName)
            buffer.Replace(APPLICATION_URL, AppURL)
            buffer.Replace(iOS_VERSION_NAME, VersionName)
            buffer.Replace(NO_INTERNET_MESSAGE, MessageNoInternet)

            WriteTextFile(filePath, buffer.ToString(), False, True, "UTF8")
        End Sub

        ''' <summary>
        ''' Overridden with an empty body, so calling it on an iOS app does nothing.
        ''' </summary>
        Public Overrides Sub GenerateKeys()

        End Sub

#End Region

    End Class

End Namespace
