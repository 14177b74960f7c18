''' <summary>The kind of a data layout, as stored in its Type attribute.</summary>
Public Enum LayoutType
    Unspecified = 0
    Prolog
    PageProlog
    PageLayout
    RootLayout
    Root
    MasterPageLayout
    Master
    ContentLayout
    PageSectionRegion
    PageSectionRegionInside
    PageScrollRegion
    PageButtonsLayout
    SearchAndFilterSection
    ButtonSection
    AboveGridMasterPanel
    AboveRecordMasterPanel
    AboveTreeMasterPanel
    Panel
    PanelLayout
    PanelControl
    FieldsPanel
    Blank
    BlankPanel
    BlankPanelInline
    BlankWithPanel
    Blank_Panel_Layout
    Record
    RecordPanel
    RecordGrid
    FormLayout
    SearchForm
    TableGrid
    TableGridCbf
    GridView
    RepeatingTable
    RepeaterPanel
    RepeaterItem
    GalleryLayout
    GALLERY
    BADGEC
    OpenFinishMaxHorizTableLayout
    OpenFinishMinHorizTableLayout
    CrossTab
    ChartLayout
    RowLayout
    Cell
    Data
    Collection
    ControlStart
    Customized
    Special
    HTML
    Automatic
    OneColumn
    TwoColumns
    ThreeColumns
    FourColumns
    FiveColumns
    SixColumns
    SevenColumns
    EightColumns
End Enum

''' <summary>The section a layout row belongs to, as stored in the row's Type attribute.</summary>
Public Enum RowSectionType
    None = 0
    HEADER
    BODY
    Footer
    HeaderSection
    Headers
    Detail
    DetailRowSection
    Record
    Table
    Filters
    CustomButton
    Branch
    BlankPanelHeader
    ItemRow
    ItemTemplate
    InsideItemTemplate
    InsideItemsTemplate
    inside_item_template
    NonTemplate
    RepeatingControls
    unknown
End Enum

''' <summary>The named parts of a page layout.</summary>
Public Enum SectionNameType
    Head = 0
    ColumnHeader
    Repeater
    CalcValues
    Pagination
End Enum
