' Names page panel layouts in two ways. PanelPathType gives each layout variant an enum member,
' most in Parent and Child pairs, and the string constants give readable titles in a "Kind -
' variant" pattern, except single-variant ones such as "Blank Page" or "Web Report". Nothing in
' this class links a member to a title, so renaming one leaves the other unchanged.
Option Strict On
Option Explicit On


Namespace DesignerUI
Friend Class PanelPaths

    ''' <summary>
    ''' Members take values from 0 in order: AddRec_DTB_Parent is 0, Blank is 4 and WebReport is 47
    ''' across 48 members. Binary serialization stores that number, so inserting or reordering
    ''' members would read old data as a different layout. The 48 members split into 20 Parent/Child
    ''' pairs and 8 single members, and 20 + 8 matches the 28 titles below.
    ''' </summary>
    <Serializable()> _
    Public Enum PanelPathType
        AddRec_DTB_Parent
        AddRec_DTB_Child
        AddRec_DTS_Parent
        AddRec_DTS_Child
        Blank
        EditRec_DTB_Parent
        EditRec_DTB_Child
        EditRec_DTS_Parent
        EditRec_DTS_Child
        EditTable
        EmailRec_Parent
        EmailRec_Child
        EmailTable
        Page_Header_Menu
        PrintRec_Parent
        PrintRec_Child
        PrintTable
        RecInTable_RISameR_Parent
        RecInTable_RISameR_Child
        RecInTable_RISepC_Parent
        RecInTable_RISepC_Child
        RecInTable_RISepR_Parent
        RecInTable_RISepR_Child
        SearchEditRec_EDTB_Parent
        SearchEditRec_EDTB_Child
        SearchShowRec_DTB_Parent
        SearchShowRec_DTB_Child
        SearchShowTable
        SelectEditRec_EDTB_Parent
        SelectEditRec_EDTB_Child
        SelectShowRec_DRS_Parent
        SelectShowRec_DRS_Child
        SelectShowRec_DTB_Parent
        SelectShowRec_DTB_Child
        SelectShowRec_EDRS_Parent
        SelectShowRec_EDRS_Child
        ShowRec_DTB_Parent
        ShowRec_DTB_Child
        ShowRec_DTS_Parent
        ShowRec_DTS_Child
        ShowTable_DTB_Parent
        ShowTable_DTB_Child
        ShowTable
        TableTable_DSameR_Parent
        TableTable_DSameR_Child
        TableTable_DSepRow_Parent
        TableTable_DSepRow_Child
        WebReport
    End Enum

    ''' <summary>
    ''' The text after " - " separates variants of one kind. The Add and Edit titles differ only in
    ''' "below" versus "on side".
    ''' </summary>
    Friend Const addRecPanelRecordDetail_TableBelow As String _
        = "Add Record - detail table below"
    Friend Const addRecPanelRecordDetail_TableOnSide As String _
        = "Add Record - detail table on side"
    Friend Const blankPagePanel As String _
        = "Blank Page"
    Friend Const editRecPanelRecordDetail_TableBelow As String _
        = "Edit Record - detail table below"
    Friend Const editRecPanelRecordDetail_TableOnSide As String _
        = "Edit Record - detail table on side"
    Friend Const editTablePanel As String _
        = "Edit Table"
    Friend Const emailRecordPanelRecord As String _
        = "Emailable Record"
    Friend Const emailTablePanel As String _
        = "Emailable Table"
    Friend Const pageHeaderMenuPanel As String _
        = "Page with Header and Menu"
    Friend Const printRecordPanelRecord As String _
        = "Printable Record"
    Friend Const printTablePanel As String _
        = "Printable Table"
    ''' <summary>
    ''' These three titles differ only in where the record goes (same row, separate column, separate
    ''' row), a wording that parallels the RISameR, RISepC and RISepR member pairs.
    ''' </summary>
    Friend Const recordInTablePanel_DetailInSameRow As String _
        = "Record in Table - record in same row"
    Friend Const recordInTablePanel_DetailInSepColumn As String _
        = "Record in Table - record in separate column"
    Friend Const recordInTablePanel_DetailInSepRow As String _
        = "Record in Table - record in separate row"
    Friend Const searchAndEditRecordPanelRecordDetail_TableBelow As String _
        = "Search and Edit Record - editable detail table below"
    Friend Const searchAndShowRecordPanelDetailTableBelow As String _
        = "Search and Show Record - detail table below"
    Friend Const searchAndShowTablePanel As String _
        = "Search and Show Table"
    Friend Const selectAndEditRecordPanelRecordDetail_TableBelow As String _
        = "Select and Edit Record - editable detail table below"
    ''' <summary>
    ''' These three share the prefix "Select and Show Record" and differ only after the dash, so a
    ''' test on the prefix alone cannot tell them apart.
    ''' </summary>
    Friend Const selectalShowRecordPanelRecord_TableOnSide As String _
        = "Select and Show Record - detail record on side"
    Friend Const selectalShowRecordPanelRecordDetail_TableBelow As String _
        = "Select and Show Record - detail table below"
    Friend Const selectalShowRecordPanel_EditableTableOnSide As String _
        = "Select and Show Record - editable detail record on side"
    Friend Const showRecordPanelRecordDetail_TableBelow As String _
        = "Show Record - detail table below"
    Friend Const showRecordPanelRecordDetail_TableOnSide As String _
        = "Show Record - detail table on side"
    Friend Const showTablePanelRecordDetail_TableBelow As String _
        = "Show Table - detail table below"
    ''' <summary>
    ''' "Show Table" is also the start of showTablePanelRecordDetail_TableBelow's text, so a
    ''' StartsWith test against it matches both titles.
    ''' </summary>
    Friend Const showTablePanel As String _
        = "Show Table"
    Friend Const tableInTablePanel_DetailInSameRow As String _
        = "Table in Table - detail in same row"
    Friend Const tableInTablePanel_DetailInSepRow As String _
        = "Table in Table - detail in separate row"
    Friend Const webReportPanel As String _
        = "Web Report"

End Class
End Namespace
