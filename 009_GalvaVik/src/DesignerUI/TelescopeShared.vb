' Converts telescope levels between string names, display labels and resource file names, and
' defines the enums and the tree node type that go with them. TelescopeLevelFromString turns a
' name into a TelescopeLevels value, which ItemName or ItemDescription then turns into a label or
' a .gif/.htm file name; the string overload of ItemDescription chains the two steps.
' TelescopeTreeNode keeps two texts per node: a full text behind its shadowed Text property, and
' the displayed text held by the base TreeNode. The nested classes at the end list, per layer, the
' levels offered in order, with First as the starting level.
Imports System.Windows.Forms

Namespace DesignerUI
''' <summary>
''' Groups shared lookups and nested types. It has no instance state, so its members are used
''' through the class name.
''' </summary>
Friend Class TelescopeShared
    ''' <summary>
    ''' Display labels returned by ItemName for the four Layers_* levels. StoredProcedure_Layer is
    ''' also returned by ItemDescription when the stored-procedure license feature is enabled.
    ''' </summary>
    Friend Const Presentation_Layer As String = "Presentation Layer"
    Friend Const Business_Layer As String = "Business Layer"
    Friend Const DataAccess_Layer As String = "Data Access Layer"
    Friend Const StoredProcedure_Layer As String = "Stored Procedures"

    ''' <summary>
    ''' Compares level against each enum member's ToString name, so renaming a member changes which
    ''' strings are accepted. Example: "PresLayer_Pages" returns PresLayer_Pages (value 5). Names
    ''' with no case, including "BusinessLayer_Classes" and "BusinessLayer_MethodsAndFields", reach
    ''' Case Else and throw.
    ''' </summary>
    Friend Shared ReadOnly Property TelescopeLevelFromString(ByVal level As String) As TelescopeShared.TelescopeLevels
        Get
            Select Case level
                ' "ApplicationName" is not a TelescopeLevels member; it is accepted as an alias
                ' and returns the presentation layer level (1).
                Case "ApplicationName"
                    Return TelescopeLevels.Layers_PresentationLayer
                ' Example: "NTier" returns NTier (0). The ordering of the cases does not matter,
                ' because every member name is distinct.
                Case TelescopeLevels.NTier.ToString
                    Return TelescopeLevels.NTier
                Case TelescopeLevels.Layers_PresentationLayer.ToString
                    Return TelescopeLevels.Layers_PresentationLayer
                Case TelescopeLevels.Layers_BusinessLayer.ToString
                    Return TelescopeLevels.Layers_BusinessLayer
                Case TelescopeLevels.Layers_DatabaseLayer.ToString
                    Return TelescopeLevels.Layers_DatabaseLayer
                Case TelescopeLevels.Layers_StoredProcedureLayer.ToString
                    Return TelescopeLevels.Layers_StoredProcedureLayer
                Case TelescopeLevels.PresLayer_Pages.ToString
                    Return TelescopeLevels.PresLayer_Pages
                Case TelescopeLevels.PresLayer_PageAndControls.ToString
                    Return TelescopeLevels.PresLayer_PageAndControls
                Case TelescopeLevels.PresLayer_OverridesEventsAndProperties.ToString
                    Return TelescopeLevels.PresLayer_OverridesEventsAndProperties
                Case TelescopeLevels.DBLayer_Classes.ToString()
                    Return TelescopeLevels.DBLayer_Classes
                Case TelescopeLevels.DBLayer_TablesAndViews.ToString()
                    Return TelescopeLevels.DBLayer_TablesAndViews
                Case TelescopeLevels.DBLayer_MethodsAndFields.ToString()
                    Return TelescopeLevels.DBLayer_MethodsAndFields
                Case TelescopeLevels.SprocLayer_StoredProcedures.ToString()
                    Return TelescopeLevels.SprocLayer_StoredProcedures
                ' Unlisted names throw a general Exception that carries the rejected text. A
                ' caller that must tolerate unknown names has to catch it, and the string overload
                ' of ItemDescription does not.
                Case Else
                    Throw New Exception("Invalid telescope level:" + level.ToString)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns one of the four layer labels for the Layers_* levels. There is no Case Else, so
    ''' every other level, such as NTier or PresLayer_Pages, leaves the getter without a Return and
    ''' yields Nothing.
    ''' </summary>
    Friend Shared ReadOnly Property ItemName(ByVal item As TelescopeShared.TelescopeLevels) As String
        Get
            Select Case item
                Case TelescopeLevels.Layers_PresentationLayer
                    Return Presentation_Layer
                Case TelescopeLevels.Layers_BusinessLayer
                    Return Business_Layer
                Case TelescopeLevels.Layers_DatabaseLayer
                    Return DataAccess_Layer
                Case TelescopeLevels.Layers_StoredProcedureLayer
                    Return StoredProcedure_Layer
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Depending on the level, returns a .gif icon file name, a .htm file name, or plain label text
    ''' for the stored-procedure layer. Levels without a case, including Layers_BusinessLayer, get
    ''' Nothing through Case Else. Callers therefore cannot assume the result is a file name, or
    ''' that it is non-empty.
    ''' </summary>
    Friend Shared ReadOnly Property ItemDescription(ByVal item As TelescopeShared.TelescopeLevels) As String
        Get
            Select Case item
                Case TelescopeLevels.NTier
                    Return "CodeTelescopeIconNTier.gif"
                Case TelescopeLevels.Layers_PresentationLayer
                    Return "Tier_1_The_Presentation_Layer.htm"
                Case TelescopeLevels.Layers_DatabaseLayer
                    Return "Tier_3_The_Database_Layer.htm"
                Case TelescopeLevels.Layers_StoredProcedureLayer
                    ' The result depends on the StoredProcedure license feature: when it is
                    ' enabled, the plain StoredProcedure_Layer label is returned; otherwise a
                    ' label marked as Enterprise only is returned.
                    If Designer.LicenseFeatures.IsFeatureEnabled(Designer.LicenseFeatures.Features.StoredProcedure) Then
                        Return StoredProcedure_Layer
                    Else
                        Return "Stored Procedures (Enterprise only)"
                    End If
                Case TelescopeLevels.PresLayer_Pages
                    Return "CodeTelescopeIconPresentationLayerPages.gif"
                Case TelescopeLevels.PresLayer_PageAndControls
                    Return "CodeTelescopeIconPresentationLayerClassesControls.gif"
                Case TelescopeLevels.PresLayer_OverridesEventsAndProperties
                    Return "CodeTelescopeIconPresentationLayerEventsOverridesProperties.gif"
                Case TelescopeLevels.DBLayer_TablesAndViews
                    Return "CodeTelescopeIconDataAccessLayerTablesViews.gif"
                Case TelescopeLevels.DBLayer_Classes
                    Return "CodeTelescopeIconDataAccessLayerClasses.gif"
                Case TelescopeLevels.DBLayer_MethodsAndFields
                    Return "CodeTelescopeIconDataAccessLayerFunctions.gif"
                Case TelescopeLevels.SprocLayer_StoredProcedures
                    Return "CodeTelescopeIconStoredProcedures.gif"
                ' The two business-layer levels return the same icon file names as DBLayer_Classes
                ' and DBLayer_MethodsAndFields, so changing those names affects both layers.
                Case TelescopeLevels.BusinessLayer_Classes
                    Return "CodeTelescopeIconDataAccessLayerClasses.gif"
                Case TelescopeLevels.BusinessLayer_MethodsAndFields
                    Return "CodeTelescopeIconDataAccessLayerFunctions.gif"
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    ''' <summary>
    ''' This string overload parses the name with TelescopeLevelFromString first, so an unrecognised
    ''' name throws rather than returning Nothing. Example: "ApplicationName" parses to
    ''' Layers_PresentationLayer and yields "Tier_1_The_Presentation_Layer.htm".
    ''' </summary>
    Friend Shared ReadOnly Property ItemDescription(ByVal item As String) As String
        Get
            Return ItemDescription(TelescopeLevelFromString(item))
        End Get
    End Property

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum TelescopeLevels
        NTier = 0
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


    ''' <summary>
    ''' A TreeNode that carries a NodeTypes category, a string Value and an arbitrary AdditionalInfo
    ''' object. It keeps its full text separate from the text that the base TreeNode shows.
    ''' </summary>
    Friend Class TelescopeTreeNode
        Inherits TreeNode

        ''' <summary>
        ''' Holds the full node text returned by the shadowed Text property. The base TreeNode.Text
        ''' holds the displayed text, and the two can differ.
        ''' </summary>
        Private _ShadowText As String = ""

        ''' <summary>
        ''' Stores the given text as the full text, then sets the displayed base text. When
        ''' IsTableUniqueName accepts the text, the displayed text comes from
        ''' GetDatabaseAndTableDisplayText; otherwise it is the text itself. When value is omitted,
        ''' Value becomes the NodeTypes name; for example, NodeTypes.Page gives "Page".
        ''' </summary>
        Friend Sub New(ByVal text As String, ByVal type As NodeTypes, Optional ByVal value As String = Nothing, Optional ByVal additionalInfo As Object = Nothing)
            MyBase.New(text)
            Me.Type = type
            _ShadowText = text
            ' MyBase.New(text) has already set the base text, and this step overwrites it with the
            ' display form when the text is a unique table name, while _ShadowText keeps the
            ' original.
            If Designer.TableNamingManager.IsTableUniqueName(text) Then
                MyBase.Text = Designer.TableNamingManager.GetDatabaseAndTableDisplayText(text)
            Else
                MyBase.Text = text
            End If

            If IsNothing(value) Then
                Me.Value = type.ToString()
            Else
                Me.Value = value
            End If
            ' AdditionalInfo is stored as passed, and it stays Nothing when the optional argument
            ' is omitted.
            Me.AdditionalInfo = additionalInfo
        End Sub

        ''' <summary>
        ''' Sets both texts at once: text becomes the full text read through Text, and baseText
        ''' becomes the text the TreeView displays. Assigning Me.Text alone never changes what is
        ''' displayed.
        ''' </summary>
        Public Sub SetText(ByVal text As String, ByVal baseText As String)
            Me.Text = text
            MyBase.Text = baseText
        End Sub

        ''' <summary>
        ''' This property shadows TreeNode.Text rather than overriding it, so the text a caller gets
        ''' depends on the reference type. A TelescopeTreeNode variable reads _ShadowText, while a
        ''' TreeNode variable, such as one taken from a Nodes collection, reads the displayed base
        ''' text.
        ''' </summary>
        Public Shadows Property Text() As String
            Get
                Return _ShadowText
            End Get
            Set(ByVal value As String)
                _ShadowText = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the base parent cast to TelescopeTreeNode, or Nothing for a root node. The tree
        ''' must be built only from TelescopeTreeNode instances, because a plain TreeNode parent
        ''' makes CType throw InvalidCastException.
        ''' </summary>
        Public Shadows ReadOnly Property Parent() As TelescopeTreeNode
            Get
                If MyBase.Parent Is Nothing Then
                    Return Nothing
                End If
                Return CType(MyBase.Parent, TelescopeTreeNode)
            End Get
        End Property

        ''' <summary>
        ''' Untyped payload taken from the constructor's optional argument. Readers must know what
        ''' was stored there and cast it back themselves.
        ''' </summary>
        Private _additionalInfo As Object
        Friend Property AdditionalInfo() As Object
            Get
                Return _additionalInfo
            End Get
            Set(ByVal value As Object)
                _additionalInfo = value
            End Set
        End Property

        ''' <summary>
        ''' The node's category. When no value is passed to the constructor, its name also becomes
        ''' the default Value text.
        ''' </summary>
        Private _type As NodeTypes
        Friend Property Type() As NodeTypes
            Get
                Return _type
            End Get
            Set(ByVal value As NodeTypes)
                _type = value
            End Set
        End Property

        ''' <summary>
        ''' String identifier for the node. It defaults to the NodeTypes name, so two nodes of the
        ''' same type created without a value share the same Value.
        ''' </summary>
        Private _value As String
        Friend Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Save is 0 and the rest count up in order, so Custom is 5, Excel is 9 and UpdatePanels is 15.
    ''' Export and Import are written in brackets as escaped identifiers.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum ButtonOperations
        Save = 0
        Delete
        Add
        Search
        Redirect
        Custom
        [Export]
        PDF
        Word
        Excel
        [Import]
        Reset
        Refresh
        Signout
        ExpandCollapseRow
        UpdatePanels
    End Enum

    ''' <summary>
    ''' Each member has an explicit value running from 0 to 359 with no gaps, so existing numbers
    ''' stay fixed if members are added at 360 and beyond. Invalid = 0 is also the value a NodeTypes
    ''' field holds before it is assigned. TelescopeTreeNode uses a member's name as its default
    ''' Value string.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum NodeTypes
        Invalid = 0
        RecordGen = 1
        TableGen = 2
        SqlTableGen = 3
        BaseTableControl = 4
        BaseRecordControl = 5
        BaseApplicationTableControl = 6
        BaseApplicationRecordControl = 7
        BaseTableRecordControl = 8
        ApplicationName = 9
        ''' <summary>
        ''' These layer members are numbered differently from the TelescopeLevels layers:
        ''' PresentationLayer is 10 here, but Layers_PresentationLayer is 1 there. Converting
        ''' between the two enums by number therefore gives unrelated members.
        ''' </summary>
        PresentationLayer = 10
        BusinessLayer = 11
        DataAccessLayer = 12
        StoredProceduresLayer = 13
        Layer = 14
        Folder = 15
        Page = 16
        PageClass = 17
        BasePageClass = 18
        ClassGroupings = 19
        ControlGroupings = 20
        OverridesEventsGroupings = 21
        GeneralGroupings = 22
        DirectoryGroupings = 23
        SystemObject = 24
        SystemControl = 25
        SystemBaseRecord = 26
        SystemBaseTable = 27
        SystemWebControl = 28
        TemplateControl = 29
        UserControl = 30
        UserControlBase = 31
        BaseApplicationUserControl = 32
        BaseRecord = 33
        BaseRecordWithPK = 34
        BaseRecordWithoutPK = 35
        BaseVirtualRecordWithoutPK = 36
        PhysicalRecord = 37
        BaseTable = 38
        BaseTableWithPK = 39
        BaseTableWithoutPK = 40
        BaseVirtualTableWithoutPK = 41
        PhysicalTable = 42
        GenRecord = 43
        StoredProceduresSQLServerAdapter = 44
        MicrosoftDynamicSQLAdapter = 45
        DynamicSQLServerAdapter = 46
        DATable = 47
        DATables = 48
        DATableClassWithPK = 49
        DATableClassWithoutPK = 50
        DARecordClassWithPK = 51
        DARecordClassWithoutPK = 52
        DASqlTableClassWithPK = 53
        DASqlTableClassWithoutPK = 54
        DATableClassGenWithPK = 55
        DATableClassGenWithoutPK = 56
        DARecordClassGenWithPK = 57
        DARecordClassGenWithoutPK = 58
        DASqlTableClassGenWithPK = 59
        DASqlTableClassGenWithoutPK = 60
        DAViewTableClassWithPK = 61
        DAViewTableClassWithoutPK = 62
        DAViewRecordClassWithPK = 63
        DAViewRecordClassWithoutPK = 64
        DAViewSqlTableClassWithPK = 65
        DAViewSqlTableClassWithoutPK = 66
        DAViewTableClassGenWithPK = 67
        DAViewTableClassGenWithoutPK = 68
        DAViewRecordClassGenWithPK = 69
        DAViewRecordClassGenWithoutPK = 70
        DAViewSqlTableClassGenWithPK = 71
        DAViewSqlTableClassGenWithoutPK = 72
        DAQueryVirtualTable = 73
        DAQueryKeylessVirtualTable = 74
        DAQueryTableClassWithPK = 75
        DAQueryTableClassWithoutPK = 76
        DAQuerySqlTableClassWithPK = 77
        DAQuerySqlTableClassWithoutPK = 78
        DAQueryTableClassGenWithPK = 79
        DAQueryTableClassGenWithoutPK = 80
        DAQueryVirtualRecord = 81
        DAQueryKeylessVirtualRecord = 82
        DAQueryRecordClassWithPK = 83
        DAQueryRecordClassWithoutPK = 84
        DAQueryRecordClassGenWithPK = 85
        DAQueryRecordClassGenWithoutPK = 86
        DAQuerySqlTableClassGenWithPK = 87
        DAQuerySqlTableClassGenWithoutPK = 88
        GenTable = 89
        StoredProcedures = 90
        Tables = 91
        Views = 92
        Queries = 93
        MyRecord = 94
        MyTable = 95
        MySqlTable = 96
        RecordControl = 97
        OnApplicationEvent = 98
        ModifyRedirectUrl = 99
        SetDataBoundRecordInfo = 100
        UpdateData = 101
        IsCreateMode = 102
        FieldControlPreSetUIDataEventHandler = 103
        FieldControlPostSetUIDataEventHandler = 104
        FieldControlPreGetUIDataEventHandler = 105
        FieldControlPostGetUIDataEventHandler = 106
        FieldControlPreSetUIData = 107
        FieldControlPostSetUIDataData = 108
        FieldControlPreGetUIData = 109
        FieldControlPostGetUIData = 110
        InitializeFieldControl = 111
        ValidatorInitialized = 112
        ValidateData = 113
        ValidateCheckSum = 114
        GetFieldValue = 115
        GetFieldValueString = 116
        ExportFieldData = 117
        GetFieldListItems = 118
        CreateForeignKeyValueListItems = 119
        CreateFieldValueListItems = 120
        SetFieldValueString = 121
        SetFieldValue = 122
        SetRecordWorkflowState = 123
        GetRecord = 124
        GetTable = 125
        GetField = 126
        GetContainer = 127
        TableViewOrQuery = 128
        DotNetPage = 129
        BasePage = 130
        CustomBasePage = 131
        MyPage = 132
        MyBasePage = 133
        BaseControl = 134
        TableControl = 135
        MyTableControl = 136
        MyHierarchy = 137
        PropertyPage = 138
        PropertyTC = 139
        PropertyRC = 140
        PropertyFieldValue = 141
        PropertyButton = 142
        PropertyCategoryFilter = 143
        PropertySearchFilter = 144
        PropertyLabels = 145
        PropertyLiterals = 146
        PropertyFieldSort = 147
        PropertyHtml = 148
        PropertyMenu = 149
        PropertyRadioButton = 150
        PropertyFieldFilter = 151
        OverridesPage = 152
        OverridesTC = 153
        OverridesRC = 154
        OverridesTableControl = 155
        OverridesRecordControl = 156
        OverridesFieldValue = 157
        OverridesButton = 158
        OverridesCategoryFilter = 159
        OverridesSearchFilter = 160
        OverridesLabels = 161
        OverridesLiterals = 162
        OverridesFieldSort = 163
        OverridesHtml = 164
        OverridesMenu = 165
        OverridesRadioButton = 166
        OverridesFieldFilter = 167
        EventsPage = 168
        EventsTC = 169
        EventsRC = 170
        EventsTableControl = 171
        EventsRecordControl = 172
        EventsFieldValue = 173
        EventsButton = 174
        EventsCategoryFilter = 175
        EventsSearchFilter = 176
        EventsLabels = 177
        EventsLiterals = 178
        EventsFieldSort = 179
        EventsFieldValueLiteral = 180
        EventsHtml = 181
        EventsMenu = 182
        EventsRadioButton = 183
        EventsFieldFilter = 184
        Control = 185
        OverridableFunctions = 186
        PageLoadingTime = 187
        PageRunningTime = 188
        PageUnloadingTime = 189
        Events = 190
        Functions = 191
        Fields = 192
        DAFields = 193
        OnPreGetUIData = 194
        OnSaveData = 195
        OnPostGetUIData = 196
        Page_Unload_EndTransaction = 197
        CloseWindow = 198
        LabelsAndLiterals = 199
        Labels = 200
        Label = 201
        FieldValueLabel = 202
        LabelDotNet = 203
        Button = 204
        ButtonBase = 205
        ButtonDotNet = 206
        ButtonGalvaVik = 207
        LinkButton = 208
        ListControl = 209
        LinkButtonDotNet = 210
        PushButton = 211
        PushButtonDotNet = 212
        ImageButton = 213
        ImageButtonDotNet = 214
        Image = 215
        Record = 216
        Table = 217
        SqlTable = 218
        SqlView = 219
        View = 220
        Query = 221
        SqlQuery = 222
        FieldValue = 223
        FieldFilter = 224
        Literals = 225
        FieldValueLiteral = 226
        LiteralDotNet = 227
        LiteralGalvaVik = 228
        LabelGalvaVik = 229
        CheckBoxDotNet = 230
        CheckBox = 231
        BaseCheckBox = 232
        FieldValueCheckBox = 233
        TextBoxDotNet = 234
        TextBox = 235
        BaseTextBox = 236
        FieldValueTextBox = 237
        ListBox = 238
        ListBoxDotNet = 239
        FieldValueListBox = 240
        FieldValueDropDownlist = 241
        DropdownDotNet = 242
        DropDownGalvaVik = 243
        DotNetHTMLControl = 244
        DotNetHTMLInputControl = 245
        GalvavikInputFile = 246
        Dropdown = 247
        FieldSort = 248
        Other = 249
        FieldFilters = 250
        CategoryFilter = 251
        SearchFilter = 252
        RangeFilter = 253
        BaseFieldFilter = 254
        BaseFilter = 255
        Html = 256
        RadioButton = 257
        RadioButtonDotNet = 258
        RadioButtonGalvaVik = 259
        Pagination = 260
        Text = 261
        Header = 262
        Footer = 263
        Menu = 264
        Images = 265
        CommonlyCalledFunctions = 266
        RarelyCalledFunctions = 267
        FormatValue = 268
        ResetInitialValue = 269
        InitialValue = 270
        IsInitialValueCurrentValue = 271
        CurrentValue = 272
        GetSessionNavigationHistory = 273
        IsUpdatesSessionNavigationHistory = 274
        UpdateSessionNavigationHistory = 275
        RemoveCurrentRequestFromSessionNavigationHistory = 276
        RedirectAfterEvent = 277
        SetResponseUncacheable = 278
        Authorize = 279
        EnforceSSL = 280
        RedirectBack = 281
        RedirectToLoginPage = 282
        RedirectToDefaultPage = 283
        RedirectToErrorPage = 284
        RedirectToForbiddenPage = 285
        RedirectToSSLPage = 286
        RegisterClientScript = 287
        RegisterClientFocusScript = 288
        IsReRequest = 289
        ReDataBind = 290
        FindControlRecursively = 291
        LogUnhandledException = 292
        BindingHierarchyParent = 293
        Page_Load_DataBindReRequest = 294
        LoadPageStateFromFile = 295
        LoadPageStateFromCache = 296
        LoadPageStateFromString = 297
        LoadDataAccessSettings = 298
        Page_Init_InitSystem = 299
        Page_Load_InitPageSettings = 300
        OnPreSetUIData = 301
        Page_PreRender_DataBindOnPostBack = 302
        OnPostSetUIData = 303
        BasePage_PreRender = 304
        SavePageStateToFile = 305
        SavePageStateToString = 306
        SavePageStateToCache = 307
        PostSetUIData = 308
        PreSetUIData = 309
        GalvaVikPostBackRedirectEvent = 310
        GalvaVikPrePostBackRedirectEvent = 311
        PostGetUIData = 312
        PreGetUIData = 313
        Init = 314
        Load = 315
        DataBinding = 316
        PreRender = 317
        Unload = 318
        Disposed = 319
        OnDataBinding = 320
        GetDataReader = 321
        CreateNewDataReader = 322
        InitializeDataReader = 323
        InitializeDataReaderFilter = 324
        InitializeDataReaderSortBy = 325
        InitializeDataReaderAlwaysSortBy = 326
        ResetFilterControls = 327
        IsRecordControlDeleted = 328
        ClearLoadedRecordData = 329
        SetLoadedRecordData = 330
        GetSelectedRecordComponent = 331
        AddRecord = 332
        DeleteRecordControl = 333
        DataReader_QueryChanged = 334
        Page_Load_EnsureDataReader = 335
        Page_PreRender_EnsureDataCurrent = 336
        Page_Init_HandlePagePreRenderEvent = 337
        ExportData = 338
        DataReaderChanged = 339
        DatReaderCreated = 340
        ApplicationEvent = 341
        PostChangePageIndex = 342
        PreChangePageIndex = 343
        PostChangePageSize = 344
        RecordControlAdded = 345
        RecordControlDeleted = 346
        RecordDataChanged = 347
        Noninsertable = 348
        DatabaseConnection = 349
        DynamicEventPage = 350
        DynamicOverridePage = 351
        DynamicEventTC = 352
        DynamicOverrideTC = 353
        DynamicEventRC = 354
        DynamicOverrideRC = 355
        DynamicNonInsertablePage = 356
        DynamicNonInsertableTC = 357
        DynamicNonInsertableRC = 358
        HyperLink = 359
    End Enum

    ''' <summary>
    ''' Lists the four layer levels in display order, presentation through stored procedures. First
    ''' is the same level as element 0 of All.
    ''' </summary>
    Friend Class Layers
        Friend Shared ReadOnly Property First() As TelescopeLevels
            Get
                Return TelescopeLevels.Layers_PresentationLayer
            End Get
        End Property

        ''' <summary>
        ''' Builds a new ArrayList on every read, so a caller may change the returned list without
        ''' affecting later reads. The items are boxed TelescopeLevels values and need a cast when
        ''' read back.
        ''' </summary>
        Friend Shared ReadOnly Property All() As ArrayList
            Get
                Dim a As New ArrayList
                a.Add(TelescopeLevels.Layers_PresentationLayer)
                a.Add(TelescopeLevels.Layers_BusinessLayer)
                a.Add(TelescopeLevels.Layers_DatabaseLayer)
                a.Add(TelescopeLevels.Layers_StoredProcedureLayer)
                Return a
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Data-access levels in order: NTier, then DBLayer_TablesAndViews. First matches element 0 of
    ''' All.
    ''' </summary>
    Friend Class DataAccessMagnifications
        Friend Shared ReadOnly Property First() As TelescopeLevels
            Get
                Return TelescopeLevels.NTier
            End Get
        End Property

        Friend Shared ReadOnly Property All() As ArrayList
            Get
                ' Each read returns a fresh two-item list, so index 0 is always NTier and index 1
                ' is always DBLayer_TablesAndViews.
                Dim a As New ArrayList
                a.Add(TelescopeLevels.NTier)
                a.Add(TelescopeLevels.DBLayer_TablesAndViews)
                Return a
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Presentation levels in order: NTier, PresLayer_Pages, then PresLayer_PageAndControls. The
    ''' names of these entries all parse back through TelescopeLevelFromString.
    ''' </summary>
    Friend Class PresentationMagnifications
        Friend Shared ReadOnly Property First() As TelescopeLevels
            Get
                Return TelescopeLevels.NTier
            End Get
        End Property

        Friend Shared ReadOnly Property All() As ArrayList
            Get
                Dim a As New ArrayList
                a.Add(TelescopeLevels.NTier)
                a.Add(TelescopeLevels.PresLayer_Pages)
                a.Add(TelescopeLevels.PresLayer_PageAndControls)
                Return a
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Business-layer levels in order: NTier, then BusinessLayer_Classes. Because
    ''' BusinessLayer_Classes is not among the names TelescopeLevelFromString accepts, passing its
    ''' ToString() there throws.
    ''' </summary>
    Friend Class BusinessMagnifications
        Friend Shared ReadOnly Property First() As TelescopeLevels
            Get
                Return TelescopeLevels.NTier
            End Get
        End Property

        Friend Shared ReadOnly Property All() As ArrayList
            Get
                Dim a As New ArrayList
                a.Add(TelescopeLevels.NTier)
                a.Add(TelescopeLevels.BusinessLayer_Classes)
                Return a
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Stored-procedure levels in order: NTier, then SprocLayer_StoredProcedures. Like the other
    ''' magnification lists, this one starts at NTier, while Layers starts at the presentation
    ''' layer.
    ''' </summary>
    Friend Class StoredProcedureMagnifications
        Friend Shared ReadOnly Property First() As TelescopeLevels
            Get
                Return TelescopeLevels.NTier
            End Get
        End Property

        Friend Shared ReadOnly Property All() As ArrayList
            Get
                Dim a As New ArrayList
                a.Add(TelescopeLevels.NTier)
                a.Add(TelescopeLevels.SprocLayer_StoredProcedures)
                Return a
            End Get
        End Property
    End Class
End Class
End Namespace
