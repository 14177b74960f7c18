' A wizard step that runs a search, fills a result grid, resets its filter controls and passes the
' selected rows on for an update. The first time the step is shown it clicks its own search
' button, which clears the grid and hands the step to ThreadDialog.ProcessSearch. AddRow builds a
' row's cells and adds them through the main form's Invoke, so the grid is changed on that form's
' thread. SaveData logs the column headers, then hands the selected rows to
' ThreadDialog.ProcessUpdate.
Imports System.Windows.Forms
Namespace DesignerUI.IXVIVAN
<Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Partial Public Class GenericSelectStep
    Inherits IXVIVANBaseSelectStep

    ''--------Search related code -----------''
    Private _IsFirstTimeVisit As Boolean = True

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        ' The automatic search runs only on the first visit, so the grid is filled when the step
        ' first appears and later visits keep the last results.
        If _IsFirstTimeVisit Then
            _IsFirstTimeVisit = False
            btnSearch.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Whether the cbf's label match the searchText
    ''' </summary>
    Friend Shared Function Match(ByVal filter As CheckBoxListFilterControl, ByVal valInCBF As String) As Boolean
        ' The match is exact and case-sensitive against any selected item, so a filter with
        ' nothing selected matches no value.
        For Each val As String In filter.SelectedItems
            If val = valInCBF Then Return True
        Next val
        Return False
    End Function

    ''' <summary>
    ''' Whether the cbf's label match the searchText
    ''' </summary>
    Friend Shared Function Match(ByVal filter As TextboxFilterControl, ByVal valInCBF As String) As Boolean
        ' An empty search text matches every value, whatever the search style.
        If filter.SearchText = "" Then Return True

        Dim text As String = filter.SearchText

        'store the value to lower case for case-insensitive
        If Not filter.MatchCase Then
            ' Both sides are lowered with the invariant culture, so "Foo" matches "foo" when
            ' MatchCase is off.
            valInCBF = valInCBF.ToLower(System.Globalization.CultureInfo.InvariantCulture)
            text = text.ToLower(System.Globalization.CultureInfo.InvariantCulture)
        End If

        ' WholeWord needs the whole value to equal the text: "orderlist" matches "order" under
        ' Contains but not under WholeWord, and any other style returns False.
        Select Case filter.SearchStyle
            Case TextboxFilterControl.IXVIVANSearchStyle.StartsWith
                If valInCBF.StartsWith(text) Then Return True
            Case TextboxFilterControl.IXVIVANSearchStyle.EndsWith
                If valInCBF.EndsWith(text) Then Return True
            Case TextboxFilterControl.IXVIVANSearchStyle.Contains
                If valInCBF.Contains(text) Then Return True
            Case TextboxFilterControl.IXVIVANSearchStyle.WholeWord
                If valInCBF = text Then Return True
        End Select

        Return False

    End Function

    Private Sub Search_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        dgvResult.Rows.Clear()
        ThreadDialog.ProcessSearch(Me)

        ' The count is read after ProcessSearch returns.
        lbStatus.Text = dgvResult.RowCount.ToString & " found"
    End Sub

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click
        ' The list holds pnlFilter itself and every nested control, so filter controls inside
        ' sub-panels are reset too.
        Dim ctls As Control() = GetAllChildControls(pnlFilter)

        For Each ctl As Control In ctls
            Dim ifctl As IFilterControl = TryCast(ctl, IFilterControl)
            If ifctl IsNot Nothing Then
                ifctl.Reset()
            End If
        Next

        lbStatus.Text = ""
        dgvResult.ClearRows()
    End Sub


    ''' <summary>
    ''' Walks the tree depth-first, adding each parent before its children; Nothing yields an empty
    ''' array.
    ''' </summary>
    Private Function GetAllChildControls(ByVal control As Control) As Control()
        Dim ret As List(Of Control) = New List(Of System.Windows.Forms.Control)

        If control Is Nothing Then
            Return ret.ToArray
        Else
            ret.Add(control)
        End If

        Dim childCtrl As Control
        For Each childCtrl In control.Controls
            ret.AddRange(GetAllChildControls(childCtrl))
        Next
        Return ret.ToArray
    End Function

    ''' <summary>
    ''' Does nothing here; a derived step supplies the search for one definition.
    ''' </summary>
    Friend Overridable Sub SearchFile(ByVal cbf As Designer.Cdf.ComponentDefinition)

    End Sub

    ''' <summary>
    ''' Does nothing here; a derived step supplies the update for one selected item.
    ''' </summary>
    Friend Overridable Sub PocessUpdateForSelectedItem(ByVal cbf As Designer.Cdf.ComponentDefinition, ByVal payload As BMWpayload)

    End Sub

    Protected Overridable Sub AddRow(ByVal cbf As Designer.Cdf.ComponentDefinition, ByVal payload As BMWpayload, ByVal ParamArray datas As String())
        ' A Nothing argument is treated as no extra columns.
        If datas Is Nothing Then datas = New String() {}
        Dim name As String = cbf.GetSelfAttribute("Name", "")

        ' Only a "Type" of "Page" gets .aspx; any other or missing type gets .ascx.
        If cbf.GetSelfAttribute("Type", Nothing) = "Page" Then
            name = name + ".aspx"
        Else
            name = name + ".ascx"
        End If


        ' The upper bound datas.Length + 2 gives datas.Length + 3 cells: two datas give five
        ' cells, namely an empty first cell, directory, name and the two values.
        Dim items(datas.Length + 2) As String

        items(0) = Nothing
        items(1) = cbf.GetSelfAttribute("GenerateDirectory", "")
        items(2) = name

        For index As Integer = 0 To datas.Length - 1
            items(index + 3) = datas(index)
        Next


        Main.MainForm.Instance.Invoke(AddRowProperty, dgvResult, items, payload)
    End Sub


    Private ReadOnly Property AddRowProperty() As AddRowDelegate

        Get
            Return AddressOf AddRowMethod
        End Get
    End Property

    Private Shared Sub AddRowMethod(ByVal dgv As DataGridView, ByVal items As String(), ByVal payload As BMWpayload)
        Dim rowIndex As Integer = dgv.Rows.Add(items)
        ' Each row carries its payload in Tag, next to its text cells.
        dgv.Rows(rowIndex).Tag = payload
    End Sub

    Friend Function GetSelectedRows() As List(Of DataGridViewRow)

        ' The rows are copied into a new list, so the caller can change it without touching the
        ' list returned by the grid.
        Dim selectedRows As List(Of DataGridViewRow) = dgvResult.GetSelectedRow
        Dim selectedAndCheckedRows As New List(Of DataGridViewRow)

        For Each row As DataGridViewRow In selectedRows
            selectedAndCheckedRows.Add(row)
        Next

        Return selectedAndCheckedRows
    End Function


    Friend NotOverridable Overrides Sub SaveData()
        Dim selectedRows As List(Of DataGridViewRow) = GetSelectedRows()

        If selectedRows.Count > 0 Then
            Dim message As String = ""
            BatchMeisterWizard.LogMessage("GalvaVik Designer performed " & BatchMeisterDialog.Instance.CurrentWizard.GetActionName() & " for the following:", True)
            ' Starts at column 1, skipping the first column that AddRow leaves empty; each header
            ' is followed by a tab.
            For i As Integer = 1 To dgvResult.Columns.Count - 1
                message = message & dgvResult.Columns(i).HeaderText & vbTab
            Next
            BatchMeisterWizard.LogMessage(message, False)
            ThreadDialog.ProcessUpdate(Me, selectedRows)
            ' The flag is set only when at least one row was passed to the update.
            _ShouldRefreshTree = True
        End If
    End Sub

    ''' <summary>
    ''' Has the same signature as AddRowMethod, so AddRowProperty can pass that method to Invoke.
    ''' </summary>
    Private Delegate Sub AddRowDelegate(ByVal dgv As DataGridView, ByVal items As String(), ByVal payload As BMWpayload)

End Class
End Namespace
