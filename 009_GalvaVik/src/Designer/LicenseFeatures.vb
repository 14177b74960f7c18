' Shared licensing state and checks for the designer's editions. SetFeatures turns _productLevel
' into featureTable, and IsFeatureEnabled and the theme, page-type and panel checks read that
' table. FeatureMessageForCodeGen and PanelDragDropLevelRequired use LevelRequired to word a
' refusal. Count limits go through DoesLimitApply, GetCurrentLimitValue and IsWithinLimit.
' IsFreeUsingSampleDB tests the application's connections against the sample-database folders.
' SetFeatures reads _productLevel and professionalFeatures once, so changes to either take effect
' only when it runs again.
Namespace Designer
    Class LicenseFeatures

        Friend Shared editionName As String
        ''' <summary>
        ''' Maps every Features value to a Boolean. SetFeatures replaces it whole, and while it is
        ''' Nothing IsFeatureEnabled reports every feature off.
        ''' </summary>
        Friend Shared featureTable As System.Collections.Hashtable
        ''' <summary>
        ''' Keyed by LimitType; GetFreeLimitValue treats a missing table or a missing key as 0.
        ''' </summary>
        Friend Shared limitTable As System.Collections.Hashtable
        Friend Shared editionTable As System.Collections.Hashtable
        Friend Shared upgradeTable As System.Collections.Hashtable
        Friend Shared enabledFeatureNames As Generic.List(Of String)
        Friend Const EditionCount As Short = 8

        ''' <summary>
        ''' Read through GetCurrentLimitValue by IsWithinLimit and LimitMessage. While a limit is
        ''' unset it is 0, so any positive count exceeds it wherever limits apply.
        ''' </summary>
        Friend Shared tableLimit As Integer
        Friend Shared pageLimit As Integer
        Friend Shared buildLimit As Integer

        Friend Shared limitedFeatures() As Features

        Friend Shared licenseInfo As GalvaVik.Tools.LicenseInformation
        Friend Shared expirationDate As Date
        Friend Shared subscriptionInfo As GalvaVik.Tools.LicenseInformation
        Friend Shared subscriptionEndDate As Date
        Friend Shared daysLeft As Double

        Friend Shared savedFeatures As Generic.List(Of Features)

        Friend Shared subscriptionType As Integer
        Friend Shared buildsUsed As Integer
        Friend Shared pagesUsed As Integer

        Friend Shared editionNameList() As String
        ''' <summary>
        ''' Display texts indexed by Features ordinal for GetFeatureString; when the array is
        ''' Nothing or too short, the member name is used instead.
        ''' </summary>
        Friend Shared featureNames() As String
        Friend Shared subscriptionNames() As String
        ''' <summary>
        ''' Read by IsProfessionalFeature; while it is Nothing, the Professional level gets only its
        ''' own marker.
        ''' </summary>
        Friend Shared professionalFeatures() As Features
        Friend Shared enterpriseFeatures() As Features

        Friend Enum LimitType
            Tables
            Pages
            Builds
        End Enum

        ''' <summary>
        ''' Add new members only at the end. GetFeatureString looks up featureNames by ordinal, so
        ''' an inserted member shifts the text of every later one (Ajax is currently 7).
        ''' </summary>
        Friend Enum Features

            ''' <summary>
            ''' Enterprise, Professional and Trial are edition markers. SetFeatures withholds the
            ''' other levels' markers from each level, so Enterprise gets its own marker, and Trial
            ''' gets its own but not Enterprise's.
            ''' </summary>
            Enterprise
            Professional
            Trial
            ActiveDirectorySecurity
            AdditionalPageStyles
            AdvanceFiltering
            SharePoint
            Ajax
            AutoTypeAhead
            Charting
            AggregateFunctions
            CodeCustomization
            Concurrency
            ContentPlaceHolderId_PlaceHolderMain
            ContentPlaceHolderId_PlaceHolderPageTitle
            DatabaseView
            DefaultTopLevelMasterPage
            DeploymentInstaller
            EmailableHeader
            EmailRecord
            EmailTable
            EncryptURL
            ExpandCollapseRow
            Export
            ForeignKeyLinks
            HideDataUntilSearched
            ImplicitForeignKey
            Import
            IncrementDecrementButton
            Migration
            MultiLevelMenu
            MultiLingual
            MultipleDB
            MultiSelectListBoxFilter
            NonDboSQLserverDB
            PanelLayout
            PrintableHeader
            PrintButton
            PrintRecord
            PrintTable
            QuickButtons
            RecordSQLserverSchemaOwner
            RefreshButton
            RememberMe
            Reporting
            RichTextEditor
            RoleBasedSecurity
            SearchEditRecord
            SearchPage
            SearchShowRecord
            Section508
            SelectEditRecord
            SelectPage
            SelectShowRecord
            SendEmail
            SourceControl
            StoredProcedure
            TabContainers
            TableInSideTablePage
            ThirdPartyControls
            Tuning
            UpdatePanels
            UseSharePointDefaultMasterPage
            VirtualForeignKey
            VirtualPrimaryKey
            WebReport
            WebReportPage
            WindowsSecurity

            CameleonTheme
            Mobile

        End Enum

        Friend Class EditionKeys
            ''' <summary>
            ''' They are Shared ReadOnly, so only a Shared initializer or Shared constructor of
            ''' EditionKeys can assign them.
            ''' </summary>
            Friend Shared ReadOnly EnterpriseKey, ProfessionalKey, TrialKey, FreeKey As String
        End Class

        Friend Class EditionNames
            Friend Const EnterpriseName As String = "Enterprise"
            Friend Const ProfessionalName As String = "Professional"
            Friend Const TrialName As String = "Trial"
            Friend Const FreeName As String = "Free"
            Friend Const SubscriberName As String = "Subscriber"
        End Class

        ''' <summary>The edition of the licence read at activation; Nothing until a licence was read.</summary>
        Friend Shared _productLevel As String

        ''' <summary>The product levels GetProductLevel returns.</summary>
        Friend Class Levels
            ''' <summary>
            ''' Each level equals the matching EditionNames text, so a level compares equal to its
            ''' edition name. Subscriber has no level.
            ''' </summary>
            Friend Const Enterprise As String = EditionNames.EnterpriseName
            Friend Const Professional As String = EditionNames.ProfessionalName
            Friend Const Trial As String = EditionNames.TrialName
            Friend Const Free As String = EditionNames.FreeName
        End Class

        ''' <summary>
        ''' Returns Nothing before a licence is read. VB compares Nothing as an empty string, so
        ''' Nothing matches none of the Levels in the checks below.
        ''' </summary>
        Friend Shared Function GetProductLevel() As String
            Return _productLevel
        End Function

        ''' <summary>
        ''' Fills featureTable for the product level: Enterprise and Trial have every feature but
        ''' the other editions' markers, Professional the Professional marker and professionalFeatures.
        ''' With enable False, or without a licence, no feature is enabled.
        ''' </summary>
        Friend Shared Sub SetFeatures(ByVal enable As Boolean)
            ' The table is built locally and assigned at the end, so featureTable keeps its old
            ' contents until every feature has an entry.
            Dim table As New System.Collections.Hashtable
            For Each f As Features In [Enum].GetValues(GetType(Features))
                Dim has As Boolean = False
                ' Free, Nothing or any unknown level matches no case and leaves has False for
                ' every feature. At Trial, for example, Features.Enterprise gets False and
                ' Features.Ajax gets True.
                Select Case _productLevel
                    Case Levels.Enterprise
                        has = f <> Features.Professional AndAlso f <> Features.Trial
                    Case Levels.Trial
                        has = f <> Features.Professional AndAlso f <> Features.Enterprise
                    Case Levels.Professional
                        has = IsProfessionalFeature(f)
                End Select
                ' With enable False every feature is stored as False, but the table is still
                ' filled, so IsFeatureEnabled finds each key.
                table(f) = enable AndAlso has
            Next
            featureTable = table
        End Sub

        Friend Shared Function IsFeatureEnabled(ByVal feature As Features) As Boolean
            ' A Hashtable indexer returns Nothing for an absent key, so a missing feature reads as
            ' off instead of throwing.
            If featureTable Is Nothing OrElse featureTable(feature) Is Nothing Then Return False
            Return CBool(featureTable(feature))
        End Function

        Friend Shared Function GetFeatureNum(ByVal feature As String) As Features
            ' Case is ignored, so "ajax" gives Features.Ajax. An unknown name makes Enum.Parse
            ' throw ArgumentException, and a numeric string parses to that ordinal.
            Return CType([Enum].Parse(GetType(Features), feature, True), Features)
        End Function

        Friend Shared Function GetFeatureString(ByVal feature As Features) As String
            ' Ajax has ordinal 7, so featureNames(7) is used when the array has at least eight
            ' entries; otherwise the text is "Ajax".
            If featureNames IsNot Nothing AndAlso feature < featureNames.Length Then Return featureNames(feature)
            Return feature.ToString()
        End Function

        ''' <summary>The Professional marker and the features listed in professionalFeatures.</summary>
        Private Shared Function IsProfessionalFeature(ByVal feature As Features) As Boolean
            ' The Professional marker counts even when professionalFeatures is Nothing or does not
            ' list it.
            Return feature = Features.Professional OrElse (professionalFeatures IsNot Nothing AndAlso Array.IndexOf(professionalFeatures, feature) >= 0)
        End Function

        ''' <summary>The edition a feature needs: Enterprise, or Professional for the Professional ones.</summary>
        Private Shared Function LevelRequired(ByVal feature As Features) As String
            If IsProfessionalFeature(feature) Then
                Return Levels.Professional
            End If
            Return Levels.Enterprise
        End Function

        ''' <summary>The text generated in place of a feature this edition does not have; "" when it has it.</summary>
        Friend Shared Function FeatureMessageForCodeGen(ByVal feature As Features, ByVal asComment As Boolean) As String
            If IsFeatureEnabled(feature) Then Return ""
            ' The message joins the display text, the required level and the edition wording. A
            ' feature such as Charting that professionalFeatures does not list names "Enterprise".
            ' With asComment the message is wrapped in <!-- -->.
            Dim msg As String = GetFeatureString(feature) & " requires the " & LevelRequired(feature) & " Edition of GalvaVik Designer."
            If asComment Then Return "<!-- " & msg & " -->"
            Return msg
        End Function

        ''' <summary>Limits apply to every edition but Enterprise and Professional, and without a licence.</summary>
        Friend Shared Function DoesLimitApply(ByVal limit As LimitType) As Boolean
            ' The limit argument is not consulted, so all three limits apply or none do. With
            ' _productLevel Nothing both comparisons are True, so limits apply.
            Return _productLevel <> Levels.Enterprise AndAlso _productLevel <> Levels.Professional
        End Function

        Friend Shared Function GetCurrentLimitValue(ByVal limit As LimitType) As Integer
            Select Case limit
                Case LimitType.Tables
                    Return tableLimit
                Case LimitType.Pages
                    Return pageLimit
                Case Else
                    Return buildLimit
            End Select
        End Function

        ''' <summary>The limit of the Free edition, as the licence's limit table gives it; 0 when it gives none.</summary>
        Friend Shared Function GetFreeLimitValue(ByVal limit As LimitType) As Integer
            If limitTable Is Nothing OrElse limitTable(limit) Is Nothing Then Return 0
            Return CInt(limitTable(limit))
        End Function

        Friend Shared Function IsWithinLimit(ByVal limit As LimitType, ByVal value As Integer) As Boolean
            If Not DoesLimitApply(limit) Then Return True
            ' A count equal to the limit passes: with pageLimit 5, a count of 5 passes and 6
            ' fails.
            Return value <= GetCurrentLimitValue(limit)
        End Function

        Friend Shared Function LimitMessage(ByVal limit As LimitType, ByVal value As Integer) As String
            ' With pageLimit 5 and value 6 the text ends "limited to 5 pages; this needs 6.", with
            ' the enum member's name lower-cased.
            Return "This edition of GalvaVik Designer is limited to " & CStr(GetCurrentLimitValue(limit)) & " " & limit.ToString().ToLowerInvariant() & "; this needs " & CStr(value) & "."
        End Function

        Friend Shared Function IsSharePointTheme(ByVal theme As String) As Boolean
            ' The match ignores case and position, so "MySharePointBlue" counts; Nothing is never
            ' a SharePoint theme.
            Return theme IsNot Nothing AndAlso theme.IndexOf("SharePoint", StringComparison.InvariantCultureIgnoreCase) >= 0
        End Function

        ''' <summary>SharePoint page styles need the SharePoint feature, Cameleon styles the CameleonTheme feature.</summary>
        Friend Shared Function IsThemeEnabled(ByVal theme As String) As Boolean
            ' SharePoint is checked first, so a theme naming both SharePoint and Cameleon follows
            ' the SharePoint feature. Any other theme, Nothing included, is allowed.
            If IsSharePointTheme(theme) Then Return IsFeatureEnabled(Features.SharePoint)
            If theme IsNot Nothing AndAlso theme.IndexOf("Cameleon", StringComparison.InvariantCultureIgnoreCase) >= 0 Then Return IsFeatureEnabled(Features.CameleonTheme)
            Return True
        End Function

        ''' <summary>A page type named as a feature (spaces left out, e.g. "Web Report Page") needs that feature.</summary>
        Friend Shared Function IsPageTypeEnabled(ByVal pageType As String) As Boolean
            Dim feature As Features
            ' Case is ignored and spaces are removed, so "Web Report Page" parses to
            ' WebReportPage. TryParse also accepts digits, so "7" maps to Ajax. Names that match
            ' no member are allowed.
            If pageType IsNot Nothing AndAlso [Enum].TryParse(pageType.Replace(" ", ""), True, feature) Then
                Return IsFeatureEnabled(feature)
            End If
            Return True
        End Function

        ''' <summary>Report panels need the WebReportPage feature.</summary>
        Friend Shared Function PanelDragDropEnabled(ByVal panelName As String) As Boolean
            ' Any name containing "report" in any case, such as "SalesReportPanel", needs the
            ' feature; all other names and Nothing pass.
            If panelName IsNot Nothing AndAlso panelName.IndexOf("Report", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                Return IsFeatureEnabled(Features.WebReportPage)
            End If
            Return True
        End Function

        Friend Shared Function PanelDragDropLevelRequired(ByVal panelName As String) As String
            ' The level is always the one WebReportPage needs, whatever panel is named; a Nothing
            ' panelName adds nothing to the text.
            Return panelName & " requires the " & LevelRequired(Features.WebReportPage) & " Edition of GalvaVik Designer."
        End Function

        ''' <summary>
        ''' True when the application has database connections and each is a database file in the
        ''' designer's "Sample Databases" (or "SampleDatabases") folder, as the connection dialog
        ''' lists them.
        ''' </summary>
        Friend Shared Function IsFreeUsingSampleDB() As Boolean
            Dim conns As ArrayList = WizardUtils.GetAppConnectionList.GetArrayList
            ' No connections, or a Nothing list, gives False, so an empty application never counts
            ' as using only sample databases.
            If conns Is Nothing OrElse conns.Count = 0 Then Return False
            Dim folders() As String = {System.IO.Path.Combine(SharedUtils.GetCodePath(), "Sample Databases"), System.IO.Path.Combine(SharedUtils.GetCodePath(), "SampleDatabases")}
            For Each conn As BaseClasses.Configuration.DatabaseConnection In conns
                Dim dbFile As String = conn.DatabaseName
                ' A single connection that is not an existing file ends the check with False;
                ' every connection must pass for True.
                If String.IsNullOrEmpty(dbFile) OrElse Not System.IO.File.Exists(dbFile) Then Return False
                ' GetFullPath resolves a relative DatabaseName against the current directory. Only
                ' the file's direct parent folder is compared, so a file in a subfolder of Sample
                ' Databases fails.
                Dim folder As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(dbFile))
                ' Trailing separators are trimmed on both sides and case is ignored, so
                ' "C:\App\sample databases\" matches "C:\App\Sample Databases".
                If Not Array.Exists(folders, Function(f) String.Equals(System.IO.Path.GetFullPath(f).TrimEnd("\"c, "/"c), folder.TrimEnd("\"c, "/"c), StringComparison.InvariantCultureIgnoreCase)) Then Return False
            Next
            Return True
        End Function

        ''' <summary>An application opened or closed makes the next table selection check the sample database again.</summary>
        Friend Shared Sub ResetSampleDB()
            SharedUtils.MustVerifyFUSD = True
        End Sub

    End Class


End Namespace
