' Holds the shared pieces of the designer's custom grid: the command codes the grid sends to its
' host, a row header cell that paints selection and drag-and-drop markers, CSS alignment helpers,
' a grid position record and a drag-and-drop object contract. The alignment helpers read and edit
' the "style" attribute of cell attribute arrays through a CssStyleCollection. Their list versions
' visit only the anchor cell of each merged span and write changed arrays back to the cell.
' RowHeaderCell reads its owning grid's selection and DragDropRowInfo while painting, so those
' must be current before the grid repaints. Utils.IsProforma asks the host by raising a command on
' the grid and reading the answer the handler stores in the command.
Imports GalvaVik.Designer.CustomDataGrid
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Resources
Imports System.Windows.Forms
Imports System.Collections
Imports System.Runtime.InteropServices

Imports System.Web.UI
Imports System.Security
Imports System.Security.Permissions
Imports System.ComponentModel.Design

Imports GalvaVik.DataBindingControls
Imports CSharpUtilities
Imports CommonSupport.AutoAdjustSetting
''' <summary>
''' Values run from 0 for ApplyAccordion to 45 for SetSelfAttributes, and every alias below reuses
''' one of them. An alias and its target are the same value, so a Select Case that lists both as
''' separate cases reaches only the first, and ToString on such a value may give either name.
''' </summary>
Public Enum CommandType
    ApplyAccordion
    ApplyTabContainer
    CanPaste
    CanCopyOrCut
    CommitAllTabChanges
    CommitCodeTabInput
    CreateBlankPanel
    CurrentTagChanged
    ResetAllTabs
    Copy
    DisplayOutputDialogMessage
    DoubleClick
    GetUniqueName
    PromptRecreatePage
    IsMasterPage
    IsProforma
    PageDirective
    Paste
    QuickEditUpdate
    RemoveAccordion
    RemoveTabContainer
    Rename
    SetupConfigureMI
    SetupEditMI
    ShouldUnderline
    UpdateSaveCode
    ZoomIn
    ZoomOut
    UpdateCBF
    ShowHideToolBox
    ShowHideProperties
    ExpandFormulaTab
    ExpandDataSourcesTab
    ExpandCellEditorTab
    ExpandCodeTab
    InsertAttribute
    IsSPAttachToEmbeddedQuery
    IsSPAttachToEmbeddedForInSDT
    ShowDoubleClickProcessTag
    CommitChanges
    FindTagInComponentDefinition
    versionConflictPageRecreateContinue
    IsGenTagPresentInDesign
    SelectTagInTree
    SetPanelMaxSize
    SetSelfAttributes
    ' The names the designer's command handler uses for the commands above.
    AddAccordion = ApplyAccordion
    AddTabContainer = ApplyTabContainer
    CommitCodeAndConfigureTabChanges = CommitAllTabChanges
    CopyOrCut = Copy
    DisplayOutput = DisplayOutputDialogMessage
    IsCurrentPageMaster = IsMasterPage
    IsCurrentPageProforma = IsProforma
    PageDirectiveEdit = PageDirective
    GetMenuForPanel = SetupConfigureMI
    GetEditMenuForPanel = SetupEditMI
    ShowToolBox = ShowHideToolBox
    ShowPropertySheet = ShowHideProperties
    ShowFormulaEditor = ExpandFormulaTab
    ShowDatabaseEditor = ExpandDataSourcesTab
    ShowCellEditor = ExpandCellEditorTab
    ShowCustomizationCodeTabsEditor = ExpandCodeTab
    RowChanged = ResetAllTabs
    CodeControlChanged = CurrentTagChanged
End Enum

''' <summary>
''' Represents a cell for a RowHeader cell
''' </summary>
Public Class RowHeaderCell

    Inherits DataGridViewRowHeaderCell
    ''' <summary>
    ''' Kept alongside the cell's Value so the header text can be read back as typed, even if Value
    ''' is formatted or replaced elsewhere.
    ''' </summary>
    Private _headerText As String = ""
    ''' <summary>
    ''' One shared instance for every header cell. It is used both as the style font and for
    ''' DrawString in Paint, so replacing it changes all row headers at their next repaint.
    ''' </summary>
    Public Shared _font As New Font("Microsoft Sans Serif", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    Public Sub New()
        ' Leaves the header text empty and, unlike the text constructor, does not set Style.Font.
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Gets the font used to draw the header text
    ''' </summary>
    Public Shared ReadOnly Property Font() As Font
        Get
            Return _font
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <param name="headerText">The text of the header</param>
    Public Sub New(ByVal headerText As String)
        MyBase.New()
        _headerText = headerText
        ' Setting Value is what makes the base cell hand the text to Paint as formattedValue.
        Value = headerText
        Me.Style.Font = Font
    End Sub

    ''' <summary>
    ''' The text of the header
    ''' </summary>
    Public Property HeaderText() As String
        Get
            Return _headerText
        End Get
        Set(ByVal Value As String)
            _headerText = Value
            ' Reads the property just set, so Value always mirrors the stored header text.
            Me.Value = HeaderText
        End Set
    End Property

    ''' <summary>
    ''' Gets the grid that owns the cell
    ''' </summary>
    Public ReadOnly Property Grid() As Grid
        Get
            ' Returns Nothing while the cell is not attached to a grid; the members below that use
            ' Grid expect an attached cell.
            Return CType(DataGridView, Grid)
        End Get
    End Property


    ''' <summary>
    ''' Gets the header cell above this one
    ''' </summary>
    Public ReadOnly Property AboveHeaderCell() As RowHeaderCell
        Get
            ' Row 0 and a detached cell (RowIndex -1) both give Nothing. The cast assumes the
            ' neighbouring row also uses a RowHeaderCell.
            If RowIndex > 0 Then
                Return CType(Grid.Rows(RowIndex - 1).HeaderCell, RowHeaderCell)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the header cell below this one
    ''' </summary>
    Public ReadOnly Property BelowHeaderCell() As RowHeaderCell
        Get
            ' The last row has no cell below, so it gives Nothing.
            If RowIndex + 1 < DataGridView.RowCount Then
                Return CType(Grid.Rows(RowIndex + 1).HeaderCell, RowHeaderCell)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the row that owns this header cell
    ''' </summary>
    Public ReadOnly Property Row() As GridRow
        Get
            ' Looks the row up by index through the owning grid.
            Return Grid.GetRow(RowIndex)
        End Get
    End Property

    ''' <summary>
    ''' Repaints the row header cell. See DataGridViewCell documentation
    ''' for the parameter definitions
    ''' </summary>
    Protected Overrides Sub Paint(ByVal graphics As Graphics, ByVal clipBounds As Rectangle, ByVal cellBounds As Rectangle, ByVal rowIndex As Integer, ByVal cellState As DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As DataGridViewCellStyle, ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle, ByVal paintParts As DataGridViewPaintParts)
        Dim gridRow As GridRow
        Dim drawAbove As Boolean
        Dim drawBelow As Boolean
        Dim fHeight As Single, stringWidth As Single, formattedText As String
        Dim theBrush As Brush, linePen As Pen


        ' Passes only Visible to the base painter, so it draws no selected or other state of its
        ' own; the highlight comes only from the BackColor set below.
        cellState = (System.Windows.Forms.DataGridViewElementStates.Visible)

        ' The grid supplies the row wrapper by index; it must return one for every painted row,
        ' since it is used without a null check.
        gridRow = CType(DataGridView, Grid).GetRow(rowIndex)

        If gridRow.Selected Then
            cellStyle.BackColor = Color.FromArgb(248, 214, 152)
        End If

        ' A row is also highlighted when any of its cells is selected. Both checks set the same
        ' colour, so a selected row with selected cells looks the same as either case alone.
        If gridRow.GetSelectedCell().Count > 0 Then
            cellStyle.BackColor = Color.FromArgb(248, 214, 152)
        End If

        ' Paints only the background here; the text is drawn by hand next and the border last, so
        ' the border stays on top of the text.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, System.Windows.Forms.DataGridViewPaintParts.Background)

        fHeight = Me.ContentBounds.Height

        ' Empty or missing text draws nothing, leaving just the background and border.
        If Not (formattedValue Is Nothing) AndAlso formattedValue.ToString <> "" Then
            stringWidth = graphics.MeasureString((formattedValue.ToString), Font).Width
            theBrush = Brushes.Black
            ' The text sits 8 pixels in from the cell's top-left corner with the shared font and
            ' is not clipped or wrapped to the cell.
            graphics.DrawString((formattedValue.ToString), Font, theBrush, cellBounds.X + 8, cellBounds.Y + 8)

        End If

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, System.Windows.Forms.DataGridViewPaintParts.Border)

        drawBelow = False
        drawAbove = False
        ' Draws the drop marker for a row drag. When RowIndexToDrop is 4, row 4 draws a line on
        ' its top edge and row 3 on its bottom edge, so the two meet as one thick line across the
        ' boundary where the row will land.
        If Grid.DragDropRowInfo IsNot Nothing AndAlso Grid.DragDropRowInfo.RowIndexToDrop = Me.RowIndex Then
            drawBelow = True
        End If


        If Grid.DragDropRowInfo IsNot Nothing AndAlso Grid.DragDropRowInfo.RowIndexToDrop = Me.RowIndex + 1 Then
            drawAbove = True
        End If

        ' Only the pen is disposed at the end; Brushes.Black is a shared stock brush.
        linePen = New Pen(Color.Black, 2)
        If drawBelow Then
            graphics.DrawLine(linePen, Convert.ToSingle(cellBounds.X), Convert.ToSingle(cellBounds.Y + 1), Convert.ToSingle(cellBounds.X + cellBounds.Width), Convert.ToSingle(cellBounds.Y + 1))
        End If

        If drawAbove Then
            graphics.DrawLine(linePen, Convert.ToSingle(cellBounds.X), Convert.ToSingle(cellBounds.Y + cellBounds.Height - 1), Convert.ToSingle(cellBounds.X + cellBounds.Width), Convert.ToSingle(cellBounds.Y + cellBounds.Height - 1))
        End If
        linePen.Dispose()
    End Sub

