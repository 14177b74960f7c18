Namespace Designer
    Class LicenseFeatures

        ''' <summary>
        ''' All state here is Shared, so there is one licence state for the whole process, visible
        ''' to every caller.
        ''' </summary>
        Friend Shared editionName As String
        ''' <summary>
        ''' Hashtables return Nothing for a missing key, so a feature absent from featureTable reads
        ''' as Nothing, not False.
        ''' </summary>
        Friend Shared featureTable As System.Collections.Hashtable
        Friend Shared limitTable As System.Collections.Hashtable
        Friend Shared editionTable As System.Collections.Hashtable
        Friend Shared upgradeTable As System.Collections.Hashtable
        Friend Shared enabledFeatureNames As Generic.List(Of String)
        Friend Const EditionCount As Short = 8

        Friend Shared tableLimit As Integer
        Friend Shared pageLimit As Integer
        Friend Shared buildLimit As Integer

        Friend Shared limitedFeatures() As Features

        Friend Shared licenseInfo As AA
        Friend Shared expirationDate As Date
        Friend Shared subscriptionInfo As AA
        Friend Shared subscriptionEndDate As Date
        ''' <summary>
        ''' Double, so a part day can be held, e.g. 1.5 is a day and a half.
        ''' </summary>
        Friend Shared daysLeft As Double

        Friend Shared savedFeatures As Generic.List(Of Features)

        Friend Shared subscriptionType As Integer
        Friend Shared buildsUsed As Integer
        Friend Shared pagesUsed As Integer

        Friend Shared editionNameList() As String
        Friend Shared featureNames() As String
        Friend Shared subscriptionNames() As String
        Friend Shared professionalFeatures() As Features
        Friend Shared enterpriseFeatures() As Features

        ''' <summary>
        ''' Tables, Pages and Builds go with tableLimit, pageLimit and buildLimit. Tables = 0 in
        ''' declaration order.
        ''' </summary>
        Friend Enum LimitType
            Tables
            Pages
            Builds
        End Enum

        ''' <summary>
        ''' Members are numbered from 0 in order: Enterprise = 0, Professional = 1, Trial = 2,
        ''' ActiveDirectorySecurity = 3. Add new features after CameleonTheme if these numbers are
        ''' saved anywhere, since inserting one earlier shifts every later value.
        ''' </summary>
        Friend Enum Features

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

        End Enum

        ''' <summary>
        ''' ReadOnly Shared fields can only be assigned in their declaration or a Shared
        ''' constructor, and stay fixed after that.
        ''' </summary>
        Friend Class EditionKeys
            Friend Shared ReadOnly EnterpriseKey, ProfessionalKey, TrialKey, FreeKey As String
        End Class

        ''' <summary>
        ''' Edition display names. Subscriber has no matching key in EditionKeys, and Free has no
        ''' member in Features.
        ''' </summary>
        Friend Class EditionNames
            Friend Const EnterpriseName As String = "Enterprise"
            Friend Const ProfessionalName As String = "Professional"
            Friend Const TrialName As String = "Trial"
            Friend Const FreeName As String = "Free"
            Friend Const SubscriberName As String = "Subscriber"
        End Class

    End Class
End Namespace
