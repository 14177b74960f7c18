' Supplies small query and text helpers to a code generator that emits VB or C# web pages,
' choosing output from application settings, web config values and license features. Several
' Is...Page functions decide whether a page is the configured sign-in, forgot-user, send-user-info
' or signed-out page by matching the page name and folder against the configured path for the
' large and small device sizes. EscapeQuotes and ProcessNewline turn raw text into the body of a
' string literal for the configured code language. The EFFilter functions translate one filter
' operator name into prefix, operator and suffix fragments of a generated expression.
' TabContainerList and hasBeenUsedHT keep state across calls, so results depend on what earlier
' calls have already recorded.
#Region "Imports statements"

Imports System
Imports System.Collections
Imports System.Configuration
Imports System.IO
Imports System.Management
Imports System.Net.Mail

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.DesignerCodeGen.DesignerDataAPI

#End Region

#Region "class XSLTCodeGenFunctions"

Namespace Designer.CodeGenerator

Partial Public Class XSLTCodeGenFunctions

#Region "Common XSLT Functions"

    ''' <summary>
    ''' Looks for an .xml file next to the large-device sign-in page under the application
    ''' directory; for a configured page "Security/SignIn.aspx" the checked path is
    ''' "&lt;appdir&gt;\Security\SignIn.xml", and the result is whether that file exists.
    ''' </summary>
    Public Function IsSignInPagePresent() As Boolean
        Dim LoadSignInPagePath As String = SharedUtils.GetApplicationDirectory() + "\" + Path.GetDirectoryName(ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Large)) + "\" + Path.GetFileNameWithoutExtension(ApplicationFunctions.GetSignInPage(Cdf.Constants.DeviceSizeEnum.Large)) + ".xml"
        Dim signInPagePresent As Boolean = False
        If (LoadSignInPagePath IsNot Nothing) AndAlso (LoadSignInPagePath.Trim()) <> "" Then
            signInPagePresent = File.Exists(LoadSignInPagePath)
        End If
        Return signInPagePresent
    End Function

    ''' <summary>
    ''' True only for the SharePoint web application project type; every other type gives False.
    ''' </summary>
    Public Function IsSharePoint() As Boolean
        Dim optionType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
        If optionType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' SharePoint projects get the plain ScriptManager type name, while every other project type
    ''' gets the toolkit script manager, so the emitted markup matches the project type.
    ''' </summary>
    Public Function GetScriptManagerObject() As String
        Dim optionType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType()
        If optionType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            Return "ScriptManager"
        Else
            Return "AjaxControlToolkit.ToolkitScriptManager"
        End If
    End Function

    ''' <summary>
    ''' Reads the Theme option for the large device size and lets SharedUtils decide whether that
    ''' theme name counts as a Cameleon theme.
    ''' </summary>
    Public Function IsCameleonTheme() As Boolean
        Dim theme As String = AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        Return SharedUtils.IsCameleonTheme(theme)
    End Function

    Public Function IsMultilingualApplication() As Boolean
        Return CommonUtils.IsMultilingualApplication()
    End Function

    ''' <summary>
    ''' Both master-page flags come from the NewPageOptions/MasterPages section, passing True as the
    ''' last argument.
    ''' </summary>
    Public Function UseDefaultSharePointMaster() As Boolean
        Return AppInfoSettings.Current.GetOptionBoolean("UseSharePointDefaultMasterPage", "NewPageOptions/MasterPages", True)
    End Function
    Public Function AddScriptManager() As Boolean
        Return AppInfoSettings.Current.GetOptionBoolean("AddScriptManager", "NewPageOptions/MasterPages", True)
    End Function

    ''' <summary>
    ''' Only "Small", in any letter case, selects the mobile key; any other value, "Large" included,
    ''' selects the desktop key, and both keys are read with the large device size; a Nothing
    ''' argument throws on Equals.
    ''' </summary>
    Public Function GetDefaultTopMasterPage(ByVal deviceSize As String) As String
        If deviceSize.Equals("Small", StringComparison.InvariantCultureIgnoreCase) Then
            Return AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPageMobile", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
        Else
            Return AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPage", "NewPageOptions/MasterPages", "", Cdf.Constants.DeviceSizeEnum.Large)
        End If

    End Function

    ''' <summary>
    ''' A missing SMTP SSL app setting counts as disabled, and only the text "true" in any letter
    ''' case enables it, so values such as "1" or "yes" give False.
    ''' </summary>
    Public Function IsSmtpServerSSLEnabled() As Boolean
        Dim webConfigSettings As New WebConfigSettings(False)
        Dim smtpUseSSLAppSetting As AppSettingsItem = webConfigSettings.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SmtpSSLEnabled)
        If IsNothing(smtpUseSSLAppSetting) Then
            Return False
        End If
        If smtpUseSSLAppSetting.Value.Equals("true", StringComparison.InvariantCultureIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Compares the given name and folder with the last two path segments of the configured sign-in
    ''' page, ignoring letter case; blank inputs give False at once.
    ''' </summary>
    Public Function IsThisOnePageSignIn(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pageName As String, ByVal pageFolder As String) As Boolean
        If pageName Is Nothing OrElse pageName.Trim() = "" OrElse pageFolder Is Nothing OrElse pageFolder.Trim() = "" Then
            Return False
        End If

        Dim PageName1 As String = ApplicationFunctions.GetSignInPage(deviceSize)
        ' The length check keeps the Substring below from getting a negative length when the
        ' configured value is ".aspx" or shorter.
        If PageName1 Is Nothing OrElse PageName1.Trim() = "" OrElse PageName1.Length <= ".aspx".Length Then
            Return False
        End If

        ' Cuts the last five characters without checking that they really are ".aspx";
        ' "Shared/Security/SignIn.aspx" becomes "Shared/Security/SignIn".
        PageName1 = PageName1.Substring(0, PageName1.Length - ".aspx".Length)

        ' there are 2 forward slashes in the customName for the pageName
        ' in the aspx pageName, so the >= makes the check leaner. = should be enough. 
        Dim PageNameParts() As String = PageName1.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim PageNamePartsLength As Integer = PageNameParts.Length
        ' Continuing the example, the parts are "Shared", "Security" and "SignIn", so pageName
        ' "signin" with pageFolder "SECURITY" matches; a configured path with no folder, such as
        ' "SignIn.aspx", can never match.
        If PageNamePartsLength >= 2 Then

            If BaseClasses.Utils.StringUtils.InvariantLCase(pageName) = BaseClasses.Utils.StringUtils.InvariantLCase(PageNameParts(PageNamePartsLength - 1)) AndAlso _
               BaseClasses.Utils.StringUtils.InvariantLCase(pageFolder) = BaseClasses.Utils.StringUtils.InvariantLCase(PageNameParts(PageNamePartsLength - 2)) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' A page counts as the sign-in page when it matches the configured page for either the large
    ''' or the small device size.
    ''' </summary>
    Public Function IsThisPageSignIn(ByVal pageName As String, ByVal pageFolder As String) As Boolean

        If Not IsThisOnePageSignIn(Cdf.Constants.DeviceSizeEnum.Large, pageName, pageFolder) AndAlso _
            Not IsThisOnePageSignIn(Cdf.Constants.DeviceSizeEnum.Small, pageName, pageFolder) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Same matching as IsThisOnePageSignIn, applied to the configured forgot-user page: trim
    ''' ".aspx", split on both slash kinds, then compare the last segment with pageName and the one
    ''' before it with pageFolder.
    ''' </summary>
    Public Function IsThisOnePageForgotUser(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pageName As String, ByVal pageFolder As String) As Boolean
        If pageName Is Nothing OrElse pageName.Trim() = "" OrElse pageFolder Is Nothing OrElse pageFolder.Trim() = "" Then
            Return False
        End If

        Dim PageName1 As String = ApplicationFunctions.GetForgotUserPage(deviceSize)
        If PageName1 Is Nothing OrElse PageName1.Trim() = "" OrElse PageName1.Length <= ".aspx".Length Then
            Return False
        End If

        PageName1 = PageName1.Substring(0, PageName1.Length - ".aspx".Length)

        ' there are 2 forward slashes in the customName for the pageName
        ' in the aspx pageName, so the >= makes the check leaner. = should be enough.
        Dim PageNameParts() As String = PageName1.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim PageNamePartsLength As Integer = PageNameParts.Length
        If PageNamePartsLength >= 2 Then

            If BaseClasses.Utils.StringUtils.InvariantLCase(pageName) = BaseClasses.Utils.StringUtils.InvariantLCase(PageNameParts(PageNamePartsLength - 1)) AndAlso _
               BaseClasses.Utils.StringUtils.InvariantLCase(pageFolder) = BaseClasses.Utils.StringUtils.InvariantLCase(PageNameParts(PageNamePartsLength - 2)) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the page matches the forgot-user page configured for either device size.
    ''' </summary>
    Public Function IsThisPageForgotUser(ByVal pageName As String, ByVal pageFolder As String) As Boolean

        If Not IsThisOnePageForgotUser(Cdf.Constants.DeviceSizeEnum.Large, pageName, pageFolder) AndAlso _
            Not IsThisOnePageForgotUser(Cdf.Constants.DeviceSizeEnum.Small, pageName, pageFolder) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Same name and folder matching, applied to the configured send-user-info page for one device
    ''' size.
    ''' </summary>
    Public Function IsThisOnePageSendUserInfo(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pageName As String, ByVal pageFolder As String) As Boolean
        If pageName Is Nothing OrElse pageName.Trim() = "" OrElse pageFolder Is Nothing OrElse pageFolder.Trim() = "" Then
            Return False
        End If

        Dim PageName1 As String = ApplicationFunctions.GetSendUserInfoPage(deviceSize)
        If PageName1 Is Nothing OrElse PageName1.Trim() = "" OrElse PageName1.Length <= ".aspx".Length Then
            Return False
        End If

        PageName1 = PageName1.Substring(0, PageName1.Length - ".aspx".Length)

        ' there are 2 forward slashes in the customName for the pageName
        ' in the aspx pageName, so the >= makes the check leaner. = should be enough. 
        Dim PageNameParts() As String = PageName1.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim PageNamePartsLength As Integer = PageNameParts.Length
        If PageNamePartsLength >= 2 Then

            If BaseClasses.Utils.StringUtils.InvariantLCase(pageName) = BaseClasses.Utils.StringUtils.InvariantLCase(PageNameParts(PageNamePartsLength - 1)) AndAlso _
               BaseClasses.Utils.StringUtils.InvariantLCase(pageFolder) = BaseClasses.Utils.StringUtils.InvariantLCase(PageNameParts(PageNamePartsLength - 2)) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the page matches the send-user-info page configured for either device size.
    ''' </summary>
    Public Function IsThisPageSendUserInfo(ByVal pageName As String, ByVal pageFolder As String) As Boolean
        If Not IsThisOnePageSendUserInfo(Cdf.Constants.DeviceSizeEnum.Large, pageName, pageFolder) AndAlso _
            Not IsThisOnePageSendUserInfo(Cdf.Constants.DeviceSizeEnum.Small, pageName, pageFolder) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Same name and folder matching, applied to the configured signed-out page for one device
    ''' size.
    ''' </summary>
    Public Function IsThisOnePageSignOut(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum, ByVal pageName As String, ByVal pageFolder As String) As Boolean
        If pageName Is Nothing OrElse pageName.Trim() = "" OrElse pageFolder Is Nothing OrElse pageFolder.Trim() = "" Then
            Return False
        End If

        Dim PageName1 As String = ApplicationFunctions.GetSignedOutPage(deviceSize)
        If PageName1 Is Nothing OrElse PageName1.Trim() = "" OrElse PageName1.Length <= ".aspx".Length Then
            Return False
        End If

        PageName1 = PageName1.Substring(0, PageName1.Length - ".aspx".Length)

        ' there are 2 forward slashes in the customName for the pageName
        ' in the aspx pageName, so the >= makes the check leaner. = should be enough. 
        Dim PageNameParts() As String = PageName1.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim PageNamePartsLength As Integer = PageNameParts.Length
        If PageNamePartsLength >= 2 Then

            If BaseClasses.Utils.StringUtils.InvariantLCase(pageName) = BaseClasses.Utils.StringUtils.InvariantLCase(PageNameParts(PageNamePartsLength - 1)) AndAlso _
               BaseClasses.Utils.StringUtils.InvariantLCase(pageFolder) = BaseClasses.Utils.StringUtils.InvariantLCase(PageNameParts(PageNamePartsLength - 2)) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when the page matches the signed-out page configured for either device size.
    ''' </summary>
    Public Function IsThisPageSignOut(ByVal pageName As String, ByVal pageFolder As String) As Boolean
        If Not IsThisOnePageSignOut(Cdf.Constants.DeviceSizeEnum.Large, pageName, pageFolder) AndAlso _
            Not IsThisOnePageSignOut(Cdf.Constants.DeviceSizeEnum.Small, pageName, pageFolder) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function BrowserLocationRetrievalEnabled() As Boolean
        Dim optionValue As String = AppInfoSettings.Current.GetOptionString("BrowserLocation", "GeneralAppOptions/Geolocation", "", Cdf.Constants.DeviceSizeEnum.Large)
        ' Only the text "true" in any letter case enables browser location; an empty or other
        ' value gives False.
        Return optionValue.ToLowerInvariant() = "true"
    End Function

    Public Function CombinePath(ByVal basePath As String, ByVal path As String) As String
        Return BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(basePath, path)
    End Function

    ''' <summary>
    ''' Converts the feature name to its enum value and inverts the license check, so an unlicensed
    ''' feature reports as excluded.
    ''' </summary>
    Public Function IsFeatureExcluded(ByVal feature As String) As Boolean
        Dim featureEnum As LicenseFeatures.Features = LicenseFeatures.GetFeatureNum(feature)
        Return Not LicenseFeatures.IsFeatureEnabled(featureEnum)
    End Function


    Public Function FeatureMessage(ByVal feature As String) As String
        Dim featureEnum As LicenseFeatures.Features = LicenseFeatures.GetFeatureNum(feature)
        Return LicenseFeatures.FeatureMessageForCodeGen(featureEnum, True)
    End Function

#End Region

#Region "common functions"
    ''' <summary>
    ''' For C# the backslashes are doubled before quotes become \" so the backslashes added for
    ''' quotes are not doubled again; in VB the quote is doubled instead. Example: a\b "x" becomes
    ''' a\\b \"x\" in C# and a\b ""x"" in VB.
    ''' </summary>
    Public Shared Function EscapeQuotes(ByVal str As String) As String
        Dim replacementString As String = """"""
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
        If language = CodeLanguage.CSharp Then
            str = str.Replace("\", "\\")
        End If
        If language = CodeLanguage.CSharp Then
            replacementString = "\"""
        End If
        str = str.Replace("""", replacementString)

        ' Newline handling runs only when the text has a CR or LF, and it works on the already
        ' escaped text.
        If str.Contains(Chr(10)) OrElse str.Contains(Chr(13)) Then
            str = ProcessNewline(str)
        End If
        Return str
    End Function

    ''' <summary>
    ''' Closes the current string literal at each line break, joins a newline expression, and opens
    ''' a new literal; any failure returns the input unchanged.
    ''' </summary>
    Private Shared Function ProcessNewline(inputStr As String) As String
        Dim processedStr As String = ""
        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
        Dim eachLine() As String
        Try
            ' Line feeds are dropped and only carriage returns split lines, so "A\r\nB" gives the
            ' lines A and B, while text with bare LF breaks is simply joined into one line.
            Dim str As String = inputStr.Replace(Chr(10), "") ' remove line feeds
            eachLine = str.Split(Chr(13))
            For i As Integer = 0 To eachLine.Length - 1
                If i = 0 Then
                    processedStr = eachLine(0)
                Else
                    Select Case language
                        Case CodeLanguage.VB
                            ' Continuing the example, VB output is A" & VbCrLf & "B, which is only
                            ' valid code when the caller wraps the whole result in quotes.
                            processedStr = processedStr & """ & VbCrLf & """ & eachLine(i)
                        Case CodeLanguage.CSharp
                            ' For C# the same input becomes A" + "\r\n" + "B, relying on the same
                            ' outer quotes from the caller.
                            processedStr = processedStr & """ + ""\r\n"" + """ + eachLine(i)
                    End Select
                End If
            Next
        Catch ex As Exception
            Return inputStr
        End Try
        Return processedStr
    End Function

    ''' <summary>
    ''' Escapes only quotes, with no backslash or newline handling; a C# verbatim literal doubles
    ''' quotes like VB, while a regular C# literal uses \".
    ''' </summary>
    Public Shared Function EscapeQuotes(ByVal str As String, ByVal verbatimFlg As Boolean) As String
        Dim replacementString As String = """"""

        Dim language As CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
        Select Case language
            Case CodeLanguage.CSharp
                If verbatimFlg Then
                    replacementString = """"""
                Else
                    replacementString = "\"""
                End If
        End Select
        Return str.Replace("""", replacementString)
    End Function

#End Region

    ''' <summary>
    ''' The operator name is matched after upper-casing, so "equals" and "=" both give "EqualsTo";
    ''' an unknown name comes back exactly as passed in, original casing kept.
    ''' </summary>
    Public Function FilterOperatorCode(ByVal filterOpName As String) As String
        Dim filterOp As String = BaseClasses.Utils.StringUtils.InvariantUCase(filterOpName)
        Select Case filterOp
            Case "="
                Return "EqualsTo"
            Case "EQUALS"
                Return "EqualsTo"
            Case "<>"
                Return "Not_Equals"
            Case "<"
                Return "Less_Than"
            Case "<="
                Return "Less_Than_Or_Equal"
            Case ">"
                Return "Greater_Than"
            Case ">="
                Return "Greater_Than_Or_Equal"
            Case "STARTS_WITH"
                Return "Starts_With"
            Case "CONTAINS"
                Return "Contains"
            Case "ENDS_WITH"
                Return "Ends_With"
            Case "NOT_STARTS_WITH"
                Return "Not_Starts_With"
            Case "NOT_CONTAINS"
                Return "Not_Contains"
            Case "NOT_ENDS_WITH"
                Return "Not_Ends_With"
            Case Else
                Return filterOpName
        End Select
    End Function

    ''' <summary>
    ''' Gives "!" for any operator whose upper-cased name starts with NOT, including "NOT LIKE"; for
    ''' "not_contains" the three lambda functions give "!", ".Contains(" and ")".
    ''' </summary>
    Public Function EFFilterPrefix4Lambda(ByVal filterOpName As String, ByVal caseSensitive As String) As String
        Dim filterOp As String = BaseClasses.Utils.StringUtils.InvariantUCase(filterOpName)
        If filterOp.StartsWith("NOT") Then
            Return "!"
        Else
            Return ""
        End If
    End Function

    Public Function EFFilterOperator4Lambda(ByVal filterOpName As String, ByVal caseSensitive As String) As String
        ' Boolean.Parse throws a FormatException unless caseSensitive is "True" or "False" in some
        ' letter casing, so every caller must pass one of those.
        Dim isCaseSensitive As Boolean = Boolean.Parse(caseSensitive)
        Dim filterOp As String = BaseClasses.Utils.StringUtils.InvariantUCase(filterOpName)
        Select Case filterOp
            Case "="
                Return ".Equals("
            Case "EQUALS"
                Return ".Equals("
            ' Negated and plain forms map to the same method call, because EFFilterPrefix4Lambda
            ' adds the "!".
            Case "STARTS_WITH", "NOT_STARTS_WITH", "LIKE START_WITH"
                ' the NOT part is handled in another function
                Return ".StartsWith("
            Case "CONTAINS", "NOT_CONTAINS", "LIKE", "NOT LIKE"
                ' the NOT part is handled in another function
                Return ".Contains("
            Case "ENDS_WITH", "NOT_ENDS_WITH", "LIKE END_WITH"
                ' the NOT part is handled in another function
                Return ".EndsWith("
            ' Any other operator, such as "<" or ">=", is returned padded with spaces, giving " <
            ' ", so it can sit between two operands as an infix operator.
            Case Else
                'filter with the current operators, not with .Net operators.
                Return " " & filterOpName & " "
        End Select
    End Function

    ''' <summary>
    ''' Returns ")" to close the method call opened by EFFilterOperator4Lambda, and "" for the infix
    ''' operators that open nothing; caseSensitive must still parse as a Boolean.
    ''' </summary>
    Public Function EFFilterSuffix4Lambda(ByVal filterOpName As String, ByVal caseSensitive As String) As String
        Dim isCaseSensitive As Boolean = Boolean.Parse(caseSensitive)
        Dim filterOp As String = BaseClasses.Utils.StringUtils.InvariantUCase(filterOpName)
        Select Case filterOp
            Case "=", "EQUALS", "STARTS_WITH", "LIKE START_WITH", "CONTAINS", "ENDS_WITH", "LIKE END_WITH", _
                 "NOT_STARTS_WITH", "NOT_CONTAINS", "NOT_ENDS_WITH", "LIKE", "NOT LIKE"
                ' the NOT part is handled in another function
                If isCaseSensitive Then
                    Return ")"
                Else
                    Return ")"
                End If
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The SQL variant never adds a prefix, whatever operator is passed.
    ''' </summary>
    Public Function EFFilterPrefix4Sql(ByVal filterOpName As String, ByVal caseSensitive As String) As String
        Return ""
    End Function

    ''' <summary>
    ''' Unlike the lambda variant, the LIKE forms are not mapped here and fall to the default, which
    ''' returns the operator name unchanged and without added spaces.
    ''' </summary>
    Public Function EFFilterOperator4Sql(ByVal filterOpName As String, ByVal caseSensitive As String) As String
        Dim isCaseSensitive As Boolean = Boolean.Parse(caseSensitive)
        Dim filterOp As String = BaseClasses.Utils.StringUtils.InvariantUCase(filterOpName)
        Select Case filterOp
            Case "="
                Return ".Equals("
            Case "EQUALS"
                Return ".Equals("
            Case "STARTS_WITH"
                Return ".StartsWith("
            Case "CONTAINS"
                Return ".Contains("
            Case "ENDS_WITH"
                Return ".EndsWith("
            Case "NOT_STARTS_WITH"
                Return "EFTODO"
            Case "NOT_CONTAINS"
                Return "EFTODO"
            Case "NOT_ENDS_WITH"
                Return "EFTODO"
            Case Else
                Return filterOpName
        End Select
    End Function

    ''' <summary>
    ''' When the filter is not case sensitive the call is closed with an extra comparison argument,
    ''' so "starts_with" with "False" ends as ", StringComparison.InvariantCultureIgnoreCase)",
    ''' while "True" gives just ")".
    ''' </summary>
    Public Function EFFilterSuffix4Sql(ByVal filterOpName As String, ByVal caseSensitive As String) As String
        Dim isCaseSensitive As Boolean = Boolean.Parse(caseSensitive)
        Dim filterOp As String = BaseClasses.Utils.StringUtils.InvariantUCase(filterOpName)
        Select Case filterOp
            Case "=", "EQUALS", "STARTS_WITH", "CONTAINS", "ENDS_WITH", _
                 "NOT_STARTS_WITH", "NOT_CONTAINS", "NOT_ENDS_WITH"
                ' the NOT part is handled in another function
                If isCaseSensitive Then
                    Return ")"
                Else
                    Return ", StringComparison.InvariantCultureIgnoreCase)"
                End If
            Case Else
                Return ""
        End Select
    End Function


    ''' <summary>
    ''' String.Compare with ignoreCase True uses the current culture and treats two Nothing values
    ''' as equal.
    ''' </summary>
    Public Function SameStrings(ByVal str1 As String, ByVal str2 As String) As Boolean
        If String.Compare(str1, str2, True) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Trim(ByVal str As String) As String
        Return str.Trim
    End Function
    ''' <summary>
    ''' Upper-cases both strings before comparing the end, so "Page.ASPX" ends with ".aspx".
    ''' </summary>
    Public Function EndsWithSameStrings(ByVal str1 As String, ByVal str2 As String) As Boolean
        If BaseClasses.Utils.StringUtils.InvariantUCase(str1).EndsWith(BaseClasses.Utils.StringUtils.InvariantUCase(str2)) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function ContainsString(ByVal str1 As String, ByVal str2 As String) As Boolean
        ' Case-insensitive containment test; an empty str2 gives index 0 and so returns True.
        Return (BaseClasses.Utils.StringUtils.InvariantUCase(str1).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(str2)) >= 0)
    End Function

    'Note: search is case sensitive
    Public Function IsInList(ByVal itemName As String, ByVal itemList As String) As Boolean
        Dim separator As String = ","
        Dim charList As Char() = separator.ToCharArray()
        ' The items are not trimmed, so "a, b" holds " b" and IsInList("b", "a, b") returns False.
        Dim items As String() = itemList.Split(charList)
        Dim item As String
        For Each item In items
            If item = itemName Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GetDefaultColumnLengthValue() As Integer
        Return CInt("50")
    End Function

    Public Function CheckFormat(ByVal AutoTypeAheadWordSeparators As String) As Boolean
        ' Both ends must be a pipe; a lone "|" passes because it starts and ends with that
        ' character, and the lower-casing has no effect on the check.
        If BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadWordSeparators).StartsWith("|") And BaseClasses.Utils.StringUtils.InvariantLCase(AutoTypeAheadWordSeparators).EndsWith("|") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Converts a page expression written for the other language: with C# output,
    ''' Me.Page.Request.QueryString("id") becomes this.Page.Request.QueryString["id"]; with VB
    ''' output the reverse happens.
    ''' </summary>
    Public Function GetTextByCodeLang(ByVal outputtext As String) As String
        If AppInfoSettings.Current.GetCodeLanguageFromString = CodeLanguage.CSharp Then
            If outputtext.Contains("Me.Page") Then
                ' Any expression that mentions GetUserID is replaced entirely by the fixed user-ID
                ' call for the target language, whatever else it held.
                If outputtext.Contains("GetUserID") Then
                    Return "((BaseClasses.Web.UI.BasePage)this.Page).SystemUtils.GetUserID()"
                End If
                If outputtext.Contains("QueryString") Then
                    outputtext = outputtext.Replace("Me.Page", "this.Page")
                    ' Every parenthesis in the text is swapped, not just the indexer, so this only
                    ' fits simple QueryString expressions.
                    outputtext = outputtext.Replace("(", "[")
                    outputtext = outputtext.Replace(")", "]")
                    Return outputtext
                End If
            End If
        ElseIf AppInfoSettings.Current.GetCodeLanguageFromString = CodeLanguage.VB Then
            If outputtext.Contains("this.Page") Then
                If outputtext.Contains("GetUserID") Then
                    Return "CType(Me.Page, BaseClasses.Web.UI.BasePage).SystemUtils.GetUserID()"
                End If
                If outputtext.Contains("QueryString") Then
                    outputtext = outputtext.Replace("this.Page", "Me.Page")
                    outputtext = outputtext.Replace("[", "(")
                    outputtext = outputtext.Replace("]", ")")
                    Return outputtext
                End If
            End If
        End If
        Return outputtext
    End Function

    ''' <summary>
    ''' Reports True the first time a tab container name is seen, ignoring letter case, and records
    ''' it, so later calls with the same name give False; with no list every call gives False.
    ''' </summary>
    Public Function ShouldProcessTabContainer(ByVal TabContainer As String) As Boolean
        If Not TabContainerList Is Nothing Then
            If TabContainerList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(TabContainer)) Then
                Return False
            Else
                TabContainerList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(TabContainer), "")
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' These three functions share hasBeenUsedHT: add records an item, NotBeenUsed asks whether it
    ''' was recorded, and Clear forgets every item; add and clear always return True.
    ''' </summary>
    Public Function AddToHasBeenUsedList(ByVal item As String) As Boolean
        hasBeenUsedHT.Add(item, item)
        Return True
    End Function

    Public Function NotBeenUsed(ByVal item As String) As Boolean
        If hasBeenUsedHT.ContainsKey(item) Then
            Return False
        End If
        Return True
    End Function

    Public Function ClearHasBeenUsedList() As Boolean
        hasBeenUsedHT.Clear()
        Return True
    End Function

    ''' <summary>
    ''' Lower-cases the first character and appends "Obj": "Customer" becomes "customerObj", "X"
    ''' becomes "xObj", and an empty string becomes "Obj".
    ''' </summary>
    Public Function GetVariableName(ByVal text As String) As String
        If (text.Length = 0) Or (text.Length = 1) Then
            Return text.ToLower + "Obj"
        Else
            Return text.Substring(0, 1).ToLower + text.Substring(1) + "Obj"
        End If
    End Function

    ''' <summary>
    ''' Puts the index text just before the extension: "C:\Pages\Edit.aspx" with "2" becomes
    ''' "C:\Pages\Edit2.aspx"; an empty path gives "".
    ''' </summary>
    Public Function GetAltFilePath(ByVal path As String, ByVal index As String) As String
        If path <> "" Then
            Try
                Dim info As IO.FileInfo = New IO.FileInfo(path)
                ' A path with no extension makes Replace get an empty search string, which throws,
                ' so the Catch returns "" for it as for an invalid path.
                Return path.Replace(info.Extension, index + info.Extension)
            Catch
                Return ""
            End Try
        Else
            Return ""
        End If
    End Function

End Class

#End Region

End Namespace
