' Enumerations for designer settings: edited page regions, field and table layouts, row expansion,
' filter placement, query content, button actions, panel positions and page style names. Each enum
' is marked Serializable and gives its members no explicit numbers, so every value is its
' zero-based position in the declaration.
Imports System.ComponentModel

Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI

Namespace Global.GalvaVik.Designer

    ''' <summary>
    ''' Values run SearchandFilter 0, Button 1, DataGrid 2. Adding a member anywhere but the end
    ''' shifts the numbers of the members after it, which changes the meaning of any value already
    ''' stored as a number.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum EditedRegionsType

        SearchandFilter

        Button

        DataGrid

    End Enum

    ''' <summary>
    ''' The brackets around Default let a Visual Basic keyword be a member name; it holds 0, Yes
    ''' holds 1 and No holds 2.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum CompareDFKAType
        [Default]
        Yes
        No
    End Enum

    ''' <summary>
    ''' Automatic is 0 and the column counts follow as 1 to 3, so a member's number is not its
    ''' column count.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum FieldsLayoutType
        Automatic
        OneColumn
        TwoColumns
        ThreeColumns
    End Enum

    ''' <summary>
    ''' The table variant has no OneColumn, so TwoColumns is 1 and EightColumns is 7, and its
    ''' numbers do not line up with FieldsLayoutType.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum TableFieldsLayoutType
        Automatic
        TwoColumns
        ThreeColumns
        FourColumns
        FiveColumns
        SixColumns
        SevenColumns
        EightColumns
    End Enum

    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum OrientationEnum
        Vertical
        Horizontal
    End Enum

    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum RowDisplayActionType
        ExpandSelectedRow
        ExpandSelectedRowAndCollapseOtherRows
    End Enum

    ''' <summary>
    ''' None is declared last, so it is 2 rather than 0, and a variable left unset reads as
    ''' AboveTable.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum FilterFormatType
        AboveTable
        AboveColumn
        None
    End Enum

    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum QueryContentTypeType
        Control
        TableField
        Unknown
    End Enum

    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum IgnoreBlankStringType
        Yes
        No
    End Enum

    ''' <summary>
    ''' Numbering continues across the blank lines, so PDFButton is 12, WordButton 13 and
    ''' ResetButton 14, and the row-level actions begin at RowDeleteButton 18.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum ButtonActionName
        AddButton
        CancelButton
        CopyButton
        DeleteButton
        DialogEditButton
        EditButton
        ExportCSVButton
        ExportButton
        ExportExcelButton
        NewButton
        OKButton
        RefreshButton

        PDFButton
        WordButton


        ResetButton
        SaveButton
        SaveAndNewButton
        ViewButton
        RowDeleteButton
        RowEditButton
        RowNewButton
        RowViewButton
        RowCopyButton
        AddRecordLink
        ImportButton
        RowExpandCollapseRowButton
        RowUpdatePanelsButton
    End Enum

    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum InitialRowDisplayStyleType
        AllRowsCollapsed
        AllRowsExpanded
        FirstRowExpanded
    End Enum
    ''' <summary>
    ''' InColumn is 0 and None is 5, so an unset value reads as InColumn, not None.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum PanelsLocationType
        InColumn
        OnSide
        SameRow
        AltRow
        Below
        None
    End Enum

    ''' <summary>
    ''' Most layouts come in Parent and Child pairs, with single entries such as Blank, EditTable
    ''' and WebReport. None sits near the end rather than first, so its number is not 0, and the
    ''' ShowManyToMany members after it take their numbers from their position.
    ''' </summary>
    <System.Serializable()> _
    <System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
    Public Enum StyleNameEnum

        ''Check PageTemplateMethodNameUtils.vb if this value
        ''is not exactly the same as the Style Name in the Formatting Wizard.
        AddRec_DTB_Parent
        AddRec_DTB_Child

        ShowRec_DTB_Parent
        ShowRec_DTB_Child

        Blank

        EditRec_DTB_Parent
        EditRec_DTB_Child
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

        ShowTable_DTB_Parent
        ShowTable_DTB_Child
        ShowTable

        ShowQuickSelectorTable

        ShowGallery
        ShowGallerywithOverlaidText

        AddRecMobile_DTB_Parent
        AddRecMobile_DTB_Child

        EditRecMobile_DTB_Parent
        EditRecMobile_DTB_Child

        ShowRecMobile_DTB_Parent
        ShowRecMobile_DTB_Child

        ShowTableMobile_DTB_Parent
        ShowTableMobile_DTB_Child
        ShowTableMobile

        TableTable_DSameR_Parent
        TableTable_DSameR_Child
        TableTable_DSepRow_Parent
        TableTable_DSepRow_Child

        WebReport

        None

        ShowManyToMany_Child
        ShowManyToMany_EditRecord
        ShowManyToMany_GroupBy
        ShowManyToMany_EnhancedWithDetailBelow
        ShowManyToMany_Record

    End Enum

End Namespace
