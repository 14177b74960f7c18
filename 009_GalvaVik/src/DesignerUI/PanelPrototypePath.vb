' Maps a panel's file or folder name to the name of a PanelPathType member, and tells the first
' panel of a two-panel prototype apart from the others. The string constants hold the prototype
' names as they appear in file and folder names, and PanelPathType lists the member names the
' lookup can return. GetPanelPathTypeEnumFromPanelPathStr strips the directory and extension from
' its argument and matches what is left against the constants. For paired prototypes it then uses
' the panel id to choose between the _Parent and _Child members. A name that matches no constant
' yields an empty string instead of an error.
Namespace DesignerUI

''' <summary>
''' The class has no instance state: its members are constants, a nested enum and one shared lookup,
''' so it is used without creating an instance.
''' </summary>
Class PanelPrototypePath
    ''' <summary>
    ''' Each constant must equal, character for character, a prototype's file name without extension
    ''' or its folder name, because the lookup compares whole strings in a Select Case. If a
    ''' prototype is renamed on disk but its constant is not edited, the lookup returns an empty
    ''' string for that prototype.
    ''' </summary>
    Friend Const AddRec_DTB_Path As String = "Add Record - detail table below"
    Friend Const AddRecMobile_DTB_Path As String = "Add Record Mobile - detail table below"
    Friend Const AddRec_DTS_Path As String = "Add Record - detail table on side"
    ''' <summary>
    ''' Blank Page is a single-panel prototype: its lookup case ignores the panel id and returns one
    ''' member that has no _Parent or _Child suffix.
    ''' </summary>
    Friend Const BlankPath As String = "Blank Page"
    Friend Const BlankMobilePath As String = "Blank Page Mobile"
    Friend Const EditRec_DTB_Path As String = "Edit Record - detail table below"
    Friend Const EditRecMobile_DTB_Path As String = "Edit Record Mobile - detail table below"
    Friend Const EditRec_DTS_Path As String = "Edit Record - detail table on side"
    Friend Const EditTablePath As String = "Edit Table"
    Friend Const EmailRec_Path As String = "Emailable Record"
    Friend Const EmailTablePath As String = "Emailable Table"
    Friend Const Page_Header_MenuPath As String = "Page with Header and Menu"
    Friend Const PrintRec_Path As String = "Printable Record"
    Friend Const PrintTablePath As String = "Printable Table"
    Friend Const RecInTable_RISameR_Path As String = "Record in Table - record in same row"
    Friend Const RecInTable_RISepC_Path As String = "Record in Table - record in separate column"
    Friend Const RecInTable_RISepR_Path As String = "Record in Table - record in separate row"
    Friend Const SearchEditRec_EDTB_Path As String = "Search and Edit Record - editable detail table below"
    Friend Const SearchShowRec_DTB_Path As String = "Search and Show Record - detail table below"
    Friend Const SearchShowTablePath As String = "Search and Show Table"
    Friend Const SelectEditRec_EDTB_Path As String = "Select and Edit Record - editable detail table below"
    Friend Const SelectShowRec_DRS_Path As String = "Select and Show Record - detail record on side"
    Friend Const SelectShowRec_DTB_Path As String = "Select and Show Record - detail table below"
    Friend Const SelectShowRec_EDRS_Path As String = "Select and Show Record - editable detail record on side"
    ''' <summary>
    ''' This text has no leading "Show", unlike the constant's name and its PanelPathType members,
    ''' so the lookup matches "Record Mobile - detail table below".
    ''' </summary>
    Friend Const ShowRecMobile_DTB_Path As String = "Record Mobile - detail table below"
    Friend Const ShowRec_DTB_Path As String = "Show Record - detail table below"
    Friend Const ShowRec_DTS_Path As String = "Show Record - detail table on side"
    Friend Const ShowTable_DTB_Path As String = "Show Table - detail table below"
    Friend Const ShowTablePath As String = "Show Table"
    Friend Const ShowTableMobilePath As String = "Show Table Mobile"
    Friend Const ShowTableMobile_DTB_Path As String = "Show Table Mobile - detail table below"
    Friend Const TableTable_DSameR_Path As String = "Table in Table - detail in same row"
    Friend Const TableTable_DSepRow_Path As String = "Table in Table - detail in separate row"
    Friend Const WebReportPath As String = "Web Report"
    Friend Const MobileMenuPath As String = "Mobile"
    ''' <summary>
    ''' This constant has no Path suffix, and it has the same name as the PanelPathType.ShowGallery
    ''' member. The lookup qualifies both references with their container names, so each one
    ''' resolves plainly.
    ''' </summary>
    Friend Const ShowGallery As String = "Show Gallery"

    ''' <summary>
    ''' Names the role of a panel within a prototype. The lookup returns these names through
    ''' ToString and never the numeric values, so callers compare text such as "ShowRec_DTB_Parent".
    ''' Members take implicit values from 0 upward in declaration order, so inserting or reordering
    ''' members changes the number of every later member wherever a numeric value is stored.
    ''' </summary>
    <Serializable()> _
    Public Enum PanelPathType
        ''' <summary>
        ''' A prototype that holds a master panel and a detail panel gets both a _Parent and a
        ''' _Child member; a single-panel prototype such as Blank, EditTable or WebReport gets one
        ''' member without a suffix.
        ''' </summary>
        AddRecMobile_DTB_Parent
        AddRecMobile_DTB_Child
        AddRec_DTB_Parent
        AddRec_DTB_Child
        AddRec_DTS_Parent
        AddRec_DTS_Child
        Blank
        EditRecMobile_DTB_Parent
        EditRecMobile_DTB_Child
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
        ShowGallery
        ShowRecMobile_DTB_Parent
        ShowRecMobile_DTB_Child
        ShowRec_DTB_Parent
        ShowRec_DTB_Child
        ShowRec_DTS_Parent
        ShowRec_DTS_Child
        ShowTable_DTB_Parent
        ShowTable_DTB_Child
        ShowTable
        ShowTableMobile_DTB_Parent
        ShowTableMobile_DTB_Child
        ShowTableMobile
        TableTable_DSameR_Parent
        TableTable_DSameR_Child
        TableTable_DSepRow_Parent
        TableTable_DSepRow_Child
        WebReport
    End Enum

    ''' <summary>
    ''' Returns a member name as a String rather than the enum itself, so a failed match can be the
    ''' empty string. Example: ("...\Edit Record - detail table on side.aspx", 2) is reduced to
    ''' "Edit Record - detail table on side". That matches EditRec_DTS_Path, and because 2 is not 1
    ''' the result is "EditRec_DTS_Child"; with panelId 1 the result would be "EditRec_DTS_Parent".
    ''' </summary>
    Friend Shared Function GetPanelPathTypeEnumFromPanelPathStr(ByVal panelPath As String, ByVal panelId As Integer) As String
        ' The path arg is either the full name of the panel (e.g., Show Record - detail table below.aspx)
        ' or it's the current directory name (e.g., Blank Page), which happens when the panel has not 
        ' yet been saved to the project
        Dim panelPathPath As String = System.IO.Path.GetFileNameWithoutExtension(panelPath)

        ' GetFileNameWithoutExtension drops any directory part and the text from the last dot
        ' onward. This reduces both a saved file name and a bare folder name to the prototype name
        ' compared here. All the constants differ from each other, so the order of the Case
        ' branches does not change the result.
        Select Case panelPathPath
            Case PanelPrototypePath.AddRecMobile_DTB_Path
                ' Only panelId 1 selects the _Parent member; every other value, including 0 and
                ' negatives, selects _Child. Each paired case below uses the same test.
                If panelId = 1 Then
                    Return PanelPathType.AddRecMobile_DTB_Parent.ToString
                Else
                    Return PanelPathType.AddRecMobile_DTB_Child.ToString
                End If
            Case PanelPrototypePath.AddRec_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.AddRec_DTB_Parent.ToString
                Else
                    Return PanelPathType.AddRec_DTB_Child.ToString
                End If
            Case PanelPrototypePath.AddRec_DTS_Path
                If panelId = 1 Then
                    Return PanelPathType.AddRec_DTS_Parent.ToString
                Else
                    Return PanelPathType.AddRec_DTS_Child.ToString
                End If
            ' Single-panel cases return without reading panelId, so the same name comes back for
            ' any id.
            Case PanelPrototypePath.BlankPath
                Return PanelPathType.Blank.ToString
            Case PanelPrototypePath.EditRecMobile_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.EditRecMobile_DTB_Parent.ToString
                Else
                    Return PanelPathType.EditRecMobile_DTB_Child.ToString
                End If
            Case PanelPrototypePath.EditRec_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.EditRec_DTB_Parent.ToString
                Else
                    Return PanelPathType.EditRec_DTB_Child.ToString
                End If
            Case PanelPrototypePath.EditRec_DTS_Path
                If panelId = 1 Then
                    Return PanelPathType.EditRec_DTS_Parent.ToString
                Else
                    Return PanelPathType.EditRec_DTS_Child.ToString
                End If
            ' The other single-panel cases are EditTable, EmailTable, Page_Header_Menu,
            ' PrintTable, SearchShowTable, ShowTableMobile, ShowTable, WebReport and ShowGallery;
            ' like Blank, each of them ignores panelId.
            Case PanelPrototypePath.EditTablePath
                Return PanelPathType.EditTable.ToString
            Case PanelPrototypePath.EmailRec_Path
                If panelId = 1 Then
                    Return PanelPathType.EmailRec_Parent.ToString
                Else
                    Return PanelPathType.EmailRec_Child.ToString
                End If
            Case PanelPrototypePath.EmailTablePath
                Return PanelPathType.EmailTable.ToString
            Case PanelPrototypePath.Page_Header_MenuPath
                Return PanelPathType.Page_Header_Menu.ToString
            Case PanelPrototypePath.PrintRec_Path
                If panelId = 1 Then
                    Return PanelPathType.PrintRec_Parent.ToString
                Else
                    Return PanelPathType.PrintRec_Child.ToString
                End If
            Case PanelPrototypePath.PrintTablePath
                Return PanelPathType.PrintTable.ToString
            Case PanelPrototypePath.RecInTable_RISameR_Path
                If panelId = 1 Then
                    Return PanelPathType.RecInTable_RISameR_Parent.ToString
                Else
                    Return PanelPathType.RecInTable_RISameR_Child.ToString
                End If
            Case PanelPrototypePath.RecInTable_RISepC_Path
                If panelId = 1 Then
                    Return PanelPathType.RecInTable_RISepC_Parent.ToString
                Else
                    Return PanelPathType.RecInTable_RISepC_Child.ToString
                End If
            Case PanelPrototypePath.RecInTable_RISepR_Path
                If panelId = 1 Then
                    Return PanelPathType.RecInTable_RISepR_Parent.ToString
                Else
                    Return PanelPathType.RecInTable_RISepR_Child.ToString
                End If
            Case PanelPrototypePath.SearchEditRec_EDTB_Path
                If panelId = 1 Then
                    Return PanelPathType.SearchEditRec_EDTB_Parent.ToString
                Else
                    Return PanelPathType.SearchEditRec_EDTB_Child.ToString
                End If
            Case PanelPrototypePath.SearchShowRec_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.SearchShowRec_DTB_Parent.ToString
                Else
                    Return PanelPathType.SearchShowRec_DTB_Child.ToString
                End If
            Case PanelPrototypePath.SearchShowTablePath
                Return PanelPathType.SearchShowTable.ToString
            Case PanelPrototypePath.SelectEditRec_EDTB_Path
                If panelId = 1 Then
                    Return PanelPathType.SelectEditRec_EDTB_Parent.ToString
                Else
                    Return PanelPathType.SelectEditRec_EDTB_Child.ToString
                End If
            Case PanelPrototypePath.SelectShowRec_DRS_Path
                If panelId = 1 Then
                    Return PanelPathType.SelectShowRec_DRS_Parent.ToString
                Else
                    Return PanelPathType.SelectShowRec_DRS_Child.ToString
                End If
            Case PanelPrototypePath.SelectShowRec_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.SelectShowRec_DTB_Parent.ToString
                Else
                    Return PanelPathType.SelectShowRec_DTB_Child.ToString
                End If
            Case PanelPrototypePath.SelectShowRec_EDRS_Path
                If panelId = 1 Then
                    Return PanelPathType.SelectShowRec_EDRS_Parent.ToString
                Else
                    Return PanelPathType.SelectShowRec_EDRS_Child.ToString
                End If
            Case PanelPrototypePath.ShowRec_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.ShowRec_DTB_Parent.ToString
                Else
                    Return PanelPathType.ShowRec_DTB_Child.ToString
                End If
            Case PanelPrototypePath.ShowRecMobile_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.ShowRecMobile_DTB_Parent.ToString
                Else
                    Return PanelPathType.ShowRecMobile_DTB_Child.ToString
                End If
            Case PanelPrototypePath.ShowRec_DTS_Path
                If panelId = 1 Then
                    Return PanelPathType.ShowRec_DTS_Parent.ToString
                Else
                    Return PanelPathType.ShowRec_DTS_Child.ToString
                End If
            ' ShowTableMobilePath and ShowTableMobile_DTB_Path are distinct strings. So the " -
            ' detail table below" part of the name decides whether panelId is consulted, and the
            ' same holds for ShowTablePath and ShowTable_DTB_Path below.
            Case PanelPrototypePath.ShowTableMobilePath
                Return PanelPathType.ShowTableMobile.ToString
            Case PanelPrototypePath.ShowTableMobile_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.ShowTableMobile_DTB_Parent.ToString
                Else
                    Return PanelPathType.ShowTableMobile_DTB_Child.ToString
                End If
            Case PanelPrototypePath.ShowTablePath
                Return PanelPathType.ShowTable.ToString
            Case PanelPrototypePath.ShowTable_DTB_Path
                If panelId = 1 Then
                    Return PanelPathType.ShowTable_DTB_Parent.ToString
                Else
                    Return PanelPathType.ShowTable_DTB_Child.ToString
                End If
            Case PanelPrototypePath.TableTable_DSameR_Path
                If panelId = 1 Then
                    Return PanelPathType.TableTable_DSameR_Parent.ToString
                Else
                    Return PanelPathType.TableTable_DSameR_Child.ToString
                End If
            Case PanelPrototypePath.TableTable_DSepRow_Path
                If panelId = 1 Then
                    Return PanelPathType.TableTable_DSepRow_Parent.ToString
                Else
                    Return PanelPathType.TableTable_DSepRow_Child.ToString
                End If
            Case PanelPrototypePath.WebReportPath
                Return PanelPathType.WebReport.ToString
            Case PanelPrototypePath.ShowGallery
                Return PanelPathType.ShowGallery.ToString
            ' Any name not listed falls through to here, including an empty path, and produces the
            ' empty string. The empty string is the only result that is not a PanelPathType member
            ' name.
            Case Else
                Return ""
        End Select
    End Function

End Class

End Namespace