End Class

Public Enum TextAlignmentType
    Left
    Center
    Justify
    Right
    Unknown
End Enum

Public Enum VerticalAlignmentType
    Baseline
    Bottom
    Middle
    Subscript
    Superscript
    TextTop
    TextBottom
    Top
    Unknown
End Enum

Public Class Utils

    ''' <summary>
    ''' Reads text-align from the "style" attribute. The value is lowercased before parsing, so
    ''' "Text-Align: CENTER" gives Center. If reading or parsing throws, the collection stays empty
    ''' and the result is Unknown.
    ''' </summary>
    Public Shared Function GetTextAlignment(ByVal attrs() As AttributeType) As TextAlignmentType
        Dim TextAlignMem As TextAlignmentType = TextAlignmentType.Unknown
        Dim TextAlign As TextAlignmentType = TextAlignmentType.Unknown
        Dim Style As CssStyleCollection = CSharpUtilities.CssStyleTools.Create

        Try
            Style.Value = AttributeType.GetAttributeValue(attrs, "style").ToLower
        Catch ex As Exception

        End Try

        ' Any value other than the four keywords, including a missing declaration, maps to
        ' Unknown.
        If Style.Item("text-align") = "left" Then
            TextAlign = TextAlignmentType.Left
        ElseIf Style.Item("text-align") = "center" Then
            TextAlign = TextAlignmentType.Center
        ElseIf Style.Item("text-align") = "right" Then
            TextAlign = TextAlignmentType.Right
        ElseIf Style.Item("text-align") = "justify" Then
            TextAlign = TextAlignmentType.Justify
        Else
            TextAlign = TextAlignmentType.Unknown
        End If
        Return TextAlign
    End Function

    ''' <summary>
    ''' Method check/returns the text alignment for a set of cells
    ''' </summary>
    ''' <param name="cells"></param>
    ''' <returns></returns>
    Public Shared Function GetTextAlignment(ByVal cells As ArrayList) As TextAlignmentType
        Dim TextAlignMem As TextAlignmentType = TextAlignmentType.Unknown
        Dim FirstRead As Boolean = False
        Dim cell As GridCell
        Dim TextAlign As TextAlignmentType = TextAlignmentType.Unknown
        Dim Style As CssStyleCollection = CSharpUtilities.CssStyleTools.Create

        ' Folds the anchors' alignments into one value: all Left gives Left, while Left, Left then
        ' Center returns Unknown at the third cell. An empty list or one with no anchors also
        ' gives Unknown.
        For Each cell In cells
            ' Only the cell that anchors a merged span is read, so cells covered by a span do not
            ' affect the result.
            If cell.SpannedBy Is cell Then
                TextAlign = GetTextAlignment(cell.Attributes)
                If FirstRead Then
                    ' The first anchor only seeds the value; each later anchor must match it.
                    If TextAlign <> TextAlignMem Then
                        Return TextAlignmentType.Unknown
                    End If
                End If
                TextAlignMem = TextAlign
                FirstRead = True
            End If
        Next
        Return TextAlignMem
    End Function
    ''' <summary>
    ''' Same parsing as GetTextAlignment, mapping CSS vertical-align keywords to the enum; "sub" and
    ''' "sup" become Subscript and Superscript.
    ''' </summary>
    Public Shared Function GetVerticalAlignment(ByVal attrs() As AttributeType) As VerticalAlignmentType
        Dim VerticalAlign As VerticalAlignmentType = VerticalAlignmentType.Unknown
        Dim fGotIt As Boolean = False
        Dim Style As CssStyleCollection = CSharpUtilities.CssStyleTools.Create


        Try
            Style.Value = AttributeType.GetAttributeValue(attrs, "style").ToLower
        Catch ex As Exception

        End Try

        ' Unrecognised or missing values, for example "20%" or a length, map to Unknown.
        If Style.Item("vertical-align") = "baseline" Then
            VerticalAlign = VerticalAlignmentType.Baseline
        ElseIf Style.Item("vertical-align") = "bottom" Then
            VerticalAlign = VerticalAlignmentType.Bottom
        ElseIf Style.Item("vertical-align") = "middle" Then
            VerticalAlign = VerticalAlignmentType.Middle
        ElseIf Style.Item("vertical-align") = "sub" Then
            VerticalAlign = VerticalAlignmentType.Subscript
        ElseIf Style.Item("vertical-align") = "sup" Then
            VerticalAlign = VerticalAlignmentType.Superscript
        ElseIf Style.Item("vertical-align") = "text-top" Then
            VerticalAlign = VerticalAlignmentType.TextTop
        ElseIf Style.Item("vertical-align") = "text-bottom" Then
            VerticalAlign = VerticalAlignmentType.TextBottom
        ElseIf Style.Item("vertical-align") = "top" Then
            VerticalAlign = VerticalAlignmentType.Top
        Else
            VerticalAlign = VerticalAlignmentType.Unknown
        End If
        Return VerticalAlign
    End Function

    ''' <summary>
    ''' Method that checks/returns the vertical alignment for a set of cells
    ''' </summary>
    ''' <param name="cells"></param>
    ''' <returns></returns>
    Public Shared Function GetVerticalAlignment(ByVal cells As ArrayList) As VerticalAlignmentType
        Dim VerticalAlignMem As VerticalAlignmentType = VerticalAlignmentType.Unknown
        Dim FirstRead As Boolean = False
        Dim cell As GridCell
        Dim VerticalAlign As VerticalAlignmentType = VerticalAlignmentType.Unknown
        Dim Style As CssStyleCollection = CSharpUtilities.CssStyleTools.Create


        ' Anchor filtering and the mismatch rule work as in the text-alignment version: any
        ' difference between anchors gives Unknown, and an empty list gives Unknown.
        For Each cell In cells
            If cell.SpannedBy Is cell Then
                VerticalAlign = GetVerticalAlignment(cell.Attributes)
                If FirstRead Then
                    If VerticalAlign <> VerticalAlignMem Then
                        Return VerticalAlignmentType.Unknown
                    End If
                End If
                VerticalAlignMem = VerticalAlign
                FirstRead = True
            End If
        Next
        Return VerticalAlignMem
    End Function

    ''' <summary>
    ''' Adds, replaces or removes text-align in the "style" attribute and returns True only if the
    ''' stored style text changed. attrs is ByRef because the attribute helpers may hand back a
    ''' different array, and the caller must keep that array.
    ''' </summary>
    Public Shared Function SetTextAlignment(ByRef attrs() As AttributeType, ByVal align As TextAlignmentType) As Boolean
        Dim cssValue As String
        Dim Curr As String, Pattern As String = ""
        Dim Shuffle As Boolean = False
        Dim Style As CssStyleCollection


        ' The raw value is kept for the change check below.
        cssValue = AttributeType.GetAttributeValue(attrs, "style")
        Curr = cssValue
        Select Case align
            Case TextAlignmentType.Left
                Pattern = "left"
            Case TextAlignmentType.Center
                Pattern = "center"
            Case TextAlignmentType.Right
                Pattern = "right"
            Case TextAlignmentType.Justify
                Pattern = "justify"
            Case TextAlignmentType.Unknown
                Pattern = ""
        End Select

        Style = CSharpUtilities.CssStyleTools.Create
        Try
            ' Unlike the getters, the value is not lowercased here, so existing declarations
            ' keep their case. A parse failure is swallowed and the edit is still applied.
            ' Mono's CssStyleCollection.Add appends to the text as it stands: end it with ';'.
            Style.Value = If(cssValue = "" OrElse cssValue.EndsWith(";"), cssValue, cssValue & ";")
        Catch ex As Exception

        End Try

        ' Unknown removes the declaration instead of writing a value, leaving other declarations
        ' in place.
        If Pattern = "" Then
            Style.Remove("text-align")
        Else
            Style.Add("text-align", Pattern)
        End If

        ' The check compares the rebuilt text with the stored text, so any textual difference, not
        ' only in alignment, counts as a change and is written back.
        If Style.Value <> AttributeType.GetAttributeValue(attrs, "style") Then
            ' this change should result in a shuffle
            Shuffle = True

            ' A style left with no declarations drops the attribute entirely instead of storing an
            ' empty one.
            If Style.Value = "" Then
                AttributeType.RemoveAttribute(attrs, "style")
            Else
                AttributeType.AddOrUpdateAttribute(attrs, "style", Style.Value)
            End If

        End If

        Return Shuffle
    End Function

    ''' <summary>
    ''' Applies the alignment to each anchor cell and returns True if at least one anchor changed.
    ''' Unchanged anchors are not written back.
    ''' </summary>
    Public Shared Function SetTextAlignment(ByVal cells As ArrayList, ByVal align As TextAlignmentType) As Boolean
        Dim DidSet As Boolean = False
        Dim cell As GridCell
        Dim attrs() As AttributeType
        For Each cell In cells
            If cell.SpannedBy Is cell Then
                attrs = cell.Attributes
                If SetTextAlignment(attrs, align) Then
                    DidSet = True
                    ' Only changed arrays are pushed back to the cell, since the ByRef call may
                    ' have edited or replaced them.
                    cell.SetAttributes(attrs, False)
                End If
            End If
        Next
        Return DidSet
    End Function
    ''' <summary>
    ''' Vertical counterpart of SetTextAlignment: same parse, edit, compare and write-back steps,
    ''' returning True only when the style text changed.
    ''' </summary>
    Public Shared Function SetVerticalAlignment(ByRef attrs() As AttributeType, ByVal align As VerticalAlignmentType) As Boolean
        Dim cssValue As String = AttributeType.GetAttributeValue(attrs, "STYLE")
        Dim Shuffle As Boolean
        Dim Curr As String, Pattern As String = ""
        Dim style As CssStyleCollection
        Curr = cssValue

        ' Unknown has no case, so Pattern stays empty and the declaration is removed below.
        Select Case align
            Case VerticalAlignmentType.Baseline
                Pattern = "baseline"
            Case VerticalAlignmentType.Bottom
                Pattern = "bottom"
            Case VerticalAlignmentType.Middle
                Pattern = "middle"
            Case VerticalAlignmentType.Subscript
                Pattern = "sub"
            Case VerticalAlignmentType.Superscript
                Pattern = "sup"
            Case VerticalAlignmentType.TextTop
                Pattern = "text-top"
            Case VerticalAlignmentType.TextBottom
                Pattern = "text-bottom"
            Case VerticalAlignmentType.Top
                Pattern = "top"
        End Select
        style = CSharpUtilities.CssStyleTools.Create
        Try
            style.Value = If(cssValue = "" OrElse cssValue.EndsWith(";"), cssValue, cssValue & ";")
        Catch ex As Exception

        End Try

        If Pattern = "" Then
            style.Remove("vertical-align")
        Else
            style.Add("vertical-align", Pattern)
        End If
        Shuffle = False
        ' The change check re-reads the attribute and compares text, as in SetTextAlignment.
        If style.Value <> AttributeType.GetAttributeValue(attrs, "style") Then
            ' this change should result in a shuffle
            Shuffle = True

            If style.Value = "" Then
                AttributeType.RemoveAttribute(attrs, "style")
            Else
                AttributeType.AddOrUpdateAttribute(attrs, "style", style.Value)
            End If
        End If
        Return Shuffle
    End Function

    ''' <summary>
    ''' Anchors only, as in the text version; returns True if any anchor's style changed.
    ''' </summary>
    Public Shared Function SetVerticalAlignment(ByVal cells As ArrayList, ByVal align As VerticalAlignmentType) As Boolean
        Dim DidSet As Boolean = False
        Dim cell As GridCell
        Dim attrs() As AttributeType
        For Each cell In cells
            If cell.SpannedBy Is cell Then
                attrs = cell.Attributes
                If SetVerticalAlignment(attrs, align) Then
                    DidSet = True
                    cell.SetAttributes(attrs, False)
                End If
            End If
        Next
        Return DidSet
    End Function

    ''' <summary>
    ''' Depth-first search: the parent wins if it has focus, otherwise children are searched in
    ''' collection order and the first focused descendant found is returned. Nothing means no
    ''' control in the tree has focus, or parentCtrl was Nothing.
    ''' </summary>
    Public Shared Function FindFocusedControl(ByVal parentCtrl As System.Windows.Forms.Control) As System.Windows.Forms.Control

        If parentCtrl IsNot Nothing Then
            If parentCtrl.Focused Then
                Return parentCtrl
            End If

            If parentCtrl.Controls IsNot Nothing Then
                For Each ctrl As System.Windows.Forms.Control In parentCtrl.Controls
                    Dim result As System.Windows.Forms.Control = FindFocusedControl(ctrl)
                    If result IsNot Nothing Then
                        Return result
                    End If
                Next
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Appends the unit only when the trimmed text parses as a number under the current culture;
    ''' whole numbers are not required. " 12 " with "px" gives "12px", "12.50" gives "12.5px", and
    ''' "auto" comes back unchanged. A Nothing value throws inside the Try and is returned as is.
    ''' </summary>
    Public Shared Function AppendUnitForInteger(ByVal value As String, ByVal unit As String) As String
        Try
            Dim num As Double = Double.Parse(value.Trim)
            Return num & unit
        Catch ex As Exception
            Return value
        End Try
    End Function

    ''' <summary>
    ''' Asks the host through the grid's command event; the handler is expected to store the answer
    ''' in ReturnObj.
    ''' </summary>
    Public Shared Function IsProforma(ByVal grid As Grid) As Boolean
        Dim cmd As New DataGridCommand(GalvaVik.Designer.CustomDataGrid.CommandType.IsProforma, Nothing)
        grid.RaiseSendCommand(cmd)
        ' If no handler sets ReturnObj it stays Nothing, which Convert.ToBoolean turns into False.
        Return Convert.ToBoolean(cmd.ReturnObj)
    End Function
End Class


Public Enum MergeStyle
    ''' <summary>
    ''' Merging occurs when you merge two cells that are across row boundaries
    ''' </summary>
    Column
    ''' <summary>
    ''' Mergin occurs when you merge two cells that are across column boundaries
    ''' </summary>
    Row
    ''' <summary>
    ''' Merging can occur either by merging two cells that span multiple rows or two cell that span mulitple columns
    ''' </summary>
    Both
