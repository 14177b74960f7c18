Option Explicit On
Option Strict On

Namespace DesignerUI

''' <summary>
''' Nested types are reached through the class, e.g. EnumsLocal.NodeTypes.
''' </summary>
Friend Class EnumsLocal

    ' Layer names
    Friend Const PresentationLayerText As String = "Presentation Layer"
    Friend Const BusinessLayerText As String = "Business Layer"
    Friend Const DataAccessLayerText As String = "Data Access Layer"
    Friend Const StoredProceduresText As String = "Stored Procedures"
    ''' <summary>
    ''' This is a separate string from StoredProceduresText, so an exact comparison against one
    ''' never matches the other.
    ''' </summary>
    Friend Const StoredProceduresEnterpriseText As String = "Stored Procedures (Enterprise only)"

    ''' <summary>
    ''' Members are numbered from 0 in declaration order, e.g. Save = 0 and UpdatePanels = 15.
    ''' Inserting or moving a member renumbers every later one, which matters wherever the integer
    ''' is stored or compared.
    ''' </summary>
    Friend Enum ButtonOperations
        Save
        Delete
        Add
        Search
        Redirect
        Custom
        Export
        PDF
        Word
        Excel
        Import
        Reset
        Refresh
        Signout
        ExpandCollapseRow
        UpdatePanels
    End Enum

    ' Enum for Node Types
    Friend Enum NodeTypes
        ''' <summary>
        ''' Values follow declaration order from Invalid = 0 to HyperLink = 359. Invalid must stay
        ''' first: 0 is the default of any NodeTypes field that was never assigned, so a
        ''' TelescopeTreeNode whose NodeType was never set reads as Invalid.
        ''' </summary>
        Invalid
        RecordGen
        TableGen
        SqlTableGen
        BaseTableControl
        BaseRecordControl
        BaseApplicationTableControl
        BaseApplicationRecordControl
        BaseTableRecordControl
        ApplicationName
        PresentationLayer
        BusinessLayer
        DataAccessLayer
        StoredProceduresLayer
        Layer
        Folder
        Page
        PageClass
        BasePageClass
        ClassGroupings
        ControlGroupings
        OverridesEventsGroupings
        GeneralGroupings
        DirectoryGroupings
        SystemObject
        SystemControl
        SystemBaseRecord
        SystemBaseTable
        SystemWebControl
        TemplateControl
        UserControl
        UserControlBase
        BaseApplicationUserControl
        BaseRecord
        BaseRecordWithPK
        BaseRecordWithoutPK
        BaseVirtualRecordWithoutPK
        PhysicalRecord
        BaseTable
        BaseTableWithPK
        BaseTableWithoutPK
        BaseVirtualTableWithoutPK
        PhysicalTable
        GenRecord
        StoredProceduresSQLServerAdapter
        MicrosoftDynamicSQLAdapter
        DynamicSQLServerAdapter
        DATable
        DATables
        DATableClassWithPK
        DATableClassWithoutPK
        DARecordClassWithPK
        DARecordClassWithoutPK
        DASqlTableClassWithPK
        DASqlTableClassWithoutPK
        DATableClassGenWithPK
        DATableClassGenWithoutPK
        DARecordClassGenWithPK
        DARecordClassGenWithoutPK
        DASqlTableClassGenWithPK
        DASqlTableClassGenWithoutPK
        DAViewTableClassWithPK
        DAViewTableClassWithoutPK
        DAViewRecordClassWithPK
        DAViewRecordClassWithoutPK
        DAViewSqlTableClassWithPK
        DAViewSqlTableClassWithoutPK
        DAViewTableClassGenWithPK
        DAViewTableClassGenWithoutPK
        DAViewRecordClassGenWithPK
        DAViewRecordClassGenWithoutPK
        DAViewSqlTableClassGenWithPK
        DAViewSqlTableClassGenWithoutPK
        DAQueryVirtualTable
        DAQueryKeylessVirtualTable
        DAQueryTableClassWithPK
        DAQueryTableClassWithoutPK
        DAQuerySqlTableClassWithPK
        DAQuerySqlTableClassWithoutPK
        DAQueryTableClassGenWithPK
        DAQueryTableClassGenWithoutPK
        DAQueryVirtualRecord
        DAQueryKeylessVirtualRecord
        DAQueryRecordClassWithPK
        DAQueryRecordClassWithoutPK
        DAQueryRecordClassGenWithPK
        DAQueryRecordClassGenWithoutPK
        DAQuerySqlTableClassGenWithPK
        DAQuerySqlTableClassGenWithoutPK
        GenTable
        StoredProcedures
        Tables
        Views
        Queries
        MyRecord
        MyTable
        MySqlTable
        RecordControl
        OnApplicationEvent
        ModifyRedirectUrl
        SetDataBoundRecordInfo
        UpdateData
        IsCreateMode
        FieldControlPreSetUIDataEventHandler
        FieldControlPostSetUIDataEventHandler
        FieldControlPreGetUIDataEventHandler
        FieldControlPostGetUIDataEventHandler
        FieldControlPreSetUIData
        FieldControlPostSetUIDataData
        FieldControlPreGetUIData
        FieldControlPostGetUIData
        InitializeFieldControl
        ValidatorInitialized
        ValidateData
        ValidateCheckSum
        GetFieldValue
        GetFieldValueString
        ExportFieldData
        GetFieldListItems
        CreateForeignKeyValueListItems
        CreateFieldValueListItems
        SetFieldValueString
        SetFieldValue
        SetRecordWorkflowState
        GetRecord
        GetTable
        GetField
        GetContainer
        TableViewOrQuery
        DotNetPage
        BasePage
        CustomBasePage
        MyPage
        MyBasePage
        BaseControl
        TableControl
        MyTableControl
        MyHierarchy
        PropertyPage
        PropertyTC
        PropertyRC
        PropertyFieldValue
        PropertyButton
        PropertyCategoryFilter
        PropertySearchFilter
        PropertyLabels
        PropertyLiterals
        PropertyFieldSort
        PropertyHtml
        PropertyMenu
        PropertyRadioButton
        PropertyFieldFilter
        OverridesPage
        OverridesTC
        OverridesRC
        OverridesTableControl
        OverridesRecordControl
        OverridesFieldValue
        OverridesButton
        OverridesCategoryFilter
        OverridesSearchFilter
        OverridesLabels
        OverridesLiterals
        OverridesFieldSort
        OverridesHtml
        OverridesMenu
        OverridesRadioButton
        OverridesFieldFilter
        EventsPage
        EventsTC
        EventsRC
        EventsTableControl
        EventsRecordControl
        EventsFieldValue
        EventsButton
        EventsCategoryFilter
        EventsSearchFilter
        EventsLabels
        EventsLiterals
        EventsFieldSort
        EventsFieldValueLiteral
        EventsHtml
        EventsMenu
        EventsRadioButton
        EventsFieldFilter
        Control
        OverridableFunctions
        PageLoadingTime
        PageRunningTime
        PageUnloadingTime
        Events
        Functions
        Fields
        DAFields
        OnPreGetUIData
        OnSaveData
        OnPostGetUIData
        Page_Unload_EndTransaction
        CloseWindow
        LabelsAndLiterals
        Labels
        Label
        FieldValueLabel
        LabelDotNet
        Button
        ButtonBase
        ButtonDotNet
        ButtonGalvaVik
        LinkButton
        ListControl
        LinkButtonDotNet
        PushButton
        PushButtonDotNet
        ImageButton
        ImageButtonDotNet
        Image
        Record
        Table
        SqlTable
        SqlView
        View
        Query
        SqlQuery
        FieldValue
        FieldFilter
        Literals
        FieldValueLiteral
        LiteralDotNet
        LiteralGalvaVik
        LabelGalvaVik
        CheckBoxDotNet
        CheckBox
        BaseCheckBox
        FieldValueCheckBox
        TextBoxDotNet
        TextBox
        BaseTextBox
        FieldValueTextBox
        ListBox
        ListBoxDotNet
        FieldValueListBox
        FieldValueDropDownlist
        DropdownDotNet
        DropDownGalvaVik
        DotNetHTMLControl
        DotNetHTMLInputControl
        GalvavikInputFile
        Dropdown
        FieldSort
        Other
        FieldFilters
        CategoryFilter
        SearchFilter
        RangeFilter
        BaseFieldFilter
        BaseFilter
        Html
        RadioButton
        RadioButtonDotNet
        RadioButtonGalvaVik
        Pagination
        Text
        Header
        Footer
        Menu
        Images
        CommonlyCalledFunctions
        RarelyCalledFunctions
        FormatValue
        ResetInitialValue
        InitialValue
        IsInitialValueCurrentValue
        CurrentValue
        GetSessionNavigationHistory
        IsUpdatesSessionNavigationHistory
        UpdateSessionNavigationHistory
        RemoveCurrentRequestFromSessionNavigationHistory
        RedirectAfterEvent
        SetResponseUncacheable
        Authorize
        EnforceSSL
        RedirectBack
        RedirectToLoginPage
        RedirectToDefaultPage
        RedirectToErrorPage
        RedirectToForbiddenPage
        RedirectToSSLPage
        RegisterClientScript
        RegisterClientFocusScript
        IsReRequest
        ReDataBind
        FindControlRecursively
        LogUnhandledException
        BindingHierarchyParent
        Page_Load_DataBindReRequest
        LoadPageStateFromFile
        LoadPageStateFromCache
        LoadPageStateFromString
        LoadDataAccessSettings
        Page_Init_InitSystem
        Page_Load_InitPageSettings
        OnPreSetUIData
        Page_PreRender_DataBindOnPostBack
        OnPostSetUIData
        BasePage_PreRender
        SavePageStateToFile
        SavePageStateToString
        SavePageStateToCache
        PostSetUIData
        PreSetUIData
        GalvaVikPostBackRedirectEvent
        GalvaVikPrePostBackRedirectEvent
        PostGetUIData
        PreGetUIData
        Init
        Load
        DataBinding
        PreRender
        Unload
        Disposed
        OnDataBinding
        GetDataReader
        CreateNewDataReader
        InitializeDataReader
        InitializeDataReaderFilter
        InitializeDataReaderSortBy
        InitializeDataReaderAlwaysSortBy
        ResetFilterControls
        IsRecordControlDeleted
        ClearLoadedRecordData
        SetLoadedRecordData
        GetSelectedRecordComponent
        AddRecord
        DeleteRecordControl
        DataReader_QueryChanged
        Page_Load_EnsureDataReader
        Page_PreRender_EnsureDataCurrent
        Page_Init_HandlePagePreRenderEvent
        ExportData
        DataReaderChanged
        DatReaderCreated
        ApplicationEvent
        PostChangePageIndex
        PreChangePageIndex
        PostChangePageSize
        RecordControlAdded
        RecordControlDeleted
        RecordDataChanged
        Noninsertable
        DatabaseConnection
        DynamicEventPage
        DynamicOverridePage
        DynamicEventTC
        DynamicOverrideTC
        DynamicEventRC
        DynamicOverrideRC
        DynamicNonInsertablePage
        DynamicNonInsertableTC
        DynamicNonInsertableRC
        ''' <summary>
        ''' Add new node types after HyperLink. Inserting a member earlier shifts the value of every
        ''' member that follows it.
        ''' </summary>
        HyperLink
    End Enum

    ''' <summary>
    ''' The CA1812 suppression applies to this class only and has no effect at run time.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> Friend Class TelescopeTreeNode
        Inherits System.Windows.Forms.TreeNode

        ''' <summary>
        ''' NodeObject is untyped, so with Option Strict On readers need an explicit cast.
        ''' DirectCast throws InvalidCastException if the stored object is of another type.
        ''' </summary>
        Friend NodeObject As Object
        Friend NodeType As NodeTypes
        ''' <summary>
        ''' NodeKey is Nothing until assigned. It is separate from the inherited TreeNode Name and
        ''' Text.
        ''' </summary>
        Friend NodeKey As String
    End Class

    ''' <summary>
    ''' Members are numbered from 0 in declaration order, NTier = 0 through
    ''' SprocLayer_StoredProcedures = 13. Reordering them changes any stored or compared value.
    ''' </summary>
    Friend Enum TelescopeLevels
        NTier
        Layers_PresentationLayer
        Layers_BusinessLayer
        Layers_DatabaseLayer
        Layers_StoredProcedureLayer
        PresLayer_Pages
        PresLayer_PageAndControls
        PresLayer_OverridesEventsAndProperties
        DBLayer_TablesAndViews
        DBLayer_Classes
        DBLayer_MethodsAndFields
        BusinessLayer_Classes
        BusinessLayer_MethodsAndFields
        SprocLayer_StoredProcedures
    End Enum

End Class

    Friend Class CodeTelescope
        ''' <summary>
        ''' Each folder starts and ends with a backslash, so plain concatenation needs a root
        ''' without a trailing backslash. For example "C:\Site" &amp; HtmlFolder gives
        ''' "C:\Site\DesignerUI\CodeTelescope\Html\", and a file name can then be appended directly.
        ''' Path.Combine(root, HtmlFolder) returns HtmlFolder alone, because a leading backslash
        ''' counts as rooted.
        ''' </summary>
        Friend Const HtmlFolder As String = "\DesignerUI\CodeTelescope\Html\"
        Friend Const ImagesFolder As String = "\DesignerUI\CodeTelescope\Images\"
        Friend Const XmlFolder As String = "\DesignerUI\CodeTelescope\XML\"
        Friend Const TelescopeFolder As String = "\DesignerUI\CodeTelescope\"
        ''' <summary>
        ''' rootPath starts as Nothing, and concatenating Nothing with a folder yields just the
        ''' folder.
        ''' </summary>
        Friend rootPath As String
        Friend config As DesignerConfig
        Friend htmlPath As String
        Friend xmlPath As String
        Friend tree As TelescopeTree
        Friend presentationLayer As PresentationLayerView
        Friend businessLayer As BusinessLayerView
        Friend dataAccessLayer As DataAccessLayerView
        Friend storedProceduresLayer As StoredProceduresLayerView
    End Class

End Namespace
