' Names the page layout types in two ways: as 28 display strings and as a serializable enum of 48
' numbered values. Most layouts split into a parent value and a child value. Both lists follow the
' same order, so each string sits at the same position as its enum value or pair.
Namespace DesignerUI
Friend Class AAAAb2
#Region "Constants"
    ''' <summary>
    ''' These are exact texts, so spacing, case and the " - " separator must match in any
    ''' comparison.
    ''' </summary>
    Friend Const AddRecordDetailTableBelow As String = "Add Record - detail table below"
    Friend Const AddRecordDetailTableOnSide As String = "Add Record - detail table on side"
    Friend Const BlankPage As String = "Blank Page"
    Friend Const EditRecordDetailTableBelow As String = "Edit Record - detail table below"
    Friend Const EditRecordDetailTableOnSide As String = "Edit Record - detail table on side"
    Friend Const EditTable As String = "Edit Table"
    Friend Const EmailableRecord As String = "Emailable Record"
    Friend Const EmailableTable As String = "Emailable Table"
    Friend Const PageWithHeaderAndMenu As String = "Page with Header and Menu"
    Friend Const PrintableRecord As String = "Printable Record"
    Friend Const PrintableTable As String = "Printable Table"
    Friend Const RecordInTableInSameRow As String = "Record in Table - record in same row"
    Friend Const RecordInTableInSeparateColumn As String = "Record in Table - record in separate column"
    Friend Const RecordInTableInSeparateRow As String = "Record in Table - record in separate row"
    Friend Const SearchAndEditRecordEditableDetailTableBelow As String = "Search and Edit Record - editable detail table below"
    Friend Const SearchAndShowRecordDetailTableBelow As String = "Search and Show Record - detail table below"
    Friend Const SearchAndShowTable As String = "Search and Show Table"
    Friend Const SelectAndEditRecordEditableDetailTableBelow As String = "Select and Edit Record - editable detail table below"
    Friend Const SelectAndShowRecordDetailRecordOnSide As String = "Select and Show Record - detail record on side"
    Friend Const SelectAndShowRecordDetailTableBelow As String = "Select and Show Record - detail table below"
    Friend Const SelectAndShowRecordEditableDetailRecordOnSide As String = "Select and Show Record - editable detail record on side"
    Friend Const ShowRecordDetailTableBelow As String = "Show Record - detail table below"
    Friend Const ShowRecordDetailTableOnSide As String = "Show Record - detail table on side"
    Friend Const ShowTableDetailTableBelow As String = "Show Table - detail table below"
    Friend Const ShowTable As String = "Show Table"
    Friend Const TableInTableInSameRow As String = "Table in Table - detail in same row"
    Friend Const TableInTableInSeparateRow As String = "Table in Table - detail in separate row"
    Friend Const WebReport As String = "Web Report"


#End Region

#Region "Enums"

    ''' <summary>
    ''' Serialized enum values are their numbers, so inserting or reordering members changes what
    ''' saved values mean. Appending after WebReport = 47 keeps old values valid.
    ''' </summary>
    <Serializable()> _
    Public Enum PanelPathType
        ''' <summary>
        ''' Twenty layouts take two consecutive values, _Parent and then _Child one higher. Eight
        ''' take a single value, giving 20 × 2 + 8 = 48 values for 28 strings.
        ''' </summary>
        AddRec_DTB_Parent = 0
        AddRec_DTB_Child = 1
        AddRec_DTS_Parent = 2
        AddRec_DTS_Child = 3
        ''' <summary>
        ''' The single-value layouts are Blank, EditTable, EmailTable, Page_Header_Menu, PrintTable,
        ''' SearchShowTable, ShowTable and WebReport.
        ''' </summary>
        Blank = 4
        EditRec_DTB_Parent = 5
        EditRec_DTB_Child = 6
        EditRec_DTS_Parent = 7
        EditRec_DTS_Child = 8
        EditTable = 9
        EmailRec_Parent = 10
        EmailRec_Child = 11
        EmailTable = 12
        Page_Header_Menu = 13
        PrintRec_Parent = 14
        PrintRec_Child = 15
        PrintTable = 16
        RecInTable_RISameR_Parent = 17
        RecInTable_RISameR_Child = 18
        RecInTable_RISepC_Parent = 19
        RecInTable_RISepC_Child = 20
        RecInTable_RISepR_Parent = 21
        RecInTable_RISepR_Child = 22
        SearchEditRec_EDTB_Parent = 23
        SearchEditRec_EDTB_Child = 24
        SearchShowRec_DTB_Parent = 25
        SearchShowRec_DTB_Child = 26
        SearchShowTable = 27
        SelectEditRec_EDTB_Parent = 28
        SelectEditRec_EDTB_Child = 29
        SelectShowRec_DRS_Parent = 30
        SelectShowRec_DRS_Child = 31
        SelectShowRec_DTB_Parent = 32
        SelectShowRec_DTB_Child = 33
        SelectShowRec_EDRS_Parent = 34
        SelectShowRec_EDRS_Child = 35
        ShowRec_DTB_Parent = 36
        ShowRec_DTB_Child = 37
        ''' <summary>
        ''' For example, ShowRecordDetailTableOnSide is the 23rd string and matches this pair:
        ''' ShowRec_DTS_Parent = 38 and ShowRec_DTS_Child = 39.
        ''' </summary>
        ShowRec_DTS_Parent = 38
        ShowRec_DTS_Child = 39
        ShowTable_DTB_Parent = 40
        ShowTable_DTB_Child = 41
        ''' <summary>
        ''' ShowTable follows ShowTable_DTB_Child = 41, just as the ShowTable string follows
        ''' ShowTableDetailTableBelow.
        ''' </summary>
        ShowTable = 42
        TableTable_DSameR_Parent = 43
        TableTable_DSameR_Child = 44
        TableTable_DSepRow_Parent = 45
        TableTable_DSepRow_Child = 46
        WebReport = 47
    End Enum

#End Region

End Class

End Namespace