End Enum

''' <summary>
''' Represent one particular position in a display grid
''' </summary>
Public Class Position
    ''' <summary>
    ''' -1 marks a row or column that is not set; every reset path below restores these values.
    ''' </summary>
    Private _LeftColumn As Integer = -1
    Private _UpperRow As Integer = -1
    Private _RightColumn As Integer = -1
    Private _BottomRow As Integer = -1
    Private _SelectedColumn As Integer = -1
    Private _SelectedRow As Integer = -1
    ''' <summary>
    ''' Only the layout name and control name are strings; they reset to empty, not Nothing.
    ''' </summary>
    Private _layoutName As String = ""
    Private _SelectedControlName As String = ""

    'Properties
    Public Property LeftColumn() As Integer
        Get
            Return _LeftColumn
        End Get
        Set(ByVal Value As Integer)
            _LeftColumn = Value
        End Set
    End Property
    Public Property UpperRow() As Integer
        Get
            Return _UpperRow
        End Get
        Set(ByVal Value As Integer)
            _UpperRow = Value
        End Set
    End Property
    Public Property RightColumn() As Integer
        Get
            Return _RightColumn
        End Get
        Set(ByVal Value As Integer)
            _RightColumn = Value
        End Set
    End Property
    Public Property BottomRow() As Integer
        Get
            Return _BottomRow
        End Get
        Set(ByVal Value As Integer)
            _BottomRow = Value
        End Set
    End Property
    Public Property SelectedRow() As Integer
        Get
            Return _SelectedRow
        End Get
        Set(ByVal Value As Integer)
            _SelectedRow = Value
        End Set
    End Property
    Public Property SelectedColumn() As Integer
        Get
            Return _SelectedColumn
        End Get
        Set(ByVal Value As Integer)
            _SelectedColumn = Value
        End Set
    End Property
    Public Property SelectedControlName() As String
        Get
            Return _SelectedControlName
        End Get
        Set(ByVal Value As String)
            _SelectedControlName = Value
        End Set
    End Property
    Public Property LayoutName() As String
        Get
            Return _layoutName
        End Get

        Set(ByVal Value As String)
            _layoutName = Value
        End Set

    End Property

    ''' <summary>
    ''' Set the same position value with the parameter
    ''' </summary>
    ''' <param name="p">The parameter position value</param>
    ''' <remarks></remarks>
    Public Sub Equal(ByVal p As Position)
        ' Copies every field from p into this instance rather than testing equality; Nothing
        ' resets all fields, including the control name.
        If p Is Nothing Then
            _BottomRow = -1
            _layoutName = ""
            _LeftColumn = -1
            _UpperRow = -1
            _RightColumn = -1
            _SelectedColumn = -1
            _SelectedRow = -1
            _SelectedControlName = ""
        Else
            _BottomRow = p.BottomRow
            _layoutName = p.LayoutName
            _LeftColumn = p.LeftColumn
            _UpperRow = p.UpperRow
            _RightColumn = p.RightColumn
            _SelectedColumn = p.SelectedColumn
            _SelectedRow = p.SelectedRow
            _SelectedControlName = p.SelectedControlName
        End If
    End Sub

    ''' <summary>
    ''' The constructor that create a new Position object based on the parameter object
    ''' </summary>
    ''' <param name="p"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p As Position)

        ' The only constructor, so callers need New Position(Nothing) to get an unset position. It
        ' copies p's fields the same way Equal does.
        If p Is Nothing Then
            _BottomRow = -1
            _layoutName = ""
            _LeftColumn = -1
            _UpperRow = -1
            _RightColumn = -1
            _SelectedColumn = -1
            _SelectedRow = -1
            _SelectedControlName = ""
        Else
            _BottomRow = p.BottomRow
            _layoutName = p.LayoutName
            _LeftColumn = p.LeftColumn
            _UpperRow = p.UpperRow
            _RightColumn = p.RightColumn
            _SelectedColumn = p.SelectedColumn
            _SelectedRow = p.SelectedRow
            _SelectedControlName = p.SelectedControlName
        End If

    End Sub

    ''' <summary>
    ''' Compare the current position with the parameter position, a boolean value is returned
    ''' </summary>
    ''' <param name="p">The parameter position</param>
    ''' <returns>True, if field fields are the same; false otherwise</returns>
    ''' <remarks></remarks>
    Public Function Compare(ByVal p As Position) As Boolean

        ' p must not be Nothing; its members are read without a check.
        If _BottomRow <> p.BottomRow Then
            Return False
        End If

        If _layoutName <> p.LayoutName Then
            Return False
        End If

        If _LeftColumn <> p.LeftColumn OrElse _UpperRow <> p.UpperRow OrElse _
                _RightColumn <> p.RightColumn OrElse _SelectedColumn <> p.SelectedColumn OrElse _
                _SelectedRow <> p.SelectedRow Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Calculated the size of the entire object
    ''' </summary>
    ''' <returns>The size of this object</returns>
    ''' <remarks></remarks>
    Public Function Size() As Integer
        Dim total As Integer = 0
        If _layoutName IsNot Nothing Then
            total += _layoutName.Length
        End If
        ' The fixed 32 is added whatever the field values are, so a layout name "Main" gives 4 +
        ' 32 = 36, and an empty name gives 32.
        total += 8 * 4
        Return total
    End Function

    ''' <summary>
    ''' Reset the position to be in the initialized status
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset()
        ' Returns the row, column and layout fields to the same unset values the constructor uses
        ' for Nothing.
        _BottomRow = -1
        _layoutName = ""
        _LeftColumn = -1
        _UpperRow = -1
        _RightColumn = -1
        _SelectedColumn = -1
        _SelectedRow = -1
    End Sub
End Class


Namespace Global.GalvaVik.DesignerUI

    ''' <summary>
    ''' Implemented by items that can be dragged onto a designer section; CanDrop lets each item
    ''' accept or refuse a section type, and the remaining members expose the names, table and field
    ''' data the item carries.
    ''' </summary>
    Public Interface IDragNDropObject
        ReadOnly Property Names() As String()
        ReadOnly Property ObjectType() As String

        ''' <summary>
        ''' Indicate whether or not the object can be drop on the current section
        ''' </summary>
        ''' <param name="SectionType">The type of the section: Search section, Display section, Detail section</param>
        ''' <returns>True, if the object can be dropped on the current section; false otherwise</returns>
        Function CanDrop(ByVal SectionType As GalvaVik.Designer.RowSectionType) As Boolean

        ''' <summary>
        ''' Gets a string array which contains the prototype of the gendo tag used to represent this object
        ''' </summary>
        ReadOnly Property GetGenTagPrototype() As String()

        ''' <summary>
        ''' Gets a string which represented the table name of this object
        ''' </summary>
        ReadOnly Property TableName() As String

        ''' <summary>
        ''' Gets the alias name of this field
        ''' </summary>
        ReadOnly Property TableAliasName() As String


        ''' <summary>
        ''' Gets a string which represented the field name
        ''' </summary>
        ReadOnly Property FieldName() As String

    End Interface

End Namespace
