' Offers the user a choice among foreign-key join paths that link a starting table to one or more
' target tables, and returns the chosen path as a list of BlockEditor.Join. Candidate paths come
' from the recursive GetJoinLists search or from a supplied payload. ProcessJoins normalises them,
' EliminateDuplicateJoinLists sorts and de-duplicates them, and they are kept in _JLHT under
' integer keys. InitializeDiagrams lays the tables out as TableDiagram panels across five columns,
' one column per position along the path, and each field button keeps the keys of the candidates
' passing through it. A button click raises JoinsSelected, whose handler narrows the candidates
' column by column and draws connecting lines through PanelDrawing. A finished path then goes to
' JoinSelected, which applies aliases, restores the caller's direction and invokes the
' selection-completed delegate.
Imports GalvaVik.DesignerUI.BlockEditor
Imports TSWizards
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.SchemaManagement.Common

Namespace DesignerUI
Partial Class JoinsSelectionStep
    Inherits PageBuilderBaseWizardStep
#Region " Properties "
    ''' <summary>
    ''' Holds the candidate paths in Joins, which is a list of join lists, and TargetTable, whose
    ''' name feeds the step title.
    ''' </summary>
    Private _Payload As BlockEditor.SumsAndCountsPayload
    ''' <summary>
    ''' Working set of candidate paths keyed by integer, holding ProcessJoins output. When a path
    ''' completes, that path is removed and the rest stay here, so the More button can continue with
    ''' the longer candidates.
    ''' </summary>
    Private _JLHT As Hashtable
    ''' <summary>
    ''' True when more than one distinct candidate survives EliminateDuplicateJoinLists.
    ''' JoinSelected uses it to decide whether Change Path stays enabled after a path is finished.
    ''' </summary>
    Private _IsMultipleJoins As Boolean = False
    ''' <summary>
    ''' Maps a table code name to the aliases already handed out for it, so that a second appearance
    ''' of the same table gets a numbered alias from UpdateAliases.
    ''' </summary>
    Private _TableNamesUsed As Hashtable
    ''' <summary>
    ''' Maps a column index (0 for the starting table) to the alias chosen for the table in that
    ''' column. AddAliasesToResults reads it by join position.
    ''' </summary>
    Private _AliasesHT As Hashtable
    ''' <summary>
    ''' Table drawn in the first column; ProcessJoins turns every candidate so that it starts here.
    ''' ApplyToLists sets it to the target table when the search runs backwards from the target.
    ''' </summary>
    Private _CurrentTablename As String
    Private _FromTableHT As Hashtable
    Private _ToTableHT As Hashtable
    Private _FromIDHT As Hashtable
    Private _PathHT As Hashtable
    ''' <summary>
    ''' Maps a table name to a Hashtable with "PK" (primary key columns) and "Keys" (join fields
    ''' plus primary key columns). UpdateTableKeys fills it, and TableDiagram.CreateControl reads it
    ''' to decide which buttons a table gets.
    ''' </summary>
    Private _TableKeys As Hashtable
    ''' <summary>
    ''' Index of the join currently being picked, which is also the left column of the highlighted
    ''' column pair. Diagrams read it through GetRadioSelection when one of their buttons is
    ''' clicked.
    ''' </summary>
    Private _SelectedJoin As Integer = 0
    ''' <summary>
    ''' Table names of diagrams that became enabled to the right of the clicked column since the
    ''' list was last cleared. A further diagram for the same table in a later column is then
    ''' disabled.
    ''' </summary>
    Private _ActiveDiagrams As List(Of String)
    ''' <summary>
    ''' Clone of the first path the user completed, kept in result direction. btnReset_Click
    ''' restores it, and InitializeDiagrams drops it once no candidate equals it.
    ''' </summary>
    Private _SelectedOriginalJoinList As List(Of BlockEditor.Join)
    ''' <summary>
    ''' The path picked so far, in the caller's direction; ReverseJoinList produces this direction
    ''' when the search ran backwards.
    ''' </summary>
    Private _SelectedModifiedJoinList As List(Of BlockEditor.Join)
    ''' <summary>
    ''' When False, EliminateDuplicateJoinLists discards candidate paths that visit the same table
    ''' twice. The first constructor also passes this value to the search as allowDuplicates.
    ''' </summary>
    Public Property AllowSelfJoin() As Boolean
        Get
            Return _AllowSelfJoin
        End Get
        Set(ByVal value As Boolean)
            _AllowSelfJoin = value
        End Set
    End Property
    ''' <summary>
    ''' Set by btnMore_Click and cleared by JoinSelected and btnReset_Click. While it is set and
    ''' candidates exist, InitializeDiagrams returns without rebuilding.
    ''' </summary>
    Public Property MoreWasClicked() As Boolean
        Get
            Return _MoreWasClicked
        End Get
        Set(ByVal value As Boolean)
            _MoreWasClicked = value
        End Set
    End Property
    ''' <summary>
    ''' Set by HandleEdit. It makes InitializeDiagrams lay out every candidate instead of
    ''' auto-selecting the first one, and it suppresses the empty-path shortcut. JoinSelected and
    ''' btnReset_Click clear it.
    ''' </summary>
    Public Property EditWasClicked() As Boolean
        Get
            Return _EditWasClicked
        End Get
        Set(ByVal value As Boolean)
            _EditWasClicked = value
        End Set
    End Property
    Friend Property SelectedModifiedJoinList() As List(Of BlockEditor.Join)
        Get
            Return _SelectedModifiedJoinList
        End Get
        Set(ByVal value As List(Of BlockEditor.Join))
            _SelectedModifiedJoinList = value
        End Set
    End Property
    ''' <summary>
    ''' The code writes the backing field _SelectionCompleted directly. It turns True when a path,
    ''' possibly an empty one, is accepted, and False when Edit or More restarts the picking.
    ''' </summary>
    Friend Property SelectionCompleted As Boolean = False
    ''' <summary>
    ''' Alias of the target table, computed by AddAliasesToResults. It is reset to empty at the
    ''' start of InitializeDiagrams and stays empty when that table keeps its own code name.
    ''' </summary>
    Private _JoinedTableAlias As String = ""
    Friend ReadOnly Property JoinedTableAlias() As String
        Get
            Return _JoinedTableAlias
        End Get
    End Property
#End Region
#Region "Strings "
    Private Const _PleaseSelect As String = "--Please Select--"
    Private Const _EQ As String = " = "
    Private Const _AND As String = " AND "
    ''' <summary>
    ''' Prompts that SelectPanel writes under the left or right column of the highlighted pair.
    ''' </summary>
    Private Const _SelectSource As String = "Select starting field"
    Private Const _SelectDest As String = "Select ending field"
#End Region
#Region "Constants/Variables"
    ''' <summary>
    ''' Background for columns that are not highlighted; _panelSelectedColor marks the pair
    ''' currently being chosen.
    ''' </summary>
    Private _PanelColor As Color = SystemColors.Control
    Private _panelSelectedColor As Color = SystemColors.ControlLightLight
    Private _EditWasClicked As Boolean = False
    Private _MoreWasClicked As Boolean = False
    Private _AllowSelfJoin As Boolean = False
    ''' <summary>
    ''' True when ApplyToLists searched from the target table toward several source tables.
    ''' ReverseJoinList then flips paths before they are handed out, and AddAliasesToResults returns
    ''' the alias of column 0 instead of the last column.
    ''' </summary>
    Private _ReverseJoinBeforeReturn As Boolean = False
    ''' <summary>
    ''' Columns are PanelWidth wide and sit side by side, so the first starts at x 13 and the fifth
    ''' at 13 + 4 × 175 = 713. Diagrams are DiagramWidth wide and indented DiagramIdent from the
    ''' panel's left edge, which leaves 175 − 165 = 10 pixels for the outgoing line.
    ''' </summary>
    Public Const DiagramWidth As Integer = 150
    Public Const PanelWidth As Integer = 175
    Public Const FirstPanelLocationX As Integer = 13
    Public Const FirstPanelLOcationY As Integer = 9
    Public Const DiagramIdent As Integer = 15
#End Region
    ''' <summary>
    ''' Builds the step from table and field names and searches the schema itself. With no source
    ''' tables or no target, the step only shows a message and hides the graph. A previously saved
    ''' join list, when given, is converted and added to the search results so that it can be
    ''' preselected; nestLevel and filtersOnly pass through to GetJoinLists.
    ''' </summary>
    Friend Sub New(ByVal fromTables As List(Of String), ByVal toTable As String, _
                    ByVal fromFields As List(Of String), ByVal toField As String, _
                    ByVal raiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate, _
                    ByVal raiseSelectionStarted As SumsCountsWizard.RaiseSelectionStartedDelegate, _
                    ByVal allowSelfJoin As Boolean, _
                    Optional ByVal selectedJoinsList As Designer.Cdf.Generated.JoinsListType = Nothing, _
                    Optional ByVal nestLevel As Integer = 6, Optional ByVal filtersOnly As Boolean = False)

        ' Unlike the second constructor, no payload is supplied here, so a fresh one is created to
        ' receive the search results that ApplyToLists stores in _Payload.Joins.
        _Payload = New BlockEditor.SumsAndCountsPayload
        Me.InitializeComponent()
        Me.btnReset.Enabled = False
        _RaiseSelectionCompleted = raiseSelectionCompleted
        _RaiseSelectionStarted = raiseSelectionStarted
        _AllowSelfJoin = allowSelfJoin
        ' Initialize positions and wires the panels created by InitializeComponent and builds the
        ' PanelDrawing objects used by the paint handlers, so it has to follow
        ' InitializeComponent.
        Me.Initialize()

        _JLHT = New Hashtable
        _TableNamesUsed = New Hashtable
        _AliasesHT = New Hashtable

        ' Diagram button clicks arrive through RaiseJoinsSelectedEvent as the JoinsSelected event;
        ' this routes them to HandleJoinsSelected.
        AddHandler Me.JoinsSelected, AddressOf HandleJoinsSelected

        ' The bulb picture is dropped and the description moved to the top-left corner. The same
        ' layout steps recur wherever the description text changes.
        Me.Controls.Remove(Me.pbxBulb)
        Me.pnlStepDescription.Location = New Point(0, 0)

        ' Without a source and a target there is nothing to search, so the message replaces the
        ' graph and the step stays inert.
        If fromTables Is Nothing OrElse fromTables.Count = 0 OrElse String.IsNullOrEmpty(toTable) Then
            Me.lblStepDescription.Text = "This calculation does not require any tables to be joined"
            Me.lblStepDescription.Location = New Point(0, 0)
            Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)
            Me.pnlGraph.Visible = False
            Return
        End If
        ' SetSelectedModifiedJoin runs first so that _SelectedModifiedJoinList exists when it is
        ' passed to ApplyToLists and later when InitializeDiagrams looks for it among the
        ' candidates.
        If selectedJoinsList IsNot Nothing AndAlso selectedJoinsList.Join IsNot Nothing AndAlso selectedJoinsList.Join.Length > 0 Then
            SetSelectedModifiedJoin(selectedJoinsList)
            ApplyToLists(fromTables, toTable, fromFields, toField, nestLevel, _AllowSelfJoin, _SelectedModifiedJoinList, filtersOnly)
        Else
            ApplyToLists(fromTables, toTable, fromFields, toField, nestLevel, _AllowSelfJoin, Nothing, filtersOnly)
        End If
        Me.pnlGraph.Visible = True
        ' ApplyToLists has set _CurrentTablename by now, so the title names the column-0 table of
        ' the search.
        Me.Text = "Connect the " & _CurrentTablename & " table to the " & toTable & " table"
    End Sub
    ''' <summary>
    ''' Builds the step from a payload whose candidate paths are already known, so no schema search
    ''' runs. The candidates are sorted shortest first by JoinListComparer, and the title uses the
    ''' payload's TargetTable.
    ''' </summary>
    Friend Sub New(ByVal payLoad As BlockEditor.SumsAndCountsPayload, ByVal currentTableName As String, _
                   ByVal raiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate, _
                   ByVal raiseSelectionStarted As SumsCountsWizard.RaiseSelectionStartedDelegate, _
                   ByVal allowSelfJoin As Boolean)
        Me.InitializeComponent()
        Me.btnReset.Enabled = False
        _RaiseSelectionCompleted = raiseSelectionCompleted
        _RaiseSelectionStarted = raiseSelectionStarted
        _AllowSelfJoin = allowSelfJoin
        Me.Initialize()
        _JLHT = New Hashtable
        _TableNamesUsed = New Hashtable
        _AliasesHT = New Hashtable

        AddHandler Me.JoinsSelected, AddressOf HandleJoinsSelected

        Me.Controls.Remove(Me.pbxBulb)
        Me.pnlStepDescription.Location = New Point(0, 0)

        _Payload = payLoad
        _CurrentTablename = currentTableName
        ' The message replaces the graph when there is no starting table or no candidate;
        ' _Payload.TargetTable is not read on this path.
        If String.IsNullOrEmpty(currentTableName) OrElse _Payload Is Nothing OrElse _Payload.Joins Is Nothing OrElse _Payload.Joins.Count = 0 Then
            Me.lblStepDescription.Location = New Point(0, 0)
            Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)
            Me.lblStepDescription.Text = "This calculation does not require any tables to be joined"
            Me.pnlGraph.Visible = False
            Return
        End If

        Dim comparer As New JoinListComparer()
        _Payload.Joins.Sort(comparer)

        Me.pnlGraph.Visible = True
        Me.Text = "Connect the " & _CurrentTablename & " table to the " & _Payload.TargetTable.TableName & " table"
    End Sub
    ''' <summary>
    ''' Reuses an existing step for a new payload, repeating the second constructor's checks, sort
    ''' and title without re-running InitializeComponent or adding handlers again. _JLHT and the
    ''' alias tables are not cleared here; InitializeDiagrams clears them when it rebuilds.
    ''' </summary>
    Friend Sub ApplyPayload(ByVal payload As BlockEditor.SumsAndCountsPayload, ByVal currentTableName As String)

        _Payload = payload
        _CurrentTablename = currentTableName
        Me.Controls.Remove(Me.pbxBulb)
        Me.pnlStepDescription.Location = New Point(0, 0)

        If String.IsNullOrEmpty(currentTableName) OrElse _Payload Is Nothing OrElse _Payload.Joins Is Nothing OrElse _Payload.Joins.Count = 0 Then
            Me.lblStepDescription.Text = "This calculation does not require any tables to be joined"
            Me.lblStepDescription.Location = New Point(0, 0)
            Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)
            Me.pnlGraph.Visible = False
            Return
        End If

        Dim comparer As New JoinListComparer()
        _Payload.Joins.Sort(comparer)

        Me.pnlGraph.Visible = True
        Me.Text = "Connect the " & _CurrentTablename & " table to the " & _Payload.TargetTable.TableName & " table"

    End Sub
    ''' <summary>
    ''' Runs the schema search and stores its results in _Payload.Joins, shortest first. With
    ''' several source tables the search starts at the target and looks for any source, so its paths
    ''' run target-to-source and _ReverseJoinBeforeReturn is set. With one source it runs
    ''' source-to-target. Field names follow the search direction: in the backward case, toField
    ''' filters the first hop and fromFields the last.
    ''' </summary>
    Friend Sub ApplyToLists(ByVal fromTables As List(Of String), ByVal toTable As String, _
                    ByVal fromFields As List(Of String), ByVal toField As String, _
                    Optional ByVal nestLevel As Integer = 6, Optional ByVal allowDuplicates As Boolean = True, _
                    Optional ByVal selectedList As List(Of BlockEditor.Join) = Nothing, Optional ByVal filtersOnly As Boolean = False)
        Dim fList As List(Of List(Of BlockEditor.Join)) = Nothing

        If fromTables IsNot Nothing AndAlso fromTables.Count > 1 Then
            _ReverseJoinBeforeReturn = True
            _CurrentTablename = toTable
            fList = JoinsSelectionStep.GetJoinLists(toTable, fromTables, toField, fromFields, nestLevel, allowDuplicates, filtersOnly)
        ElseIf fromTables IsNot Nothing AndAlso fromTables.Count = 1 Then
            _ReverseJoinBeforeReturn = False
            _CurrentTablename = fromTables(0)
            Dim tlist As New List(Of String)
            tlist.Add(toTable)
            Dim flistfield As String = ""
            ' A source field filters the first hop only when exactly one is given; otherwise the
            ' search may leave the source table through any key.
            If fromFields IsNot Nothing AndAlso fromFields.Count = 1 Then
                flistfield = fromFields(0)
            End If
            Dim tlistfield As List(Of String) = Nothing
            ' The target field is wrapped in a list to line up one-to-one with tlist, because the
            ' search filters by target field only when both lists have the same count.
            If Not String.IsNullOrEmpty(toField) Then
                tlistfield = New List(Of String)
                tlistfield.Add(toField)
            End If

            fList = JoinsSelectionStep.GetJoinLists(fromTables(0), tlist, flistfield, tlistfield, nestLevel, allowDuplicates, filtersOnly)
        End If
        ' GetJoinLists returns Nothing when its starting table cannot be resolved, and neither
        ' branch runs when fromTables is Nothing or empty, so an empty list is substituted.
        If fList Is Nothing Then fList = New List(Of List(Of BlockEditor.Join))
        ' The saved path is in result direction. Flipping it after a backward search puts its
        ' joins in the same order as the search results, so the comparer can match it.
        If selectedList IsNot Nothing Then
            If _ReverseJoinBeforeReturn Then
                fList.Add(ChartsTab.ReverseJoinList(selectedList))
            Else
                fList.Add(selectedList)
            End If
        End If
        _Payload.Joins = fList
        Dim comparer As New JoinListComparer()
        _Payload.Joins.Sort(comparer)

        Me.pnlGraph.Visible = True
        Me.Text = "Connect the " & _CurrentTablename & " table to the " & toTable & " table"

    End Sub
    ''' <summary>
    ''' Converts a saved JoinsListType into BlockEditor.Join objects, resolving each side's table
    ''' name through SchemaMgr and copying the fields and aliases: left content becomes the From
    ''' side and right content the To side. A Nothing list, a missing Join array or an empty array
    ''' leave _SelectedModifiedJoinList untouched.
    ''' </summary>
    Private Sub SetSelectedModifiedJoin(ByVal jl As Designer.Cdf.Generated.JoinsListType)
        If jl Is Nothing Then Return
        If jl.Join Is Nothing Then Return
        If jl.Join.Length = 0 Then Return

        _SelectedModifiedJoinList = New List(Of Join)
        Dim j As Designer.Cdf.Generated.JoinType
        For Each j In jl.Join
            Dim newJ As New BlockEditor.Join

            newJ.FromTable = SchemaMgr.GetCurrentlyLinkedTableDefinition(j.LeftJoinContent.Table)
            newJ.FromField = j.LeftJoinContent.Field
            newJ.FromTableAlias = j.LeftJoinContent.TableAlias
            newJ.ToTable = SchemaMgr.GetCurrentlyLinkedTableDefinition(j.RightJoinContent.Table)
            newJ.ToField = j.RightJoinContent.Field
            newJ.ToTableAlias = j.RightJoinContent.TableAlias
            _SelectedModifiedJoinList.Add(newJ)
        Next

    End Sub
    ''' <summary>
    ''' Sets up the layout parts not created by the designer: the More button that JoinSelected
    ''' later places inside a column, the five column panels side by side, their Paint handlers, and
    ''' one PanelDrawing per column. The line colours chain: the outgoing colour of column k equals
    ''' the incoming colour of column k+1, and both follow the button colour of the join between
    ''' them.
    ''' </summary>
    Private Sub Initialize()
        Me.btnEditJoins.Visible = False
        ' Lines the edit button up with the left edge of the diagrams in the first column.
        Me.btnEditJoins.Location = New System.Drawing.Point(Me.pnlGraph.Location.X + Me.pnl1Table.Location.X + DiagramIdent, Me.btnEditJoins.Location.Y)

        Me.btnMore = New System.Windows.Forms.Button
        Me.btnMore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMore.Name = "btnMore"
        Me.btnMore.Size = New System.Drawing.Size(75, 23)
        Me.btnMore.TabIndex = 4
        Me.btnMore.Text = "More"
        Me.btnMore.UseVisualStyleBackColor = True

        Me.pnl1Table.Width = PanelWidth
        Me.pnl1Table.Location = New Point(FirstPanelLocationX, FirstPanelLOcationY)
        Me.pnl2Table.Width = PanelWidth
        Me.pnl2Table.Location = New Point(FirstPanelLocationX + PanelWidth, FirstPanelLOcationY)
        Me.pnl3Table.Width = PanelWidth
        Me.pnl3Table.Location = New Point(FirstPanelLocationX + PanelWidth * 2, FirstPanelLOcationY)
        Me.pnl4Table.Width = PanelWidth
        Me.pnl4Table.Location = New Point(FirstPanelLocationX + PanelWidth * 3, FirstPanelLOcationY)
        Me.pnl5Table.Width = PanelWidth
        Me.pnl5Table.Location = New Point(FirstPanelLocationX + PanelWidth * 4, FirstPanelLOcationY)
        AddHandler btnMore.Click, AddressOf Me.btnMore_Click

        AddHandler Me.pnl1Table.Paint, AddressOf Me.Panel1_Paint
        AddHandler Me.pnl2Table.Paint, AddressOf Me.Panel2_Paint
        AddHandler Me.pnl3Table.Paint, AddressOf Me.Panel3_Paint
        AddHandler Me.pnl4Table.Paint, AddressOf Me.Panel4_Paint
        AddHandler Me.pnl5Table.Paint, AddressOf Me.Panel5_Paint
        _Panel1Drawing = New PanelDrawing(DiagramIdent, DiagramIdent + DiagramWidth, PanelWidth, _FirstColor, _FirstColor)
        _Panel2Drawing = New PanelDrawing(DiagramIdent, DiagramIdent + DiagramWidth, PanelWidth, _FirstColor, _SecondColor)
        _Panel3Drawing = New PanelDrawing(DiagramIdent, DiagramIdent + DiagramWidth, PanelWidth, _SecondColor, _ThirdColor)
        _Panel4Drawing = New PanelDrawing(DiagramIdent, DiagramIdent + DiagramWidth, PanelWidth, _ThirdColor, _ForthColor)
        _Panel5Drawing = New PanelDrawing(DiagramIdent, DiagramIdent + DiagramWidth, PanelWidth, _ForthColor, _ForthColor)
    End Sub
    ''' <summary>
    ''' SelectPanel resets every column's colour and label before highlighting a pair. Calling it
    ''' with the base colour and no text for pairs 0 to 3 therefore leaves all columns plain and
    ''' equalises neighbouring heights; index 4 matches no pair and only resets.
    ''' </summary>
    Private Sub ClearSelectionArea()
        For i As Integer = 0 To 4
            SelectPanel(i, 0, "", _PanelColor)
        Next
    End Sub
    ''' <summary>
    ''' PanelDrawing.Draw treats -1 as "no line", so setting it on every column and refreshing
    ''' erases all path lines.
    ''' </summary>
    Private Sub ResetLines()
        _Panel1Drawing.ArrowAtTheEnd = False
        _Panel1Drawing.EndLeft = -1
        _Panel1Drawing.StartLeft = -1
        _Panel1Drawing.StartRight = -1

        _Panel2Drawing.ArrowAtTheEnd = False
        _Panel2Drawing.EndLeft = -1
        _Panel2Drawing.StartLeft = -1
        _Panel2Drawing.StartRight = -1

        _Panel3Drawing.ArrowAtTheEnd = False
        _Panel3Drawing.EndLeft = -1
        _Panel3Drawing.StartLeft = -1
        _Panel3Drawing.StartRight = -1

        _Panel4Drawing.ArrowAtTheEnd = False
        _Panel4Drawing.EndLeft = -1
        _Panel4Drawing.StartLeft = -1
        _Panel4Drawing.StartRight = -1

        _Panel5Drawing.ArrowAtTheEnd = False
        _Panel5Drawing.EndLeft = -1
        _Panel5Drawing.StartLeft = -1
        _Panel5Drawing.StartRight = -1

        Me.pnl1Table.Refresh()
        Me.pnl2Table.Refresh()
        Me.pnl3Table.Refresh()
        Me.pnl4Table.Refresh()
        Me.pnl5Table.Refresh()
    End Sub
    ''' <summary>
    ''' Rebuilds the graph from _Payload.Joins: it processes and de-duplicates the candidates into
    ''' _JLHT, recreates the diagrams in the columns, then either auto-selects or waits for the
    ''' user. With selectFirst and no Edit in progress, only the best candidate is drawn and its
    ''' first button clicked. Otherwise every non-empty candidate is drawn, unless an existing
    ''' selection matches a candidate, in which case only that candidate is drawn.
    ''' </summary>
    Public Sub InitializeDiagrams(Optional ByVal selectFirst As Boolean = False)

        ' While a More or Edit interaction is under way and candidates exist, a repeated call, for
        ' example from the Shown handler, leaves the current state alone.
        If _JLHT IsNot Nothing AndAlso _JLHT.Count > 0 Then
            If _MoreWasClicked Then Return
            If _EditWasClicked Then Return
        End If
        _JoinedTableAlias = ""

        If _Payload.Joins Is Nothing OrElse _Payload.Joins.Count = 0 Then Return

        Me.Controls.Remove(Me.pbxBulb)
        Me.pnlStepDescription.Location = New Point(0, 0)
        If _ActiveDiagrams Is Nothing Then _ActiveDiagrams = New List(Of String)
        _ActiveDiagrams.Clear()

        Me.lblStepDescription.Text = "Select path connecting your tables"
        Me.lblStepDescription.Location = New Point(0, 0)
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)

        ' _TableKeys is renewed before the ProcessJoins loop below because ProcessJoins refills it
        ' through UpdateTableKeys, and the new diagrams build their buttons from it.
        _TableKeys = New Hashtable
        ResetLines()
        Dim i As Integer = 0

        If _JLHT Is Nothing Then _JLHT = New Hashtable
        _JLHT.Clear()
        _TableNamesUsed.Clear()
        _AliasesHT.Clear()

        ' Keys are the positions 0, 1, 2 … of the lists in _Payload.Joins. They identify a
        ' candidate from here on, including in each button's candidate map.
        For Each jl As List(Of BlockEditor.Join) In _Payload.Joins
            _JLHT.Add(i, Me.ProcessJoins(jl))
            i += 1
        Next

        ' Clearing the panels also removes the lblPnl labels; they are added back once a non-empty
        ' path is to be drawn.
        For Each pnl As Panel In New Panel() {Me.pnl1Table, Me.pnl2Table, Me.pnl3Table, Me.pnl4Table, Me.pnl5Table}
            JoinsSelectionDialog.DisposeDiagrams(pnl)
        Next
        Me.pnl1Table.Controls.Clear()
        Me.pnl2Table.Controls.Clear()
        Me.pnl3Table.Controls.Clear()
        Me.pnl4Table.Controls.Clear()
        Me.pnl5Table.Controls.Clear()
        ClearSelectionArea()

        ' The returned key list is in display order: shortest first, with the best of the shortest
        ' at the front. _JLHT is a Hashtable with no usable order, so the code below walks
        ' sortedKeysList.
        Dim sortedKeysList As List(Of Integer) = EliminateDuplicateJoinLists(_JLHT)
        _IsMultipleJoins = _JLHT.Count > 1
        Dim comparer As New JoinListComparer()

        ' A remembered first selection is kept for Reset only while an equal path is still a
        ' candidate; two empty paths count as equal here.
        If _SelectedOriginalJoinList IsNot Nothing Then
            Dim curSelectedOrigJoinListInJoinsCollection As Boolean = False
            For Each index As Integer In sortedKeysList
                Dim jl As List(Of Join) = _JLHT(index)
                If jl.Count = 0 AndAlso _SelectedOriginalJoinList.Count = 0 Then
                    curSelectedOrigJoinListInJoinsCollection = True
                    Exit For
                ElseIf _SelectedOriginalJoinList.Count > 0 AndAlso comparer.Compare(_SelectedOriginalJoinList, jl) = 0 Then
                    curSelectedOrigJoinListInJoinsCollection = True
                    Exit For
                End If
            Next
            If Not curSelectedOrigJoinListInJoinsCollection Then
                _SelectedOriginalJoinList = Nothing
            End If
        End If

        Me.Controls.Remove(Me.pbxBulb)
        Me.pnlStepDescription.Location = New Point(0, 0)
        Me.lblStepDescription.Location = New Point(0, 0)
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)

        ' Sorting by length puts an empty path at the front if one exists; it arises when the
        ' search starts on a target table or ProcessJoins removes every join. As the only
        ' candidate it completes the selection with no joins. On the first automatic display with
        ' nothing picked it is accepted, but Change Path stays enabled. Otherwise it is dropped so
        ' the user picks among real paths.
        If CType(_JLHT(sortedKeysList(0)), List(Of BlockEditor.Join)).Count = 0 Then
            If _JLHT.Count = 1 Then
                Me.lblStepDescription.Text = "This calculation does not require any tables to be joined"
                Me.lblStepDescription.Visible = True
                _SelectedModifiedJoinList = New List(Of Join)
                _SelectedOriginalJoinList = New List(Of Join)
                Me.btnEditJoins.Enabled = False
                Me.btnReset.Enabled = False
                _SelectionCompleted = True
                Me.IsInitialized = True
                _RaiseSelectionCompleted.Invoke(Me)
                Return
            ElseIf Not _EditWasClicked AndAlso Not _MoreWasClicked AndAlso (_SelectedModifiedJoinList Is Nothing OrElse _SelectedModifiedJoinList.Count = 0) AndAlso selectFirst Then
                Me.lblStepDescription.Text = "This calculation does not require any tables to be joined.  Press 'Finish' to accept or 'Change Path' to join additional tables"
                Me.lblStepDescription.Visible = True
                _SelectedModifiedJoinList = New List(Of Join)
                _SelectedOriginalJoinList = New List(Of Join)
                Me.btnEditJoins.Enabled = True
                Me.btnReset.Enabled = True
                _SelectionCompleted = True
                Me.IsInitialized = True
                _RaiseSelectionCompleted.Invoke(Me)
                Return
            End If
            _JLHT.Remove(sortedKeysList(0))
            sortedKeysList.RemoveAt(0)
        End If

        ' From here at least one non-empty candidate is drawn, so the columns are reopened and
        ' their prompt labels restored.
        Me.EnablePanels()
        Me.pnl1Table.Controls.Add(Me.lblPnl1)
        Me.pnl2Table.Controls.Add(Me.lblPnl2)
        Me.pnl3Table.Controls.Add(Me.lblPnl3)
        Me.pnl4Table.Controls.Add(Me.lblPnl4)
        Me.pnl5Table.Controls.Add(Me.lblpnl5)

        _SelectedJoin = 0
        Dim hashKeyIndex As Integer = -1
        Dim selectedJoinIndex As Integer = -1

        ' An existing selection is mapped back into search direction and compared with each
        ' candidate. When one matches, only that candidate is drawn below, so the earlier choice
        ' reappears.
        If _SelectedModifiedJoinList IsNot Nothing AndAlso _SelectedModifiedJoinList.Count > 0 Then
            Dim curSelectedJoinList As List(Of BlockEditor.Join) = ReverseJoinList()
            For Each key As Integer In sortedKeysList
                Dim jl As List(Of BlockEditor.Join) = _JLHT(key)
                If jl.Count = 0 Then Continue For
                If curSelectedJoinList Is Nothing OrElse curSelectedJoinList.Count = 0 Then Continue For
                If Not comparer.Compare(curSelectedJoinList, jl) = 0 Then Continue For
                selectedJoinIndex = key
                Exit For
            Next key
        End If

        ' hashKeyIndex counts positions in sortedKeysList, skipped ones included, so after the
        ' early exit it still points at the key of the list that was drawn.
        For Each key As Integer In sortedKeysList
            hashKeyIndex += 1
            Dim jl As List(Of BlockEditor.Join) = _JLHT(key)
            If jl.Count = 0 Then Continue For
            If selectedJoinIndex >= 0 AndAlso Not selectedJoinIndex = key Then Continue For

            ' Walks the path from the starting table. Join n places one table in column n and the
            ' other in column n+1, reuses a diagram already in that column for the same table, and
            ' registers this candidate's key on both diagrams.
            Dim tableName As String = _CurrentTablename
            Dim p As Panel
            Dim joinIndex As Integer = 0
            Dim jCount As Integer = 0
            For Each j As Join In jl
                p = Me.GetPanel(joinIndex)
                ' ProcessJoins turns joins so that they leave the current table, so this branch is
                ' the usual one. The Else branch handles a join stored the other way round by
                ' putting its To table on the left.
                If (j.FromTable.TableName.Equals(tableName, StringComparison.InvariantCultureIgnoreCase)) Then

                    ' The starting table's alias is registered once, under column 0, as the first
                    ' use of its code name.
                    If joinIndex = 0 AndAlso _AliasesHT(0) Is Nothing Then
                        Me.UpdateAliases(j.FromTable.TableCodeName, 0)
                    End If
                    Dim d As TableDiagram = Me.GetDiagram(p, j.FromTable.TableName)

                    If d Is Nothing Then
                        d = New TableDiagram(j.FromTable, _GetRadioSelection, _UpdateAliases, RaiseJoinsSelectedEvent, _FirstColor, _SecondColor, _ThirdColor, _ForthColor)
                        If Not d Is Nothing Then
                            ' New diagrams are stacked below what the column already holds;
                            ' CreateAllDiagramControls recomputes the final positions once the
                            ' buttons exist.
                            d.Location = New Point(5, Me.GetPosition(p))
                            d.TableOrder = joinIndex
                            p.Controls.Add(d)
                        End If
                    End If
                    d.AddJoinList(jl, key)
                    joinIndex += 1
                    p = Me.GetPanel(joinIndex)
                    d = Me.GetDiagram(p, j.ToTable.TableName)
                    If d Is Nothing Then
                        d = New TableDiagram(j.ToTable, _GetRadioSelection, _UpdateAliases, RaiseJoinsSelectedEvent, _FirstColor, _SecondColor, _ThirdColor, _ForthColor)
                        If Not d Is Nothing Then
                            d.Location = New Point(5, Me.GetPosition(p))
                            d.TableOrder = joinIndex
                            p.Controls.Add(d)
                        End If
                    End If
                    d.AddJoinList(jl, key)
                    If Not _JLHT.ContainsKey(key) Then
                        _JLHT.Add(key, jl)
                    End If

                    tableName = j.ToTable.TableName
                    jCount += 1
                Else
                    If joinIndex = 0 AndAlso _AliasesHT(0) Is Nothing Then
                        Me.UpdateAliases(j.ToTable.TableCodeName, 0)
                    End If
                    Dim d As TableDiagram = Me.GetDiagram(p, j.ToTable.TableName)

                    If d Is Nothing Then
                        d = New TableDiagram(j.ToTable, _GetRadioSelection, _UpdateAliases, RaiseJoinsSelectedEvent, _FirstColor, _SecondColor, _ThirdColor, _ForthColor)
                        If Not d Is Nothing Then
                            d.Location = New Point(5, Me.GetPosition(p))
                            d.TableOrder = joinIndex
                            p.Controls.Add(d)
                        End If
                    End If
                    d.AddJoinList(jl, key)
                    joinIndex += 1
                    p = Me.GetPanel(joinIndex)
                    d = Me.GetDiagram(p, j.FromTable.TableName)
                    If d Is Nothing Then
                        d = New TableDiagram(j.FromTable, _GetRadioSelection, _UpdateAliases, RaiseJoinsSelectedEvent, _FirstColor, _SecondColor, _ThirdColor, _ForthColor)
                        If Not d Is Nothing Then
                            d.Location = New Point(5, Me.GetPosition(p))
                            d.TableOrder = joinIndex
                            p.Controls.Add(d)
                        End If
                    End If
                    d.AddJoinList(jl, key)
                    If Not _JLHT.ContainsKey(key) Then
                        _JLHT.Add(key, jl)
                    End If

                    tableName = j.FromTable.TableName
                    jCount += 1
                End If
            Next
            ' In auto-select mode only the first drawable candidate, the best of the shortest, is
            ' laid out.
            If selectFirst AndAlso Not _EditWasClicked Then Exit For
        Next

        ' Buttons in columns 2 to 5 start disabled so the user begins in the first column;
        ' ProcessJoinsSelected enables them step by step.
        CreateAllDiagramControls(Me.pnl1Table)
        CreateAllDiagramControls(Me.pnl2Table, True)
        CreateAllDiagramControls(Me.pnl3Table, True)
        CreateAllDiagramControls(Me.pnl4Table, True)
        CreateAllDiagramControls(Me.pnl5Table, True)

        ' Clicking the start diagram's button for the drawn candidate runs the normal click chain.
        ' That chain may advance by itself through columns where one button remains.
        If selectFirst AndAlso Not _EditWasClicked Then
            _SelectedJoin = 0

            SelectPanel(0, 0, _SelectSource, _panelSelectedColor)
            Me.GetDiagram(Me.pnl1Table, _CurrentTablename).ClickButtonWithJoin(sortedKeysList(hashKeyIndex))
        Else
            ' Origin -1 makes the column-0 diagrams enable the buttons that start some candidate.
            ' When exactly one button-and-candidate pair results, that button is clicked at once
            ' and setup ends there; Preselect covers one button shared by several candidates.
            Dim bt As Button = Me.ProcessJoinsSelectedForPanel(0, _JLHT, 0, -1)
            If bt IsNot Nothing Then
                bt.PerformClick()
                Return
            End If
            Me.Preselect()
        End If

        Me.IsInitialized = True
    End Sub

    ''' <summary>
    ''' Tells whether the user has a real choice, working on a temporary table so that _JLHT is left
    ''' untouched, although ProcessJoins still adds entries to _TableKeys. With exactly one distinct
    ''' candidate the step completes itself: the path becomes the selection in result direction, a
    ''' clone becomes the Reset snapshot if none exists, and Reset is disabled. The completion
    ''' delegate is not invoked here.
    ''' </summary>
    Public Function IsMultipleJoinLists() As Boolean
        If _Payload Is Nothing OrElse _Payload.Joins Is Nothing OrElse _Payload.Joins.Count = 0 Then
            _IsMultipleJoins = False
            Return False
        End If
        Dim tmpHT As Hashtable = New Hashtable
        Dim i As Integer = 0
        For Each jl As List(Of BlockEditor.Join) In _Payload.Joins
            tmpHT.Add(i, Me.ProcessJoins(jl))
            i = i + 1
        Next
        Dim sortedKeysList As List(Of Integer) = EliminateDuplicateJoinLists(tmpHT)

        If sortedKeysList IsNot Nothing AndAlso sortedKeysList.Count > 1 Then
            _IsMultipleJoins = True
            Return True
        ElseIf sortedKeysList.Count = 1 Then
            'the result is one join list with >= 1 joins, so selection is complete
            _SelectedModifiedJoinList = tmpHT(sortedKeysList(0))
            _SelectedModifiedJoinList = ReverseJoinList()
            If _SelectedOriginalJoinList Is Nothing Then
                _SelectedOriginalJoinList = New List(Of BlockEditor.Join)
                For Each jn As BlockEditor.Join In _SelectedModifiedJoinList
                    _SelectedOriginalJoinList.Add(jn.Clone)
                Next
            End If
            Me.btnReset.Enabled = False
            _SelectionCompleted = True
            _IsMultipleJoins = False
            Return False
        End If
        _IsMultipleJoins = False
        Return False
    End Function

    ''' <summary>
    ''' Restacks the existing diagrams from y 35 with 10 pixels between them and sizes the panel to
    ''' fit, without rebuilding buttons; it is used after an alias label has made a diagram taller.
    ''' Example: diagrams 80 and 60 high land at 35 and 125, and the panel becomes 200 high.
    ''' </summary>
    Private Sub RedrawAllDiagramControls(ByVal panel As Panel)
        If Not panel Is Nothing AndAlso panel.Controls.Count > 0 Then
            Dim posY As Integer = 35

            For Each c As Control In panel.Controls
                If TypeOf c Is TableDiagram Then
                    CType(c, TableDiagram).Location = New Point(DiagramIdent, posY)
                    posY += CType(c, TableDiagram).Size.Height + 10
                End If
            Next
            panel.Size = New Size(panel.Width, posY + 5)
        End If
    End Sub
    ''' <summary>
    ''' Does the same stacking as RedrawAllDiagramControls, but first has each diagram build its
    ''' labels and buttons from _TableKeys; with disableButtons, every new button starts disabled.
    ''' </summary>
    Private Sub CreateAllDiagramControls(ByVal panel As Panel, Optional ByVal disableButtons As Boolean = False)
        If Not panel Is Nothing AndAlso panel.Controls.Count > 0 Then
            Dim posY As Integer = 35

            For Each c As Control In panel.Controls
                If TypeOf c Is TableDiagram Then
                    CType(c, TableDiagram).CreateControl(_TableKeys, DiagramWidth, disableButtons)
                    CType(c, TableDiagram).Location = New Point(DiagramIdent, posY)
                    posY += CType(c, TableDiagram).Size.Height + 10
                End If
            Next
            panel.Size = New Size(panel.Width, posY + 5)
        End If

    End Sub
    ''' <summary>
    ''' When the step appears with candidates, Change Path is offered and the graph is rebuilt with
    ''' auto-selection.
    ''' </summary>
    Public Sub JoinsSelectionDialog_Shown(ByVal sender As Object, ByVal e As ShowStepEventArgs)
        If Not _Payload Is Nothing AndAlso Not _Payload.Joins Is Nothing AndAlso _Payload.Joins.Count > 0 Then
            Me.btnEditJoins.Visible = True
            Me.btnEditJoins.Enabled = True
            Me.InitializeDiagrams(True)
        End If
    End Sub

#Region "Select Joins"
    ''' <summary>
    ''' Records, for both tables of a join, the fields that need a button. The first time a table is
    ''' seen, its join field and primary key columns go into "Keys" and its primary key columns into
    ''' "PK"; later joins only add new join fields to "Keys". Example: a join on Orders.CustomerID,
    ''' where Orders has key OrderID, gives PK [OrderID] and Keys [CustomerID, OrderID].
    ''' </summary>
    Private Sub UpdateTableKeys(ByVal j As BlockEditor.Join)
        If _TableKeys Is Nothing Then _TableKeys = New Hashtable
        Dim columnHT As Hashtable
        If Not _TableKeys.ContainsKey(j.FromTable.TableName) Then
            columnHT = New Hashtable
            _TableKeys.Add(j.FromTable.TableName, columnHT)
            Dim columnList As New List(Of String)
            columnList.Add(j.FromField)
            Dim pkList As New List(Of String)
            If j.FromTable.HasPrimayKey Then
                For Each c As String In j.FromTable.GetPrimaryColumns
                    pkList.Add(c)
                    If Not columnList.Contains(c) Then
                        columnList.Add(c)
                    End If
                Next
            End If
            columnHT.Add("PK", pkList)
            columnHT.Add("Keys", columnList)
        Else
            columnHT = _TableKeys(j.FromTable.TableName)
            Dim columnList As List(Of String) = columnHT("Keys")
            If Not columnList.Contains(j.FromField) Then
                columnList.Add(j.FromField)
            End If
            columnHT("Keys") = columnList
        End If
        _TableKeys(j.FromTable.TableName) = columnHT

        columnHT = New Hashtable
        If Not _TableKeys.ContainsKey(j.ToTable.TableName) Then
            columnHT = New Hashtable
            _TableKeys.Add(j.ToTable.TableName, columnHT)
            Dim columnList As New List(Of String)
            columnList.Add(j.ToField)
            Dim pkList As New List(Of String)
            If j.ToTable.HasPrimayKey Then
                For Each c As String In j.ToTable.GetPrimaryColumns
                    pkList.Add(c)
                    If Not columnList.Contains(c) Then
                        columnList.Add(c)
                    End If
                Next
            End If
            columnHT.Add("PK", pkList)
            columnHT.Add("Keys", columnList)
        Else
            columnHT = _TableKeys(j.ToTable.TableName)
            Dim columnList As List(Of String) = columnHT("Keys")
            If Not columnList.Contains(j.ToField) Then
                columnList.Add(j.ToField)
            End If
            columnHT("Keys") = columnList
        End If
        _TableKeys(j.ToTable.TableName) = columnHT

    End Sub
    ''' <summary>
    ''' Sorts the candidates in ht with JoinListComparer and drops neighbours that compare equal.
    ''' Unless AllowSelfJoin is set, it also drops paths that revisit a table. It then moves the
    ''' best of the shortest paths to the front. ht is rebuilt from the survivors, and the returned
    ''' keys give their order. The final swap exchanges lists but not keys, so the key at the front
    ''' then maps to the chosen list.
    ''' </summary>
    Private Function EliminateDuplicateJoinLists(ByRef ht As Hashtable) As List(Of Integer)
        Dim comparer As New JoinListComparer()
        Dim jlList As New List(Of List(Of BlockEditor.Join))
        Dim keyList As New List(Of Integer)
        Dim item As DictionaryEntry
        For Each item In ht
            jlList.Add(item.Value)
            keyList.Add(DirectCast(item.Key, Integer))
        Next

        Dim i As Integer
        Dim count As Integer = ht.Count
        ' Bubble sort that remembers its last swap position: entries past that position are
        ' already in place, so the next pass stops there, and a pass without swaps sets count to 0
        ' and ends the loop. Keys move together with their lists.
        While count > 1
            Dim n As Integer = 0
            For i = 0 To count - 2
                If comparer.Compare(jlList(i), jlList(i + 1)) > 0 Then
                    Dim j As List(Of BlockEditor.Join) = jlList(i)
                    Dim k As Integer = keyList(i)
                    jlList(i) = jlList(i + 1)
                    keyList(i) = keyList(i + 1)
                    jlList(i + 1) = j
                    keyList(i + 1) = k
                    n = i + 1
                End If
            Next
            count = n
        End While
        ' Scanning backwards lets RemoveAt run without shifting entries that still need checking.
        ' After sorting, equal paths sit next to each other, so one comparison with the neighbour
        ' finds a duplicate.
        For i = jlList.Count - 1 To 1 Step -1
            If (comparer.Compare(jlList(i), jlList(i - 1)) = 0) OrElse (Not AllowSelfJoin AndAlso HasSelfJoin(jlList(i))) Then
                jlList.RemoveAt(i)
                keyList.RemoveAt(i)
            End If
        Next
        ' Only lists as long as the first one take part in choosing the best; the loop stops at
        ' the first longer list.
        If jlList.Count > 1 Then
            Dim jCount As Integer = jlList(0).Count
            Dim jlSameNumber As New List(Of List(Of BlockEditor.Join))
            For i = 0 To jlList.Count - 1
                If jlList(i).Count <> jCount Then Exit For
                jlSameNumber.Add(jlList(i))
            Next i
            Dim bestJl As Integer = GetBestJoinsList(jlSameNumber)
            If bestJl > 0 Then
                Dim jl As List(Of BlockEditor.Join) = jlList(bestJl)
                jlList(bestJl) = jlList(0)
                jlList(0) = jl
            End If
        End If

        ht.Clear()
        For i = 0 To jlList.Count - 1
            ht.Add(keyList(i), jlList(i))
        Next

        Return keyList
    End Function
    ''' <summary>
    ''' Returns the index of the most natural path among equally short ones, or 0 when none stands
    ''' out or anything throws. It prefers paths leaving the start table through one of its primary
    ''' key columns, then paths arriving on a primary key column of the next table. Among several
    ''' such paths, GetBestJoinsList favours a first join with the same field name on both sides,
    ''' then defers to GetBestIndex. Primary key names compare case-insensitively.
    ''' </summary>
    Private Function GetBestJoinsList(ByVal jList As List(Of List(Of BlockEditor.Join))) As Integer
        If jList Is Nothing OrElse jList.Count = 0 OrElse jList(0).Count = 0 Then Return 0

        Try
            ' Example: with start table Orders (key OrderID), the paths [Orders.CustomerID →
            ' Customers.CustomerID] and [Orders.OrderID → OrderLines.OrderID] leave indicies as
            ' [1], so index 1 is returned.
            Dim indicies As New List(Of Integer)
            Dim t As XmlTableDefinition = jList(0)(0).FromTable
            Dim cl As ArrayList = t.GetPrimaryColumns()
            If Not cl Is Nothing Then
                Dim i As Integer
                For i = 0 To jList.Count - 1
                    For Each c As String In cl
                        If jList(i)(0).FromField.ToLowerInvariant = c.ToLowerInvariant Then
                            indicies.Add(i)
                            Exit For
                        End If
                    Next
                Next
            End If

            If indicies.Count = 0 Then
                Dim i As Integer
                For i = 0 To jList.Count - 1
                    If jList(i)(0).ToTable.HasPrimayKey Then
                        For Each c As String In jList(i)(0).ToTable.GetPrimaryColumns
                            If c.ToLowerInvariant = jList(i)(0).ToField.ToLowerInvariant Then
                                indicies.Add(i)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            If indicies.Count = 0 Then
                Return 0
            ElseIf indicies.Count = 1 Then
                Return indicies(0)
            End If

            ' Among several key-based paths, a first join whose two fields carry the same name is
            ' preferred; this comparison is case-sensitive.
            Dim selfJoinIndicies As New List(Of Integer)
            For Each i As Integer In indicies
                If jList(i)(0).ToField = jList(i)(0).FromField Then selfJoinIndicies.Add(i)
            Next
            If selfJoinIndicies.Count = 0 Then Return indicies(0)
            If selfJoinIndicies.Count = 1 Then Return selfJoinIndicies(0)
            Return GetBestIndex(jList, selfJoinIndicies)

        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Narrows the candidate indexes join by join. At each position it drops candidates whose join
    ''' has different field names on its two sides, compared trimmed and case-insensitive, unless
    ''' all would be dropped, in which case the first remaining one wins. It returns as soon as one
    ''' candidate is left, otherwise the first remaining; an exception returns the first index
    ''' passed in. The caller's list is modified.
    ''' </summary>
    Private Function GetBestIndex(ByVal jList As List(Of List(Of BlockEditor.Join)), ByVal indicies As List(Of Integer)) As Integer
        Dim bestIndex As Integer = indicies(0)
        Try
            For i = 0 To jList(0).Count - 1
                If indicies.Count = 1 Then
                    Return indicies(0)
                End If

                Dim diff As New List(Of Integer)
                For Each j As Integer In indicies
                    If Not String.Equals(jList(j)(i).FromField.Trim, jList(j)(i).ToField.Trim, StringComparison.InvariantCultureIgnoreCase) Then
                        diff.Add(j)
                    End If
                Next
                If diff.Count > 0 Then
                    If diff.Count = indicies.Count Then
                        Return indicies(0)
                    End If
                    For Each d As Integer In diff
                        indicies.Remove(d)
                    Next
                End If
                If indicies.Count = 1 Then Return indicies(0)
            Next
            Return indicies(0)

        Catch ex As Exception
            Return bestIndex
        End Try
    End Function
    ''' <summary>
    ''' Follows the path from its first table, collecting table code names; a To table already
    ''' collected means the path visits a table twice. Example: A→B then B→A collects A and B and
    ''' then meets A again, so the result is True. An empty or Nothing path gives False.
    ''' </summary>
    Private Function HasSelfJoin(ByVal lj As List(Of BlockEditor.Join)) As Boolean
        If lj Is Nothing OrElse lj.Count = 0 Then Return False

        Dim ts As New List(Of String)
        ts.Add(lj(0).FromTable.TableCodeName)
        For Each j As BlockEditor.Join In lj
            If ts.Contains(j.ToTable.TableCodeName) Then Return True
            ts.Add(j.ToTable.TableCodeName)
        Next
        Return False
    End Function
    ''' <summary>
    ''' Finalises a completed path. When other candidates remain (enableMore), the More button goes
    ''' under the diagrams of the column just after the current pair and the later columns are
    ''' hidden. Aliases are then written into the joins and the path is turned into result
    ''' direction. The first completed path is cloned for Reset, and the completion delegate is
    ''' invoked; Change Path stays enabled only when there was a choice.
    ''' </summary>
    Private Sub JoinSelected(ByVal enableMore As Boolean)
        If enableMore Then
            Dim p As Panel
            ' _SelectedJoin has not advanced yet, so _SelectedJoin + 1 is the column holding the
            ' destination table of the join just finished; cases 1 to 4 map to the second through
            ' fifth column.
            Select Case _SelectedJoin + 1
                Case 1
                    p = Me.pnl2Table
                Case 2
                    p = Me.pnl3Table
                Case 3
                    p = Me.pnl4Table
                Case 4
                    p = Me.pnl5Table
            End Select

            Dim posy As Integer = Me.GetPosition(p)
            ' The column grows to fit the button: the button sits 10 pixels below the lowest
            ' control, and the panel ends 15 pixels below the button.
            p.Size = New Size(p.Width, posy + 25 + Me.btnMore.Height)
            Me.btnMore.Location = New Point(10, posy + 10)
            p.Controls.Add(Me.btnMore)
            Me.btnMore.Enabled = True
            Me.btnMore.Visible = True

            Select Case _SelectedJoin + 1
                Case 1
                    Me.pnl3Table.Visible = False
                    Me.pnl4Table.Visible = False
                    Me.pnl5Table.Visible = False
                Case 2
                    Me.pnl4Table.Visible = False
                    Me.pnl5Table.Visible = False
                Case 3
                    Me.pnl5Table.Visible = False
            End Select
        End If
        ' Aliases are applied before ReverseJoinList because _AliasesHT is indexed by column in
        ' search order, which matches the list only before it is flipped.
        _JoinedTableAlias = AddAliasesToResults()

        _SelectedModifiedJoinList = ReverseJoinList()
        ' Only the first completed path becomes the Reset snapshot, and Reset is enabled at that
        ' moment.
        If _SelectedOriginalJoinList Is Nothing Then
            _SelectedOriginalJoinList = New List(Of Join)
            For Each jn As Join In _SelectedModifiedJoinList
                _SelectedOriginalJoinList.Add(jn.Clone)
            Next
            Me.btnReset.Enabled = True
        End If
        Me.IsInitialized = True
        Me.Controls.Remove(Me.pbxBulb)
        Me.pnlStepDescription.Location = New Point(0, 0)
        Me.lblStepDescription.Location = New Point(0, 0)
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)
        ' With a single candidate there is nothing to change or reset, so both buttons are
        ' disabled before completion is reported.
        If Not _IsMultipleJoins Then
            Me.btnEditJoins.Enabled = False
            Me.btnReset.Enabled = False
            _SelectionCompleted = True
            _RaiseSelectionCompleted.Invoke(Me)
            Me.lblStepDescription.Text = "The path connecting your tables is shown. Press Finish to accept"
        Else
            Me.btnEditJoins.Enabled = True
            _SelectionCompleted = True
            _RaiseSelectionCompleted.Invoke(Me)
            Me.lblStepDescription.AutoSize = True
            Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStepDescription.Text = "The path connecting your tables is shown. Press Finish to accept or 'Change Path' to modify"
        End If
        Me.lblStepDescription.Visible = True

        ' Clearing both flags lets the next InitializeDiagrams call rebuild the graph.
        Me._EditWasClicked = False
        Me._MoreWasClicked = False

    End Sub
    ''' <summary>
    ''' Returns _SelectedModifiedJoinList unchanged after a forward search or for an empty
    ''' selection; after a backward search it returns ChartsTab.ReverseJoinList of it.
    ''' InitializeDiagrams uses the same call to bring a finished result back into search order
    ''' before matching it against candidates.
    ''' </summary>
    Private Function ReverseJoinList() As List(Of Join)
        If Not _ReverseJoinBeforeReturn OrElse _SelectedModifiedJoinList Is Nothing OrElse _SelectedModifiedJoinList.Count = 0 Then Return _SelectedModifiedJoinList
        Return ChartsTab.ReverseJoinList(_SelectedModifiedJoinList)
    End Function

    ''' <summary>
    ''' Writes the aliases chosen in the graph into the selected joins. Join n has its From table in
    ''' column n and its To table in column n+1, so i advances once per join. The return value is
    ''' the target table's alias: from the last column after a forward search, from column 0 after a
    ''' backward one. Example: path A→B, B→A with aliases {0:A, 1:B, 2:A1} sets the second join's
    ''' ToTableAlias to A1 and returns A1 going forward.
    ''' </summary>
    Private Function AddAliasesToResults() As String
        Dim i As Integer = 0
        Dim lastToAlias As String = ""
        Dim firstFromAlias As String = ""

        For Each j As BlockEditor.Join In _SelectedModifiedJoinList

            ' database path changed after selecting calcs.
            ' For fromtable of all joins.
            If _AliasesHT(i) IsNot Nothing AndAlso Not String.Equals(DirectCast(_AliasesHT(i), String), j.FromTable.TableCodeName, _
                StringComparison.InvariantCultureIgnoreCase) _
                AndAlso j.FromTable.Type <> GalvaVik.Designer.Definition.TableTypes.VIRTUAL Then

                j.FromTableAlias = DirectCast(_AliasesHT(i), String)
                If i = 0 Then
                    firstFromAlias = j.FromTableAlias
                End If

            End If
            i += 1
            ' For totable of all joins.
            If _AliasesHT(i) IsNot Nothing AndAlso Not String.Equals(DirectCast(_AliasesHT(i), String), j.ToTable.TableCodeName, _
                StringComparison.InvariantCultureIgnoreCase) _
                AndAlso j.ToTable.Type <> GalvaVik.Designer.Definition.TableTypes.VIRTUAL Then
                j.ToTableAlias = DirectCast(_AliasesHT(i), String)
                ' If last join then set lastToAlias.
                If i = _SelectedModifiedJoinList.Count Then
                    lastToAlias = j.ToTableAlias
                End If
            End If
        Next j

        ' For backward path, get the first fromalias.
        If _ReverseJoinBeforeReturn Then
            Return firstFromAlias

        Else
            Return lastToAlias
        End If

    End Function
    ''' <summary>
    ''' Reacts to a field button click, where sender is the diagram and buttonPosY the button
    ''' centre, or to More, where sender is Nothing and no line is drawn. jht holds the candidates
    ''' still consistent with the click, joinOrder the join step and tableOrder the clicked column.
    ''' joinOrder = tableOrder means a source field was picked, tableOrder = joinOrder + 1 a
    ''' destination field. A destination that ends a candidate completes the selection; otherwise
    ''' every column is narrowed to jht.
    ''' </summary>
    Private Sub HandleJoinsSelected(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, ByVal buttonPosY As Integer)

        If _ActiveDiagrams Is Nothing Then _ActiveDiagrams = New List(Of String)
        _ActiveDiagrams.Clear()

        If Not sender Is Nothing AndAlso buttonPosY >= 0 Then
            Me.DrawLinesForPanel(sender, buttonPosY, joinOrder, tableOrder)
        End If

        Dim b As Button = Nothing
        Dim btnToPerformClick As Button = Nothing
        Dim de As DictionaryEntry
        ' May be back path from edit.
        If joinOrder + 1 = tableOrder AndAlso Not sender Is Nothing Then
            ' A candidate of length joinOrder + 1 ends at the clicked column, so the click
            ' completes it; the first such entry found in jht is taken.
            For Each de In jht
                ' Find last join of each items in joins.
                If CType(de.Value, List(Of Join)).Count = joinOrder + 1 Then

                    Me.SelectPanel(_SelectedJoin, 1, "", _PanelColor)
                    Me.Refresh()

                    If _SelectedModifiedJoinList Is Nothing Then
                        _SelectedModifiedJoinList = New List(Of Join)
                    End If
                    _SelectedModifiedJoinList = New List(Of Join)

                    For Each j As Join In CType(de.Value, List(Of Join))
                        _SelectedModifiedJoinList.Add(j.Clone)
                    Next
                    ' The clicked column's buttons are updated for the finished path, then every
                    ' button in the next column is disabled by passing an empty key set.
                    Me.ProcessJoinsSelectedForPanel(tableOrder, jht, joinOrder, tableOrder)

                    Dim jlSelected As Hashtable = New Hashtable()
                    Me.DisableButtonsExceptForJoins(_SelectedJoin + 1, jlSelected)

                    JoinSelected(jht.Count > 1)
                    ' The other candidates from this click stay in _JLHT for More, and the
                    ' completed one is removed.
                    _JLHT = jht
                    _JLHT.Remove(de.Key)
                    Return
                End If
            Next de
        End If

        ' Every column is narrowed to jht. The first column left with exactly one usable button
        ' supplies an automatic click, performed after the prompt has moved on.
        For i As Integer = 0 To 4
            b = Me.ProcessJoinsSelectedForPanel(i, jht, joinOrder, tableOrder)
            If b IsNot Nothing AndAlso btnToPerformClick Is Nothing Then btnToPerformClick = b
        Next i

        If joinOrder < 0 Then joinOrder = 0
        If _SelectedJoin < 0 Then _SelectedJoin = 0
        ' The ProcessJoinsSelected calls above ran before this point, so the diagrams still read
        ' the old step. A destination click advances the step and asks for a source in the next
        ' pair; a source click asks for a destination in the right column of the same pair.
        If joinOrder = tableOrder - 1 Then
            _SelectedJoin = joinOrder + 1
            Me.SelectPanel(_SelectedJoin, 0, _SelectSource, _panelSelectedColor)
        ElseIf joinOrder = tableOrder Then
            Me.SelectPanel(_SelectedJoin, 1, _SelectDest, _panelSelectedColor)
        End If

        If Not btnToPerformClick Is Nothing Then btnToPerformClick.PerformClick()
    End Sub
    ''' <summary>
    ''' Applies jht to the diagrams of one column and returns its only usable button, or Nothing. A
    ''' table already enabled in an earlier column during this pass is disabled here, and an enabled
    ''' diagram right of the clicked column marks its table as active. Old More buttons are taken
    ''' out of the column.
    ''' </summary>
    Private Function ProcessJoinsSelectedForPanel(ByVal panelOrder As Integer, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer) As Button
        Dim p As Panel
        Dim btnList As New List(Of Button)
        Select Case panelOrder
            Case 0
                p = Me.pnl1Table
            Case 1
                p = Me.pnl2Table
            Case 2
                p = Me.pnl3Table
            Case 3
                p = Me.pnl4Table
            Case 4
                p = Me.pnl5Table
        End Select

        If Not p Is Nothing AndAlso p.Controls.Count > 0 Then
            Dim cList As New List(Of Control)
            For Each c As Control In p.Controls
                If TypeOf c Is TableDiagram Then
                    ' If ActiveDiagram Then Diable and don't assign any button
                    If _ActiveDiagrams.Contains(CType(c, TableDiagram).TableName) Then
                        CType(c, TableDiagram).ProcessJoinsSelected(jht, tableOrder, True)
                        c.Enabled = False
                    Else
                        btnList.AddRange(CType(c, TableDiagram).ProcessJoinsSelected(jht, tableOrder, False))
                        ' If this diagram supports the latest join selected + On or after tableorder selected by user, add button to supported diagrams.
                        If c.Enabled AndAlso panelOrder > tableOrder Then _ActiveDiagrams.Add(CType(c, TableDiagram).TableName)
                    End If
                ElseIf TypeOf c Is Button AndAlso CType(c, Button).Name = Me.btnMore.Name Then
                    ' More buttons are only collected here because the Controls collection cannot
                    ' change while it is being enumerated.
                    cList.Add(c)
                End If
            Next c

            If cList.Count > 0 Then
                'remove More buttons
                For Each c As Control In cList
                    p.Controls.Remove(c)
                Next
            End If
        End If

        ' btnList can hold the same button once per candidate, so a count of 1 means one button
        ' carrying one candidate.
        If btnList.Count = 1 Then Return btnList(0)
        Dim maxJoinNumber As Integer = 0

        Dim jhde As DictionaryEntry
        For Each jhde In jht
            If CType(jhde.Value, List(Of BlockEditor.Join)).Count > maxJoinNumber Then maxJoinNumber = CType(jhde.Value, List(Of BlockEditor.Join)).Count
        Next jhde
        ' A path of n joins uses columns 0 to n, so a column above the largest join count holds no
        ' table of any candidate. Example: when the longest candidate has 2 joins, columns 3 and 4
        ' are hidden.
        If panelOrder > maxJoinNumber Then
            p.Visible = False
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Highlights the first pair and clicks the start diagram's button when it is the single
    ''' enabled one. This covers one button shared by several candidates, which
    ''' ProcessJoinsSelectedForPanel does not return.
    ''' </summary>
    Private Sub Preselect()
        Dim d As TableDiagram = Me.GetDiagram(pnl1Table, Me._CurrentTablename)
        SelectPanel(0, 0, _SelectSource, _panelSelectedColor)
        Dim btnList As List(Of Button) = d.GetButtons()
        Dim enabledBtnList As New List(Of Button)
        For Each b As Button In btnList
            If b.Enabled Then enabledBtnList.Add(b)
        Next b
        If enabledBtnList.Count = 1 Then
            ' click the button if only it is enabled.
            enabledBtnList(0).PerformClick()
            Return
        End If

    End Sub
    ''' <summary>
    ''' Returns a normalised copy of a candidate path that starts at _CurrentTablename. Joins
    ''' linking a table to itself on the same field are removed. Each join is turned to leave the
    ''' table the previous join reached, and a join that leaves on the field the previous one
    ''' arrived at is merged into that one. Each change restarts the scan until a pass makes none.
    ''' The fields of the remaining joins then go into _TableKeys.
    ''' </summary>
    Private Function ProcessJoins(ByVal jl As List(Of BlockEditor.Join)) As List(Of BlockEditor.Join)
        Dim result As New List(Of BlockEditor.Join)
        Dim tName As String = _CurrentTablename
        Dim toField As String = ""
        'copy jl to newJL
        Dim newJL As New List(Of BlockEditor.Join)
        ' The work is done on clones, so the joins held in _Payload.Joins keep their original
        ' direction and fields.
        For Each j1 As BlockEditor.Join In jl
            Dim j2 As BlockEditor.Join = j1.Clone
            newJL.Add(j2)
        Next
        Dim eliminateDuplicates As Boolean = False
        Do While newJL.Count > 0 AndAlso Not eliminateDuplicates
            result.Clear()
            tName = _CurrentTablename
            toField = ""
            Dim i As Integer = 0
            eliminateDuplicates = True

            For Each j As BlockEditor.Join In newJL
                'remove second table (new table) in duplicate join
                If j.FromTable.TableName = j.ToTable.TableName AndAlso j.FromField.Equals(j.ToField, StringComparison.InvariantCultureIgnoreCase) Then
                    ' The list has just been changed under For Each, so the pass is abandoned and
                    ' restarted at once.
                    newJL.Remove(j)
                    eliminateDuplicates = False
                    Exit For
                End If

                ' Swapping both tables and both fields keeps what the join means while making it
                ' run from the current table.
                If Not tName.Equals(j.FromTable.TableName, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim jTemp As BlockEditor.Join = j.Clone
                    j.FromTable = jTemp.ToTable
                    j.ToTable = jTemp.FromTable
                    j.FromField = jTemp.ToField
                    j.ToField = jTemp.FromField
                End If
                ' Example: A.x→B.x followed by B.x→C.y becomes the single join A.x→C.y, because B
                ' is entered and left through the same field x.
                If i > 0 AndAlso toField.Equals(j.FromField, StringComparison.InvariantCultureIgnoreCase) Then
                    newJL(i - 1).ToTable = j.ToTable
                    newJL(i - 1).ToField = j.ToField
                    newJL.Remove(j)
                    eliminateDuplicates = False
                    Exit For
                Else
                    tName = j.ToTable.TableName
                    toField = j.ToField
                End If
                i = i + 1
            Next j
        Loop
        For Each j As BlockEditor.Join In newJL
            UpdateTableKeys(j)
        Next

        Return newJL
    End Function
    ''' <summary>
    ''' Entry point of the path search. It returns the paths of foreign-key joins found from
    ''' fromTable to any table in toTables, each path being a list of joins in walking order. It
    ''' returns Nothing when fromTable cannot be resolved and an empty list when toTables is Nothing
    ''' or empty. nestLevel bounds the depth, allowDuplicates lets paths revisit tables and continue
    ''' past a target, and filtersOnly limits the key directions followed.
    ''' </summary>
    Public Shared Function GetJoinLists(ByVal fromTable As String, ByVal toTables As List(Of String), _
                    Optional ByVal fromField As String = "", Optional ByVal toFields As List(Of String) = Nothing, _
                    Optional ByVal nestLevel As Integer = 6, Optional ByVal allowDuplicates As Boolean = True, _
                    Optional ByVal filtersOnly As Boolean = False) As List(Of List(Of BlockEditor.Join))
        Dim result As New List(Of List(Of BlockEditor.Join))
        Dim t As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(fromTable)
        If t Is Nothing Then Return Nothing
        If toTables IsNot Nothing AndAlso toTables.Count > 0 Then
            Dim jList As New List(Of BlockEditor.Join)
            GetJoinLists(result, jList, fromTable, toTables, nestLevel, fromField, toFields, allowDuplicates, New List(Of String), filtersOnly)
        End If
        Return result
    End Function
    ''' <summary>
    ''' Depth-first step of the search at table tablename. jList is the path so far, whose last join
    ''' may still lack its destination table; path lists the tables visited, and nestedLevel is the
    ''' remaining budget. The step completes the pending join and records the path if this table is
    ''' a target. It then extends the path through this table's foreign keys to their parent tables
    ''' and through keys referencing it to the child tables.
    ''' </summary>
    Private Shared Sub GetJoinLists(ByRef resultList As List(Of List(Of BlockEditor.Join)), ByRef jList As List(Of BlockEditor.Join), _
                ByVal tablename As String, ByVal toTables As List(Of String), ByVal nestedLevel As Double, ByVal fromField As String, _
                ByVal toFields As List(Of String), ByVal allowDuplicates As Boolean, ByVal path As List(Of String), Optional ByVal filtersOnly As Boolean = False)
        Dim skipSelfJoins As Boolean = False
        Dim skipAllToJoins As Boolean = False

        ' Each hop costs 1, and each visited table also costs (its foreign keys + keys referencing
        ' it) / 60, so tables with many keys shorten the search. Example: from nestLevel 6 the
        ' first call leaves 5; a table with 40 keys and 20 references then drops it to 4 before
        ' its neighbours are visited.
        nestedLevel = nestedLevel - 1
        If path.Contains(tablename) Then
            If Not allowDuplicates Then Return
            nestedLevel = nestedLevel - 0
        End If
        If nestedLevel < 0 Then Return

        ' Each branch gets its own copy of the visited tables, so sibling branches do not see each
        ' other's tables.
        Dim tList As New List(Of String)
        If path.Count > 0 Then
            For Each s As String In path
                tList.Add(s)
            Next s
        End If
        tList.Add(tablename)

        Dim t As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)
        ' A join created for a foreign key leaves ToTable empty until the recursion reaches the
        ' parent table, where it is filled with the resolved definition.
        If jList.Count > 0 Then
            If jList(jList.Count - 1).FromTable Is Nothing Then
                jList(jList.Count - 1).FromTable = t
            ElseIf jList(jList.Count - 1).ToTable Is Nothing Then
                jList(jList.Count - 1).ToTable = t
            End If
        End If
        ' Without targets, every path reached is a result.
        If toTables Is Nothing OrElse toTables.Count = 0 Then
            resultList.Add(jList)
        End If

        If Not toTables Is Nothing AndAlso toTables.Count > 0 Then
            For Each toTable As String In toTables
                ' A path ending on a target is recorded. Without allowDuplicates the search stops
                ' here; with it, the search continues past the target and can find longer paths
                ' too.
                If String.Equals(tablename, toTable, StringComparison.InvariantCultureIgnoreCase) Then
                    resultList.Add(jList)
                    If Not allowDuplicates Then Return
                    Exit For
                End If
            Next toTable
        End If
        ' With several targets only keys referencing this table are followed; with a single target
        ' only this table's own foreign keys are.
        If filtersOnly Then
            If Not toTables Is Nothing AndAlso toTables.Count > 1 Then
                skipAllToJoins = True
            ElseIf Not toTables Is Nothing AndAlso toTables.Count = 1 Then
                skipSelfJoins = True
            End If
        End If

        Dim fkList As ArrayList = SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename).GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
        Dim flopList As ForeignKey() = SchemaMgr.GetTableLinkedForeignKeyReferences(t.Connection.DatabaseServer, t.Connection.DatabaseName, tablename)
        nestedLevel = nestedLevel - (fkList.Count + flopList.Length) / 60
        If Not fkList Is Nothing AndAlso fkList.Count > 0 AndAlso Not skipAllToJoins Then
            For Each fk As ForeignKey In fkList
                ' A source field restricts only the first hop, because recursive calls pass an
                ' empty field.
                If Not String.IsNullOrEmpty(fromField) Then
                    Dim fieldfound As Boolean = False
                    For Each fkc As ForeignKeyColumn In fk.Columns
                        If String.Equals(fkc.Name, fromField, StringComparison.InvariantCultureIgnoreCase) Then fieldfound = True
                    Next fkc
                    If Not fieldfound Then Continue For
                End If
                Dim skipTable As Boolean = False
                ' When toFields lines up with toTables, a key leading into target table tl is
                ' followed only if target field tf is among its parent-side columns.
                If toFields IsNot Nothing AndAlso toFields.Count > 0 AndAlso _
                    toTables IsNot Nothing AndAlso toFields.Count = toTables.Count Then
                    For i = 0 To toFields.Count - 1
                        Dim tf As String = toFields(i)
                        Dim tl As String = toTables(i)
                        If Not String.IsNullOrEmpty(tf) AndAlso Not String.IsNullOrEmpty(tl) AndAlso _
                            String.Equals(fk.ParentTable, tl, StringComparison.InvariantCultureIgnoreCase) Then
                            Dim foundToField As Boolean = False
                            For Each fkc As ForeignKeyColumn In fk.Columns
                                If String.Equals(fkc.ParentName, tf, StringComparison.InvariantCultureIgnoreCase) Then foundToField = True
                            Next fkc
                            If Not foundToField Then
                                skipTable = True
                                Exit For
                            End If
                        End If
                    Next i
                End If
                If skipTable Then Continue For

                ' Each column of a multi-column key becomes its own one-join branch, so a
                ' two-column key yields two alternative paths rather than one join on both
                ' columns.
                For z = 0 To fk.Columns.Count - 1
                    Dim j As New BlockEditor.Join
                    j.FromTable = t
                    j.FromField = CType(fk.Columns(z), ForeignKeyColumn).Name
                    j.ToField = CType(fk.Columns(z), ForeignKeyColumn).ParentName
                    j.ToTable = Nothing

                    ' The path is copied before the new join is appended so that sibling branches
                    ' extend separate lists.
                    Dim jList2 As List(Of BlockEditor.Join) = FieldTab.CloneJoinsList(jList)
                    jList2.Add(j)

                    GetJoinLists(resultList, jList2, fk.ParentTable, toTables, nestedLevel, "", toFields, allowDuplicates, tList, filtersOnly)
                Next z

            Next fk
        End If

        ' Keys in other tables that point at this table: the join runs from the referenced column
        ' here to the referencing column of the child table. Its destination is known at once, so
        ' the next call has nothing to fill in.
        If Not flopList Is Nothing AndAlso flopList.Length > 0 AndAlso Not skipSelfJoins Then
            For Each flop As ForeignKey In flopList
                If Not String.IsNullOrEmpty(fromField) Then
                    Dim fieldfound As Boolean = False
                    For Each fkc As ForeignKeyColumn In flop.Columns
                        If String.Equals(fkc.ParentName, fromField, StringComparison.InvariantCultureIgnoreCase) Then fieldfound = True
                    Next fkc
                    If Not fieldfound Then Continue For
                End If
                If flop.ChildTable IsNot Nothing Then
                    Dim skipTable As Boolean = False
                    If toFields IsNot Nothing AndAlso toFields.Count > 0 AndAlso _
                        toTables IsNot Nothing AndAlso toFields.Count = toTables.Count Then
                        For i = 0 To toFields.Count - 1
                            Dim tf As String = toFields(i)
                            Dim tl As String = toTables(i)
                            If Not String.IsNullOrEmpty(tf) AndAlso Not String.IsNullOrEmpty(tl) AndAlso _
                                String.Equals(flop.ChildTableName, tl, StringComparison.InvariantCultureIgnoreCase) Then
                                Dim foundToField As Boolean = False
                                For Each fkc As ForeignKeyColumn In flop.Columns
                                    If String.Equals(fkc.Name, tf, StringComparison.InvariantCultureIgnoreCase) Then foundToField = True
                                Next fkc
                                If Not foundToField Then
                                    skipTable = True
                                    Exit For
                                End If
                            End If
                        Next i
                    End If
                    ' The same target-field rule as for this table's own foreign keys, applied
                    ' from the child side.
                    If skipTable Then Continue For

                    For z = 0 To flop.Columns.Count - 1
                        Dim j As New BlockEditor.Join
                        j.FromTable = t
                        j.FromField = CType(flop.Columns(z), ForeignKeyColumn).ParentName
                        j.ToField = CType(flop.Columns(z), ForeignKeyColumn).Name
                        j.ToTable = flop.ChildTable
                        Dim jList2 As List(Of BlockEditor.Join) = FieldTab.CloneJoinsList(jList)
                        jList2.Add(j)
                        GetJoinLists(resultList, jList2, flop.ChildTableName, toTables, nestedLevel, "", toFields, allowDuplicates, tList, filtersOnly)
                    Next z
                End If
            Next flop
        End If
    End Sub
    ''' <summary>
    ''' Explores the tables reachable through foreign keys from fromTable within the depth budget
    ''' and returns a Hashtable from table name to the list of paths that reach it. Paths go through
    ''' ChartsTab.ReverseJoinList before storage, the call ApplyToLists uses to flip a path. An
    ''' entry for fromTable is created on the first call. An empty or unknown table name gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetTablesWithJoins(ByVal fromTable As String, Optional ByVal fromFieldName As String = "", _
                     Optional ByVal nestedLevel As Integer = 6, Optional ByVal allowAutoJoin As Boolean = True) As Hashtable
        If String.IsNullOrEmpty(fromTable) Then Return Nothing
        Dim t As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(fromTable)
        If t Is Nothing Then Return Nothing
        Dim result As New Hashtable
        GetTablesWithJoins(result, New List(Of BlockEditor.Join), fromTable, fromFieldName, nestedLevel, allowAutoJoin, New List(Of String))
        Return result
    End Function
    ''' <summary>
    ''' Uses the same budget, visited-table copies and pending-join handling as the private
    ''' GetJoinLists. Every reached table is recorded and no target stops the search; allowAutoJoin
    ''' plays the part of allowDuplicates.
    ''' </summary>
    Private Shared Sub GetTablesWithJoins(ByRef tablesHT As Hashtable, ByVal jList As List(Of BlockEditor.Join), _
                     ByVal toTableName As String, ByVal fromFieldName As String, _
                     ByVal nestedLevel As Double, ByVal allowAutoJoin As Boolean, ByVal path As List(Of String))
        nestedLevel = nestedLevel - 1
        If path.Contains(toTableName) Then
            If Not allowAutoJoin Then Return
            nestedLevel = nestedLevel - 0
        End If
        If nestedLevel < 0 Then Return

        Dim tList As New List(Of String)
        If path.Count > 0 Then
            For Each s As String In path
                tList.Add(s)
            Next s
        End If
        tList.Add(toTableName)

        Dim t As XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(toTableName)
        If jList.Count > 0 Then
            If jList(jList.Count - 1).FromTable Is Nothing Then
                jList(jList.Count - 1).FromTable = t
            ElseIf jList(jList.Count - 1).ToTable Is Nothing Then
                jList(jList.Count - 1).ToTable = t
            End If
        End If
        If Not tablesHT.ContainsKey(toTableName) Then
            Dim resultList As New List(Of List(Of BlockEditor.Join))
            tablesHT.Add(toTableName, resultList)
        End If
        Dim item As DictionaryEntry
        ' The loop finds the list registered for toTableName, matching keys with Object.Equals.
        For Each item In tablesHT
            If Object.Equals(item.Key, toTableName) Then
                CType(item.Value, List(Of List(Of BlockEditor.Join))).Add(ChartsTab.ReverseJoinList(jList))
                Exit For
            End If
        Next item

        Dim fkList As ArrayList = SchemaMgr.GetCurrentlyLinkedTableDefinition(toTableName).GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit)
        Dim flopList As ForeignKey() = SchemaMgr.GetTableLinkedForeignKeyReferences(t.Connection.DatabaseServer, t.Connection.DatabaseName, toTableName)
        nestedLevel = nestedLevel - (fkList.Count + flopList.Length) / 60
        If Not fkList Is Nothing AndAlso fkList.Count > 0 Then
            For Each fk As ForeignKey In fkList
                If Not String.IsNullOrEmpty(fromFieldName) Then
                    Dim fieldfound As Boolean = False
                    For Each fkc As ForeignKeyColumn In fk.Columns
                        If String.Equals(fkc.Name, fromFieldName, StringComparison.InvariantCultureIgnoreCase) Then fieldfound = True
                    Next fkc
                    If Not fieldfound Then Continue For
                End If

                For z = 0 To fk.Columns.Count - 1
                    Dim j As New BlockEditor.Join
                    j.FromTable = t
                    j.FromField = CType(fk.Columns(z), ForeignKeyColumn).Name
                    j.ToField = CType(fk.Columns(z), ForeignKeyColumn).ParentName
                    j.ToTable = Nothing

                    Dim jList2 As List(Of BlockEditor.Join) = FieldTab.CloneJoinsList(jList)
                    jList2.Add(j)
                    GetTablesWithJoins(tablesHT, jList2, fk.ParentTable, "", nestedLevel, allowAutoJoin, tList)
                Next z

            Next fk
        End If
        If Not flopList Is Nothing AndAlso flopList.Length > 0 Then
            For Each flop As ForeignKey In flopList
                If Not String.IsNullOrEmpty(fromFieldName) Then
                    Dim fieldfound As Boolean = False
                    For Each fkc As ForeignKeyColumn In flop.Columns
                        If String.Equals(fkc.ParentName, fromFieldName, StringComparison.InvariantCultureIgnoreCase) Then fieldfound = True
                    Next fkc
                    If Not fieldfound Then Continue For
                End If
                If flop.ChildTable IsNot Nothing Then

                    For z = 0 To flop.Columns.Count - 1
                        Dim j As New BlockEditor.Join
                        j.FromTable = t
                        j.FromField = CType(flop.Columns(z), ForeignKeyColumn).ParentName
                        j.ToField = CType(flop.Columns(z), ForeignKeyColumn).Name
                        j.ToTable = flop.ChildTable
                        Dim jList2 As List(Of BlockEditor.Join) = FieldTab.CloneJoinsList(jList)
                        jList2.Add(j)
                        GetTablesWithJoins(tablesHT, jList2, flop.ChildTableName, "", nestedLevel, allowAutoJoin, tList)
                    Next z
                End If
            Next flop
        End If
    End Sub
    ''' <summary>
    ''' In one column, leaves enabled only those buttons of enabled diagrams that carry a candidate
    ''' key from jlHT. HandleJoinsSelected passes an empty table after a finished path, which
    ''' disables every button in that column.
    ''' </summary>
    Private Sub DisableButtonsExceptForJoins(ByVal panelOrder As Integer, ByVal jlHT As Hashtable)
        Dim p As Panel
        Select Case panelOrder
            Case 0
                p = Me.pnl1Table
            Case 1
                p = Me.pnl2Table
            Case 2
                p = Me.pnl3Table
            Case 3
                p = Me.pnl4Table
            Case 4
                p = Me.pnl5Table
        End Select

        If Not p Is Nothing AndAlso p.Controls.Count > 0 Then
            For Each c As Control In p.Controls
                If c.Enabled AndAlso TypeOf c Is TableDiagram Then
                    CType(c, TableDiagram).DisableButtonsExceptForJoins(jlHT)
                End If
            Next c
        End If
    End Sub
#End Region

#Region "Joins Graph Drawing"
    Private Partial Class PanelDrawing
        ''' <summary>
        ''' Each column owns one PanelDrawing describing the path line through it: an incoming part
        ''' from the panel's left edge to the chosen destination button, and an outgoing part from
        ''' the chosen source button to the right edge, where the next column's incoming part takes
        ''' over. The constructor stores geometry and colours and creates the pens and brushes at
        ''' once.
        ''' </summary>
        Public Sub New(ByVal diagramLeftIdent As Integer, ByVal diagramRightIdent As Integer, ByVal panelWidth As Integer, ByVal leftColor As Color, ByVal rightColor As Color)
            _DiagramLeftIdent = diagramLeftIdent
            _DiagramRightIdent = diagramRightIdent
            _PanelWidth = panelWidth
            _LeftColor = leftColor
            _RightColor = rightColor

            Me.InitializeGraphics()
        End Sub

        ' This represents a line between (_StartLeft, _DiagramLeftIdent) and (_StartRight, _DiagramRightIdent) and (_StartLeft, _PanelWidth)
        Private _DiagramLeftIdent As Integer = -1
        Private _DiagramRightIdent As Integer = -1
        Private _StartLeft As Integer = -1
        Private _StartRight As Integer = -1
        Private _EndLeft As Integer = -1
        Private _PanelWidth As Integer = -1
        Private _ArrowAtTheEnd As Boolean = False
        ' colors
        Private _LeftColor As Color
        Private _RightColor As Color
        ' The line is drawn in different width and different color depending on a ContourColor
        Private _LeftPen As Pen
        Private _RightPen As Pen
        Private _ArrowPen As Pen
        Private _LeftBrush As SolidBrush
        Private _RightBrush As SolidBrush
        ' for pains outline
        Private _ContourColor As Color = Color.Black
        Private _ContourPen As Pen = New Pen(_ContourColor, 1.0F)
        Private _HalfSize As Integer = 2

        Public Property StartLeft() As Integer
            Get
                Return _StartLeft
            End Get
            Set(ByVal Value As Integer)
                _StartLeft = Value
            End Set
        End Property
        Public Property StartRight() As Integer
            Get
                Return _StartRight
            End Get
            Set(ByVal Value As Integer)
                _StartRight = Value
            End Set
        End Property
        Public Property EndLeft() As Integer
            Get
                Return Me._EndLeft
            End Get
            Set(ByVal Value As Integer)
                Me._EndLeft = Value
            End Set
        End Property
        Public Property DiagramLeftIdent() As Integer
            Get
                Return _DiagramLeftIdent
            End Get
            Set(ByVal Value As Integer)
                _DiagramLeftIdent = Value
            End Set
        End Property
        Public Property DiagramRightIdent() As Integer
            Get
                Return _DiagramRightIdent
            End Get
            Set(ByVal Value As Integer)
                _DiagramRightIdent = Value
            End Set
        End Property
        Public Property PanelWidth() As Integer
            Get
                Return _PanelWidth
            End Get
            Set(ByVal Value As Integer)
                _PanelWidth = Value
            End Set
        End Property
        Public Property ArrowAtTheEnd() As Boolean
            Get
                Return _ArrowAtTheEnd
            End Get
            Set(ByVal Value As Boolean)
                _ArrowAtTheEnd = Value
            End Set
        End Property
        ''' <summary>
        ''' The line pens are 2 × _HalfSize + 1 = 5 pixels wide; the arrow outline uses the right
        ''' colour at 1 pixel.
        ''' </summary>
        Private Sub InitializeGraphics()
            _LeftPen = New Pen(_LeftColor, _HalfSize * 2 + 1)
            _RightPen = New Pen(_RightColor, _HalfSize * 2 + 1)
            _ArrowPen = New Pen(_RightColor, 1)
            _LeftBrush = New SolidBrush(_LeftColor)
            _RightBrush = New SolidBrush(_RightColor)
        End Sub

        ''' <summary>
        ''' -1 draws nothing. The left line runs from the panel's left edge at StartLeft to the
        ''' diagram at EndLeft; the right line runs from the diagram at StartRight to the panel's
        ''' right edge and ends in an arrow head while ArrowAtTheEnd is set.
        ''' </summary>
        Friend Sub Draw(ByVal g As Graphics)
            ' With the values from Initialize, DiagramLeftIdent 15 puts the bend at x 7. The
            ' incoming line runs from x 0 to 7, turns to EndLeft and ends at x 15; the outgoing
            ' line runs from x 165 to 175, and the arrow head spans x 167 to 174.
            If _StartLeft >= 0 AndAlso _EndLeft >= 0 Then
                Dim middle As Integer = _DiagramLeftIdent \ 2
                g.DrawLines(_LeftPen, New Point() {New Point(0, _StartLeft), New Point(middle, _StartLeft), New Point(middle, _EndLeft), New Point(_DiagramLeftIdent, _EndLeft)})
            End If
            If _StartRight >= 0 Then
                g.DrawLine(_RightPen, _DiagramRightIdent, _StartRight, _PanelWidth, _StartRight)
                If _ArrowAtTheEnd Then
                    Dim head As Point() = {New Point(_PanelWidth - 8, _StartRight - 5), New Point(_PanelWidth - 1, _StartRight), New Point(_PanelWidth - 8, _StartRight + 5)}
                    g.FillPolygon(_RightBrush, head)
                    g.DrawPolygon(_ArrowPen, head)
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Orders candidate paths shorter first and, for equal lengths, join by join by table and field
    ''' names. A join matches its counterpart whether it is stored in the same or the opposite
    ''' direction, and 0 results only when every join matches. Example: [A.id → B.aid] and [B.aid →
    ''' A.id] compare equal through the second branch. Names are tested for equality with ordinal =,
    ''' and String.Compare decides the order.
    ''' </summary>
    Private Class JoinListComparer
        Implements IComparer(Of List(Of BlockEditor.Join))
        Sub New()
        End Sub
        Public Function Compare(ByVal x As List(Of BlockEditor.Join), ByVal y As List(Of BlockEditor.Join)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.List(Of BlockEditor.Join)).Compare
            If x.Count < y.Count Then
                Return -1
            ElseIf x.Count > y.Count Then
                Return 1
            Else
                For i = 0 To x.Count - 1
                    If x(i).FromTable.TableName = y(i).FromTable.TableName Then
                        If x(i).ToTable.TableName <> y(i).ToTable.TableName Then
                            Return String.Compare(x(i).ToTable.TableName, y(i).ToTable.TableName)
                        ElseIf x(i).FromField <> y(i).FromField Then
                            Return String.Compare(x(i).FromField, y(i).FromField)
                        ElseIf x(i).ToField <> y(i).ToField Then
                            Return String.Compare(x(i).ToField, y(i).ToField)
                        End If
                    ElseIf x(i).ToTable.TableName = y(i).FromTable.TableName Then
                        If x(i).FromTable.TableName <> y(i).ToTable.TableName Then
                            Return String.Compare(x(i).FromTable.TableName, y(i).ToTable.TableName)
                        ElseIf x(i).ToField <> y(i).FromField Then
                            Return String.Compare(x(i).ToField, y(i).FromField)
                        ElseIf x(i).FromField <> y(i).ToField Then
                            Return String.Compare(x(i).FromField, y(i).ToField)
                        End If
                    ElseIf x(i).FromTable.TableName = y(i).ToTable.TableName Then
                        If x(i).ToTable.TableName <> y(i).FromTable.TableName Then
                            Return String.Compare(x(i).ToTable.TableName, y(i).FromTable.TableName)
                        ElseIf x(i).FromField <> y(i).ToField Then
                            Return String.Compare(x(i).FromField, y(i).ToField)
                        ElseIf x(i).ToField <> y(i).FromField Then
                            Return String.Compare(x(i).ToField, y(i).FromField)
                        End If
                    Else
                        ' Joins that share no table are ordered by their From table names.
                        Return String.Compare(x(i).FromTable.TableName, y(i).FromTable.TableName)
                    End If
                Next i
            End If
            Return 0
        End Function
    End Class
    ''' <summary>
    ''' Bordered panel showing one table in one column: its name, an optional "As alias" label and
    ''' one button per key field, with primary key columns first and marked by a key image. Each
    ''' button maps to a Hashtable from candidate key to path for the candidates that use that field
    ''' in this column. Clicks reach the owner through the delegates passed to the constructor.
    ''' </summary>
    Private Class TableDiagram
        Inherits Panel
#Region "Constants"
        Public Const LabelHeight As Integer = 20
        Public Const ButtonHeight As Integer = 20
#End Region
#Region " Properties "
        Private _Table As XmlTableDefinition
        Private _PK As List(Of String)
        Private _FK As List(Of String)
        ''' <summary>
        ''' Candidates registered by AddJoinList before CreateControl runs; ProcessJoinsSelected
        ''' removes those that no longer fit the user's picks.
        ''' </summary>
        Private _JLHT As Hashtable
        ''' <summary>
        ''' Button to Hashtable of candidate key → path; _FKButtons has the same shape for the
        ''' non-key fields.
        ''' </summary>
        Private _PKButtons As Hashtable
        Private _FKButtons As Hashtable
        Private _FirstColor As Color
        Private _SecondColor As Color
        Private _ThirdColor As Color
        Private _ForthColor As Color
        Private _SelectingColor As Color
        ''' <summary>
        ''' Column of this diagram, which is its position along the path.
        ''' </summary>
        Private _TableOrder As Integer
        Private _GetJoinSelection As GetRadioSelectionDelegate
        Private _UpdateAliases As UpdateAliasesDelegate
        Private _RaiseJoinsSelected As RaiseJoinsSelectedDelegate
        ''' <summary>
        ''' Copy of the owner's _SelectedJoin, refreshed through _GetJoinSelection at the start of
        ''' each handler.
        ''' </summary>
        Private _Selection As Integer
        Private _DiagramWidth As Integer
        Private _Name As Label
        Private _AliasName As Label
        Public ReadOnly Property TableName() As String
            Get
                Return _Table.TableName
            End Get
        End Property
        Public Property TableOrder() As Integer
            Get
                Return Me._TableOrder
            End Get
            Set(ByVal Value As Integer)
                Me._TableOrder = Value
            End Set
        End Property
#End Region
        ''' <summary>
        ''' Stores the table, colours and delegates. The primary key columns read here are replaced
        ''' in CreateControl by the "PK" list from the shared keys table.
        ''' </summary>
        Public Sub New(ByVal table As XmlTableDefinition, _
                        ByVal getJoinSelection As GetRadioSelectionDelegate, _
                        ByVal updateAliases As UpdateAliasesDelegate, _
                        ByVal raiseJoinsSelected As RaiseJoinsSelectedDelegate, _
                        ByVal fColor As Color, ByVal sColor As Color, ByVal tColor As Color, ByVal foColor As Color)
            Me._Table = table
            _JLHT = New Hashtable
            _PK = New List(Of String)
            _FK = New List(Of String)
            _PKButtons = New Hashtable
            _FKButtons = New Hashtable
            _Name = New Label
            _AliasName = New Label
            _FirstColor = fColor
            _SecondColor = sColor
            _ThirdColor = tColor
            _ForthColor = foColor
            _GetJoinSelection = getJoinSelection
            _UpdateAliases = updateAliases
            _RaiseJoinsSelected = raiseJoinsSelected
            If _Table.HasPrimayKey Then
                For Each p As String In _Table.GetPrimaryColumns
                    _PK.Add(p)
                Next
            End If
        End Sub
        ''' <summary>
        ''' A table in the middle of a path reaches this diagram twice, as the To side of one join
        ''' and the From side of the next, so a repeated key is ignored.
        ''' </summary>
        Public Sub AddJoinList(ByVal jl As List(Of BlockEditor.Join), ByVal joinNumber As Integer)
            If Me._JLHT.ContainsKey(joinNumber) Then Return
            Me._JLHT.Add(joinNumber, jl)
        End Sub
        ''' <summary>
        ''' Attaches one candidate to the buttons it uses in this column: the source field of the
        ''' join leaving this column (index _TableOrder) and the destination field of the join
        ''' entering it (index _TableOrder − 1). Primary key buttons are searched first, and names
        ''' match case-sensitively. Example: for [A.x → B.y, B.z → C.w], the diagram of B in column
        ''' 1 attaches the candidate to buttons z and y.
        ''' </summary>
        Private Sub AddJoinListToButtons(ByVal de As DictionaryEntry)
            If IsNothing(de) Then Return
            Dim jl As List(Of BlockEditor.Join) = de.Value
            Dim joinNumber As Integer = DirectCast(de.Key, Integer)

            If jl.Count > _TableOrder Then
                Dim en As IDictionaryEnumerator
                Dim j As BlockEditor.Join = jl(_TableOrder)
                Dim buttonFound As Boolean = False
                en = _PKButtons.GetEnumerator
                While en.MoveNext
                    If CType(en.Key, Button).Text.Equals(j.FromField) Then
                        buttonFound = True
                        If Not CType(en.Value, Hashtable).ContainsKey(joinNumber) Then
                            CType(en.Value, Hashtable).Add(joinNumber, jl)
                        End If
                        Exit While
                    End If
                End While
                If Not buttonFound Then
                    en = _FKButtons.GetEnumerator
                    While en.MoveNext
                        If CType(en.Key, Button).Text.Equals(j.FromField) Then
                            buttonFound = True
                            If Not CType(en.Value, Hashtable).ContainsKey(joinNumber) Then
                                CType(en.Value, Hashtable).Add(joinNumber, jl)
                            End If
                            Exit While
                        End If
                    End While
                End If
            End If
            If jl.Count > _TableOrder - 1 AndAlso _TableOrder > 0 Then
                Dim en As IDictionaryEnumerator
                Dim j As BlockEditor.Join = jl(_TableOrder - 1)
                Dim buttonFound As Boolean = False
                en = _PKButtons.GetEnumerator
                While en.MoveNext
                    If CType(en.Key, Button).Text.Equals(j.ToField) Then
                        buttonFound = True
                        If Not CType(en.Value, Hashtable).ContainsKey(joinNumber) Then
                            CType(en.Value, Hashtable).Add(joinNumber, jl)
                        End If
                        Exit While
                    End If
                End While
                If Not buttonFound Then
                    en = _FKButtons.GetEnumerator
                    While en.MoveNext
                        If CType(en.Key, Button).Text.Equals(j.ToField) Then
                            buttonFound = True
                            If Not CType(en.Value, Hashtable).ContainsKey(joinNumber) Then
                                CType(en.Value, Hashtable).Add(joinNumber, jl)
                            End If
                            Exit While
                        End If
                    End While
                End If
            End If
        End Sub
        ''' <summary>
        ''' Shows the alias under the table name, placing it below one or two name lines by the same
        ''' 130-pixel width test that CreateControl uses. It then pushes every button down by the
        ''' alias height, 20 or 40, and grows the diagram by the same amount; the owner restacks the
        ''' column afterwards.
        ''' </summary>
        Private Sub AddAliasLabel(ByVal aliasLabel As String)
            Const AliasWidth As Integer = 130
            Dim posY As Integer = 0

            _AliasName.Text = aliasLabel
            _AliasName.Font = _Name.Font

            _Name.Location = New Point(10, 2)
            If _Name.PreferredWidth > AliasWidth Then
                posY += 43
            Else
                posY += 23
            End If
            _AliasName.Location = New Point(10, posY)

            Dim yShift As Integer = 0
            If _AliasName.PreferredWidth > AliasWidth Then
                _AliasName.Size = New Size(AliasWidth, 40)
                yShift = 40
            Else
                _AliasName.Size = New Size(AliasWidth, 20)
                yShift = 20
            End If

            _AliasName.Visible = True

            Dim c As Control
            For Each c In Me.Controls
                If TypeOf (c) Is Button Then
                    c.Location = New Point(c.Location.X, c.Location.Y + yShift)
                End If
            Next c
            Me.Size = New Size(Me.Size.Width, Me.Size.Height + yShift)
        End Sub
        ''' <summary>
        ''' Builds the diagram from the shared keys table, which needs an entry for this table: a
        ''' bold name label, two lines when wider than diagramWidth − 20, a hidden alias label,
        ''' primary key buttons, then the remaining key fields. Buttons are 20 high, or 40 when the
        ''' text needs two lines, with 1 pixel between them. Example: width 150, short name, two
        ''' fields → buttons at y 23 and 44, diagram 150 × 70.
        ''' </summary>
        Public Overloads Sub CreateControl(ByVal keys As Hashtable, ByVal diagramWidth As Integer, Optional ByVal disableButtons As Boolean = False)
            Me._DiagramWidth = diagramWidth
            Me.BackColor = SystemColors.ControlLightLight
            Me.BorderStyle = BorderStyle.FixedSingle
            Dim w As Integer = CInt(diagramWidth - 20)
            Dim buttonX As Integer = CInt(diagramWidth - 20)
            Dim posY As Integer = 0

            _Name.Text = GalvaVik.Designer.TableNamingManager.GetSchemaAndTableDisplayText(_Table.TableName, True) & " Table"
            _Name.ImageAlign = ContentAlignment.TopCenter
            Dim fnt As Font = Me.Font
            Dim fnt2 As Font = New System.Drawing.Font(fnt.FontFamily, fnt.Size - 1, fnt.Style, fnt.Unit)
            _Name.Font = New System.Drawing.Font(fnt, FontStyle.Bold)
            _AliasName.Font = _Name.Font

            _Name.Location = New Point(10, 2)
            If _Name.PreferredWidth > w Then
                _Name.Size = New Size(w, 40)
                posY += 43
            Else
                _Name.Size = New Size(w, 20)
                posY += 23
            End If
            _AliasName.Location = New Point(10, posY)

            Me.Controls.Add(_Name)
            Me.Controls.Add(_AliasName)
            _AliasName.Visible = False

            _PK = CType(CType(keys(_Table.TableName), Hashtable)("PK"), List(Of String))
            For Each key As String In _PK
                Dim b As New Button
                b.Font = fnt2
                b.Text = key
                b.Image = GalvaVik.DesignerUI.Main.MainForm.LoadImageResource("Key.png")
                b.ImageAlign = ContentAlignment.TopLeft
                b.TextImageRelation = TextImageRelation.ImageBeforeText
                b.TextAlign = ContentAlignment.MiddleLeft
                b.Location = New Point(10, posY)
                If b.PreferredSize.Width > buttonX Then
                    b.Size = New Size(buttonX, 40)
                    posY += 41
                Else
                    b.Size = New Size(buttonX, 20)
                    posY += 21
                End If
                b.BackColor = SystemColors.Control
                AddHandler b.Click, AddressOf Me.btn_Click
                Dim j As New Hashtable
                _PKButtons.Add(b, j)
                b.Enabled = Not disableButtons
                Me.Controls.Add(b)
            Next

            _FK = New List(Of String)
            For Each key As String In CType(CType(keys(_Table.TableName), Hashtable)("Keys"), List(Of String))
                If Not _PK.Contains(key) Then _FK.Add(key)
            Next
            For Each key As String In _FK
                Dim b As New Button
                b.Font = fnt2
                b.Text = key
                b.TextAlign = ContentAlignment.MiddleLeft
                b.Location = New Point(10, posY)
                If b.PreferredSize.Width > buttonX Then
                    b.Size = New Size(buttonX, 40)
                    posY += 41
                Else
                    b.Size = New Size(buttonX, 20)
                    posY += 21
                End If
                b.BackColor = SystemColors.Control
                AddHandler b.Click, AddressOf Me.btn_Click
                Dim j As New Hashtable
                _FKButtons.Add(b, j)
                b.Enabled = Not disableButtons
                Me.Controls.Add(b)
            Next

            ' Candidates registered earlier can only be attached now, because the buttons they map
            ' to did not exist before.
            For Each de As DictionaryEntry In _JLHT
                AddJoinListToButtons(de)
            Next
            Me.Size = New Size(diagramWidth, posY + 5)
        End Sub
        ''' <summary>
        ''' Hashtable key order is not the on-screen order, so the list is not in display order.
        ''' </summary>
        Public Function GetButtons() As List(Of Button)
            Dim l As New List(Of Button)
            Dim b As Button
            For Each b In _PKButtons.Keys
                l.Add(b)
            Next
            For Each b In _FKButtons.Keys
                l.Add(b)
            Next
            Return l
        End Function
        ''' <summary>
        ''' Colours the button with the current step's colour and keeps the candidates from this
        ''' button whose join at the current step matches it. Right of the step's source column, a
        ''' candidate must arrive at this table on this field; in the source column, it must leave
        ''' it on this field. Arriving also aliases the table for this column. A name differing from
        ''' the code name, meaning the table appeared earlier, is shown as "As …". The filtered set
        ''' and the button's vertical centre go to the owner.
        ''' </summary>
        Private Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            _GetJoinSelection.Invoke(_Selection)
            Select Case _Selection
                Case 0
                    CType(sender, Button).BackColor = _FirstColor
                Case 1
                    CType(sender, Button).BackColor = _SecondColor
                Case 2
                    CType(sender, Button).BackColor = _ThirdColor
                Case 3
                    CType(sender, Button).BackColor = _ForthColor
                Case Else
                    CType(sender, Button).BackColor = _FirstColor
            End Select

            ' Primary key buttons are looked up first; an empty or missing map there falls back to
            ' the other buttons.
            Dim ht As Hashtable = CType(_PKButtons(CType(sender, Button)), Hashtable)
            If ht Is Nothing OrElse ht.Count = 0 Then ht = CType(_FKButtons(CType(sender, Button)), Hashtable)
            Dim b As Boolean = False
            Dim ht2 As New Hashtable
            Dim de As DictionaryEntry
            For Each de In ht
                Dim j As Join = CType(de.Value, List(Of Join))(_Selection)
                If _TableOrder > _Selection Then
                    If j.ToTable.TableName = _Table.TableName AndAlso j.ToField = CType(sender, Button).Text Then
                        b = True
                        ht2.Add(de.Key, de.Value)
                    End If
                ElseIf _TableOrder = _Selection Then
                    If j.FromTable.TableName = _Table.TableName AndAlso j.FromField = CType(sender, Button).Text Then
                        ht2.Add(de.Key, de.Value)
                    End If
                End If
            Next de

            Dim aliasName As String
            If b Then

                aliasName = _UpdateAliases.Invoke(_Table.TableCodeName, Me._TableOrder)
                If Not String.Equals(aliasName, _Table.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                    AddAliasLabel("As " & aliasName)
                    ' An empty table name makes UpdateAliases restack this column now that the
                    ' alias label has made the diagram taller.
                    _UpdateAliases.Invoke("", Me._TableOrder)
                End If
            End If

            Dim y As Integer = CType(sender, Button).Location.Y + CType(sender, Button).Height \ 2
            _RaiseJoinsSelected.Invoke(Me, ht2, _Selection, Me._TableOrder, y)

        End Sub
        ''' <summary>
        ''' Clicks the first button, primary key buttons first, whose map holds the candidate key;
        ''' nothing happens when none does.
        ''' </summary>
        Public Sub ClickButtonWithJoin(ByVal JoinNumber As Integer)
            Dim en As IDictionaryEnumerator
            en = _PKButtons.GetEnumerator
            While en.MoveNext
                If CType(en.Value, Hashtable).ContainsKey(JoinNumber) Then
                    CType(en.Key, Button).PerformClick()
                    Return
                End If
            End While
            en = _FKButtons.GetEnumerator
            While en.MoveNext
                If CType(en.Value, Hashtable).ContainsKey(JoinNumber) Then
                    CType(en.Key, Button).PerformClick()
                    Return
                End If
            End While
        End Sub
        ''' <summary>
        ''' Disables every button, then re-enables those whose map holds at least one key of jlHT;
        ''' with an empty jlHT all of them stay disabled.
        ''' </summary>
        Public Sub DisableButtonsExceptForJoins(ByVal jlHT As Hashtable)
            _GetJoinSelection.Invoke(_Selection)
            Dim b As Button
            Dim en As IDictionaryEnumerator
            For Each b In _PKButtons.Keys
                b.Enabled = False
            Next b

            For Each b In _FKButtons.Keys
                b.Enabled = False
            Next b

            en = _PKButtons.GetEnumerator
            en.Reset()
            Dim jen As IDictionaryEnumerator
            While en.MoveNext
                jen = CType(en.Value, Hashtable).GetEnumerator
                While jen.MoveNext
                    If jlHT.ContainsKey(jen.Key) Then
                        CType(en.Key, Button).Enabled = True
                    End If
                End While
            End While
            en = _FKButtons.GetEnumerator
            en.Reset()
            While en.MoveNext
                jen = CType(en.Value, Hashtable).GetEnumerator
                While jen.MoveNext
                    If jlHT.ContainsKey(jen.Key) Then
                        CType(en.Key, Button).Enabled = True
                    End If
                End While
            End While
        End Sub
        ''' <summary>
        ''' Updates this diagram after a click in column originTableOrder and returns the buttons it
        ''' enabled. Diagrams left of that column are untouched; for the rest, all buttons are first
        ''' disabled. Right of the step's source column, a diagram enables the step's destination
        ''' buttons after a source click next to it, or the next step's source buttons when its own
        ''' destination was clicked. Candidates missing from jlHT or too short are removed. Origin
        ''' −1 is the initial pass for column 0.
        ''' </summary>
        Public Function ProcessJoinsSelected(ByVal jlHT As Hashtable, ByVal originTableOrder As Integer, ByVal disable As Boolean) As List(Of Button)
            Dim btnList As New List(Of Button)
            If _TableOrder < originTableOrder Then Return btnList
            _GetJoinSelection.Invoke(_Selection)
            Dim b As Button
            For Each b In _PKButtons.Keys
                b.Enabled = False
            Next b

            For Each b In _FKButtons.Keys
                b.Enabled = False
            Next b

            If _TableOrder > _Selection Then
                Dim hk As List(Of Integer) = New List(Of Integer)
                Dim en As IDictionaryEnumerator
                en = _PKButtons.GetEnumerator
                en.Reset()
                While en.MoveNext
                    Dim jen As IDictionaryEnumerator
                    jen = CType(en.Value, Hashtable).GetEnumerator
                    While jen.MoveNext
                        If jlHT.ContainsKey(jen.Key) Then
                            ' A source was clicked in the column to the left; enable the field of
                            ' this table that the candidate's current join arrives at.
                            If (_TableOrder = originTableOrder + 1 AndAlso _
                                 _Selection >= 0 AndAlso _TableOrder = _Selection + 1) Then
                                If CType(jen.Value, List(Of BlockEditor.Join)).Count > _Selection Then
                                    Dim j As Join = CType(jen.Value, List(Of BlockEditor.Join))(_Selection)
                                    If j.ToTable.TableName = _Table.TableName AndAlso j.ToField = CType(en.Key, Button).Text Then
                                        CType(en.Key, Button).Enabled = True
                                        If Not btnList.Contains(CType(en.Key, Button)) Then btnList.Add(CType(en.Key, Button))
                                    End If
                                Else
                                    'The current table diagram has shorter join list than the selected join list.
                                    If Not hk.Contains(DirectCast(jen.Key, Integer)) Then hk.Add(DirectCast(jen.Key, Integer))
                                End If
                            ElseIf (_TableOrder = originTableOrder AndAlso _
                                _TableOrder = _Selection + 1) Then
                                ' This diagram's destination button was just clicked; enable the
                                ' field the candidate's next join leaves from, so the user can
                                ' continue in the same column.
                                If CType(jen.Value, List(Of BlockEditor.Join)).Count > _Selection + 1 Then
                                    Dim j As Join = CType(jen.Value, List(Of BlockEditor.Join))(_Selection + 1)
                                    If j.FromTable.TableName = _Table.TableName AndAlso j.FromField = CType(en.Key, Button).Text Then
                                        CType(en.Key, Button).Enabled = True
                                        If Not btnList.Contains(CType(en.Key, Button)) Then btnList.Add(CType(en.Key, Button))
                                    End If
                                End If
                            End If
                        Else
                            ' if a joinnumber in _PKbutton corroesponding table is not in the selected jlHT, mark it.
                            If Not hk.Contains(DirectCast(jen.Key, Integer)) Then hk.Add(DirectCast(jen.Key, Integer))
                        End If
                    End While
                End While

                en = _FKButtons.GetEnumerator
                en.Reset()
                While en.MoveNext
                    Dim ben As IDictionaryEnumerator
                    ben = CType(en.Value, Hashtable).GetEnumerator
                    While ben.MoveNext
                        If jlHT.ContainsKey(ben.Key) Then
                            If _TableOrder = originTableOrder + 1 AndAlso _
                                _Selection >= 0 AndAlso _TableOrder = _Selection + 1 Then
                                If CType(ben.Value, List(Of BlockEditor.Join)).Count > _Selection Then
                                    Dim j As Join = CType(ben.Value, List(Of BlockEditor.Join))(_Selection)
                                    If j.ToTable.TableName = _Table.TableName AndAlso j.ToField = CType(en.Key, Button).Text Then
                                        CType(en.Key, Button).Enabled = True
                                        If Not btnList.Contains(CType(en.Key, Button)) Then btnList.Add(CType(en.Key, Button))
                                    End If
                                Else
                                    'The current table diagram has shorter join list than the selected join list.
                                    If Not hk.Contains(DirectCast(ben.Key, Integer)) Then hk.Add(DirectCast(ben.Key, Integer))
                                End If
                            ElseIf _TableOrder = originTableOrder AndAlso _
                                _TableOrder = _Selection + 1 Then
                                If CType(ben.Value, List(Of BlockEditor.Join)).Count > _Selection + 1 Then
                                    Dim j As Join = CType(ben.Value, List(Of BlockEditor.Join))(_Selection + 1)
                                    If j.FromTable.TableName = _Table.TableName AndAlso j.FromField = CType(en.Key, Button).Text Then
                                        CType(en.Key, Button).Enabled = True
                                        If Not btnList.Contains(CType(en.Key, Button)) Then btnList.Add(CType(en.Key, Button))
                                    End If
                                End If
                            End If
                        Else
                            ' if a joinnumber in _FKbutton corroesponding table is not in the selected jlHT, mark it.
                            If Not hk.Contains(DirectCast(ben.Key, Integer)) Then hk.Add(DirectCast(ben.Key, Integer))
                        End If
                    End While
                End While

                ' Removed keys leave the diagram and every button map, so later clicks cannot
                ' bring those candidates back until InitializeDiagrams rebuilds the diagrams.
                For Each i As Integer In hk
                    _JLHT.Remove(i)

                    en = _PKButtons.GetEnumerator
                    en.Reset()
                    While en.MoveNext
                        CType(en.Value, Hashtable).Remove(i)
                    End While
                    en = _FKButtons.GetEnumerator
                    en.Reset()
                    While en.MoveNext
                        CType(en.Value, Hashtable).Remove(i)
                    End While
                Next i

                ' A diagram with no candidates left is greyed and disabled; disable forces the
                ' same for a table already active in an earlier column.
                If _JLHT.Count = 0 Then
                    For Each b In _PKButtons.Keys
                        b.BackColor = SystemColors.Control
                    Next b
                    For Each b In _FKButtons.Keys
                        b.BackColor = SystemColors.Control
                    Next b
                    Me.BackColor = SystemColors.Control
                    Me.Enabled = False
                ElseIf Not disable Then
                    Me.Enabled = True
                    Me.Visible = True
                End If
                If disable Then Me.Enabled = False

            ElseIf _TableOrder = 0 AndAlso _Selection = 0 AndAlso originTableOrder = -1 Then
                ' Initial pass in column 0 at step 0: a button is enabled and listed once per
                ' candidate whose first join leaves this table.
                Dim en As IDictionaryEnumerator
                en = _PKButtons.GetEnumerator
                en.Reset()
                While en.MoveNext
                    Dim jen As IDictionaryEnumerator
                    jen = CType(en.Value, Hashtable).GetEnumerator
                    While jen.MoveNext
                        If jlHT.ContainsKey(jen.Key) Then
                            Dim j As Join = CType(jen.Value, List(Of BlockEditor.Join))(_Selection)
                            If j.FromTable.TableName = _Table.TableName Then
                                CType(en.Key, Button).Enabled = True
                                btnList.Add(CType(en.Key, Button))
                            End If
                        End If
                    End While
                End While

                en = _FKButtons.GetEnumerator
                en.Reset()
                While en.MoveNext
                    Dim jen As IDictionaryEnumerator
                    jen = CType(en.Value, Hashtable).GetEnumerator
                    While jen.MoveNext
                        If jlHT.ContainsKey(jen.Key) Then
                            Dim j As Join = CType(jen.Value, List(Of BlockEditor.Join))(_Selection)
                            If j.FromTable.TableName = _Table.TableName Then
                                CType(en.Key, Button).Enabled = True
                                btnList.Add(CType(en.Key, Button))
                            End If
                        End If
                    End While
                End While

            End If
            Return btnList
        End Function
    End Class
    ''' <summary>
    ''' Returns the first diagram in the panel whose table name equals tableName exactly
    ''' (case-sensitive), or Nothing, including for a missing panel.
    ''' </summary>
    Private Function GetDiagram(ByVal panel As Panel, ByVal tableName As String) As TableDiagram
        If Not panel Is Nothing AndAlso panel.Controls.Count > 0 Then
            Dim c As Control
            For Each c In panel.Controls
                If TypeOf c Is TableDiagram AndAlso CType(c, TableDiagram).TableName = tableName Then
                    Return CType(c, TableDiagram)
                End If
            Next c
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the y just below the lowest control, plus 5, and at least 25; the next diagram or
    ''' the More button goes there. Example: a label from 0 to 20 leaves 25, while a diagram from 35
    ''' to 105 gives 110.
    ''' </summary>
    Private Function GetPosition(ByVal panel As Panel) As Integer
        If Not panel Is Nothing AndAlso panel.Controls.Count > 0 Then
            Dim maxY As Integer = 25
            Dim c As Control
            For Each c In panel.Controls
                If c.Location.Y + c.Size.Height > maxY Then
                    maxY = c.Location.Y + c.Size.Height + 5
                End If
            Next c
            Return maxY
        End If
        Return 25
    End Function
    ''' <summary>
    ''' Maps column index 0–4 to its panel and returns Nothing for any other index, so a laid-out
    ''' path can hold at most five tables.
    ''' </summary>
    Private Function GetPanel(ByVal TableOrder As Integer) As Panel
        Select Case TableOrder
            Case 0
                Return pnl1Table
            Case 1
                Return pnl2Table
            Case 2
                Return pnl3Table
            Case 3
                Return pnl4Table
            Case 4
                Return pnl5Table
            Case Else
                Return Nothing
        End Select

    End Function
    ''' <summary>
    ''' Shows and enables column startingPanel and every column to its right, leaving earlier
    ''' columns as they are; btnMore_Click uses it to reopen columns that JoinSelected hid.
    ''' </summary>
    Private Sub EnablePanels(Optional ByVal startingPanel As Integer = 0)
        Select Case startingPanel
            Case 0
                pnl1Table.Visible = True
                pnl1Table.Enabled = True
                pnl2Table.Enabled = True
                pnl2Table.Visible = True
                pnl3Table.Visible = True
                pnl3Table.Enabled = True
                pnl4Table.Enabled = True
                pnl4Table.Visible = True
                pnl5Table.Enabled = True
                pnl5Table.Visible = True
            Case 1
                pnl2Table.Enabled = True
                pnl2Table.Visible = True
                pnl3Table.Visible = True
                pnl3Table.Enabled = True
                pnl4Table.Enabled = True
                pnl4Table.Visible = True
                pnl5Table.Enabled = True
                pnl5Table.Visible = True
            Case 2
                pnl3Table.Visible = True
                pnl3Table.Enabled = True
                pnl4Table.Enabled = True
                pnl4Table.Visible = True
                pnl5Table.Enabled = True
                pnl5Table.Visible = True
            Case 3
                pnl4Table.Enabled = True
                pnl4Table.Visible = True
                pnl5Table.Enabled = True
                pnl5Table.Visible = True
            Case 4
                pnl5Table.Enabled = True
                pnl5Table.Visible = True
        End Select
    End Sub
    ''' <summary>
    ''' Resets every column's colour and label, then highlights columns pnlStartIndex and
    ''' pnlStartIndex + 1 and gives both the taller height so the pair reads as one block. pnlText
    ''' goes into the left column's label for textpnlIndex 0, otherwise into the right one's.
    ''' Indexes outside 0–3 only reset.
    ''' </summary>
    Private Sub SelectPanel(ByVal pnlStartIndex As Integer, ByVal textpnlIndex As Integer, ByVal pnlText As String, ByVal selectedColor As Color)
        pnl1Table.BackColor = _PanelColor
        pnl2Table.BackColor = _PanelColor
        pnl3Table.BackColor = _PanelColor
        pnl4Table.BackColor = _PanelColor
        pnl5Table.BackColor = _PanelColor

        lblPnl1.Text = ""
        lblPnl2.Text = ""
        lblPnl3.Text = ""
        lblPnl4.Text = ""
        lblpnl5.Text = ""

        Select Case pnlStartIndex
            Case 0
                If pnl1Table.Height > pnl2Table.Height Then pnl2Table.Height = pnl1Table.Height
                If pnl2Table.Height > pnl1Table.Height Then pnl1Table.Height = pnl2Table.Height
                pnl1Table.BackColor = selectedColor
                pnl2Table.BackColor = selectedColor
                If textpnlIndex = 0 Then
                    lblPnl1.Text = pnlText
                Else
                    lblPnl2.Text = pnlText
                End If

            Case 1
                If pnl2Table.Height > pnl3Table.Height Then pnl3Table.Height = pnl2Table.Height
                If pnl3Table.Height > pnl2Table.Height Then pnl2Table.Height = pnl3Table.Height
                pnl2Table.BackColor = selectedColor
                pnl3Table.BackColor = selectedColor
                If textpnlIndex = 0 Then
                    lblPnl2.Text = pnlText
                Else
                    lblPnl3.Text = pnlText
                End If

            Case 2
                If pnl3Table.Height > pnl4Table.Height Then pnl4Table.Height = pnl3Table.Height
                If pnl4Table.Height > pnl3Table.Height Then pnl3Table.Height = pnl4Table.Height
                pnl3Table.BackColor = selectedColor
                pnl4Table.BackColor = selectedColor
                If textpnlIndex = 0 Then
                    lblPnl3.Text = pnlText
                Else
                    lblPnl4.Text = pnlText
                End If

            Case 3
                If pnl4Table.Height > pnl5Table.Height Then pnl5Table.Height = pnl4Table.Height
                If pnl5Table.Height > pnl4Table.Height Then pnl4Table.Height = pnl5Table.Height
                pnl4Table.BackColor = selectedColor
                pnl5Table.BackColor = selectedColor
                If textpnlIndex = 0 Then
                    lblPnl4.Text = pnlText
                Else
                    lblpnl5.Text = pnlText
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Hands out the alias for a table placed in column tableOrder: the code name on first use,
    ''' then the code name followed by the count of earlier uses. Example: Cust, then Cust1, then
    ''' Cust2. An empty name instead restacks that column and returns "". Hashtable.Add throws when
    ''' the column already has an alias; InitializeDiagrams clears the table before each rebuild.
    ''' </summary>
    Private Function UpdateAliases(ByVal tableCodeName As String, ByVal tableOrder As Integer) As String
        If String.IsNullOrEmpty(tableCodeName) Then
            Dim curPanel As Panel = Me.GetPanel(tableOrder)
            Me.RedrawAllDiagramControls(curPanel)
            Dim y As Integer = Me.GetPosition(curPanel)
            curPanel.Size = New Size(curPanel.Width, y)
            Return ""
        End If

        Dim aliasName As String = tableCodeName
        If _TableNamesUsed(tableCodeName) Is Nothing Then
            Dim tl As New List(Of String)
            _TableNamesUsed.Add(tableCodeName, tl)

        Else
            aliasName = tableCodeName & CType(_TableNamesUsed(tableCodeName), List(Of String)).Count.ToString
        End If
        CType(_TableNamesUsed(tableCodeName), List(Of String)).Add(aliasName)
        _AliasesHT.Add(tableOrder, aliasName)
        Return aliasName
    End Function
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Starts Change Path. The selection and the candidates are forgotten so the guard in
    ''' InitializeDiagrams lets it rebuild, and Edit is flagged so every candidate is drawn without
    ''' auto-selection. The wizard is then told that picking has restarted.
    ''' </summary>
    Public Sub HandleEdit()
        _SelectedModifiedJoinList = Nothing
        If _SelectedModifiedJoinList IsNot Nothing Then _SelectedModifiedJoinList.Clear()
        Me._EditWasClicked = True
        Me._MoreWasClicked = False
        Me._JLHT.Clear()
        Me._SelectionCompleted = False
        _RaiseSelectionStarted.Invoke()
        Me._SelectedJoin = 0

        SelectPanel(0, 0, _SelectSource, _panelSelectedColor)
        InitializeDiagrams()
    End Sub

    ''' <summary>
    ''' Continues past a completed path to the longer candidates left in _JLHT. It reopens the
    ''' columns from the next one on and replays a destination click on the current step. That
    ''' replay has sender Nothing, so no line is drawn and nothing completes; it advances the step
    ''' and offers the next column's source fields. The button is disabled first, so a second click
    ''' does nothing.
    ''' </summary>
    Private Sub btnMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CType(sender, Button).Enabled Then Return
        Me.Controls.Remove(Me.pbxBulb)
        CType(sender, Button).Enabled = False
        Me.pnlStepDescription.Location = New Point(0, 0)
        Me.lblStepDescription.Location = New Point(0, 0)
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)

        Me.lblStepDescription.Text = "Select path connecting your tables"

        Me._MoreWasClicked = True

        Me.EnablePanels(_SelectedJoin + 1)
        Me._SelectionCompleted = False
        _RaiseSelectionStarted.Invoke()
        Me.HandleJoinsSelected(Nothing, _JLHT, _SelectedJoin, _SelectedJoin + 1, -1)

    End Sub
#End Region

#Region " Window Controls Event Handlers "
    ''' <summary>
    ''' Updates the line data of the clicked column. A destination click continues the previous
    ''' column's outgoing line: the incoming part starts at that line's height and bends to the
    ''' clicked button, and both arrows are dropped. A source click draws the outgoing line from the
    ''' button with an arrow. Heights are in panel coordinates, for example button centre 50 +
    ''' diagram top 35 = 85.
    ''' </summary>
    Private Sub DrawLinesForPanel(ByVal diagram As TableDiagram, ByVal posY As Integer, ByVal joinOrder As Integer, ByVal tableOrder As Integer)
        Dim panelDrawing As PanelDrawing
        Dim panel As Panel
        Dim prevPanel As Panel
        Dim prevPanelDrawing As PanelDrawing
        Select Case tableOrder
            Case 0
                panel = pnl1Table
                prevPanel = Nothing
                panelDrawing = _Panel1Drawing
                prevPanelDrawing = Nothing
            Case 1
                panel = pnl2Table
                prevPanel = pnl1Table
                panelDrawing = _Panel2Drawing
                prevPanelDrawing = _Panel1Drawing
            Case 2
                panel = pnl3Table
                prevPanel = pnl2Table
                panelDrawing = _Panel3Drawing
                prevPanelDrawing = _Panel2Drawing
            Case 3
                panel = pnl4Table
                prevPanel = pnl3Table
                panelDrawing = _Panel4Drawing
                prevPanelDrawing = _Panel3Drawing
            Case 4
                panel = pnl5Table
                prevPanel = pnl4Table
                panelDrawing = _Panel5Drawing
                prevPanelDrawing = _Panel4Drawing
        End Select
        ' The column is made at least as tall as its left neighbour so that the incoming line
        ' stays inside it.
        If Not panel Is Nothing AndAlso Not prevPanel Is Nothing AndAlso panel.Height < prevPanel.Height Then panel.Height = prevPanel.Height

        If tableOrder > joinOrder AndAlso Not prevPanelDrawing Is Nothing Then
            prevPanelDrawing.ArrowAtTheEnd = False
            panelDrawing.ArrowAtTheEnd = False
            panelDrawing.StartLeft = prevPanelDrawing.StartRight
            panelDrawing.EndLeft = posY + diagram.Location.Y
            panelDrawing.StartRight = -1
        End If
        If tableOrder = joinOrder Then
            panelDrawing.StartRight = posY + diagram.Location.Y
            panelDrawing.ArrowAtTheEnd = True
        End If
    End Sub
    ''' <summary>
    ''' Each paint handler hands the panel's Graphics to that column's PanelDrawing, which draws
    ''' from the line data set by clicks and ResetLines.
    ''' </summary>
    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel1Drawing.Draw(g)
    End Sub
    Private Sub Panel2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel2Drawing.Draw(g)
    End Sub
    Private Sub Panel3_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel3Drawing.Draw(g)
    End Sub
    Private Sub Panel4_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel4Drawing.Draw(g)
    End Sub
    Private Sub Panel5_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        _Panel5Drawing.Draw(g)
    End Sub
#End Region

#Region " Public Interface "
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Private _errorMsg As String = ""
    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
    End Property
    ''' <summary>
    ''' Reads _Payload.TargetTable, so it needs a payload with a target; the text matches the title
    ''' set by the payload constructors.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            Return "Connect the " & _CurrentTablename & " table to the " & _Payload.TargetTable.TableName & " table"
        End Get
    End Property
#End Region
#Region " Page Control support "
    Friend Sub SaveSettings()
    End Sub
#End Region

#Region " Wizard Support "

    Private Sub DeploymentTypeStep_InitializeStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitializeStep

    End Sub

    Public ReadOnly Property Valid() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Valid returns True, so the message box branch is not taken and SaveSettings runs.
    ''' </summary>
    Private Sub DeploymentTypeStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        If (Not Valid) Then
            e.Cancel = True
            MessageBox.Show(ErrorMsg, Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            SaveSettings()
        End If
    End Sub

    Private Sub btnEditJoins_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditJoins.Click

        HandleEdit()
    End Sub

    ''' <summary>
    ''' Restores the first completed path from its snapshot and rebuilds with auto-selection;
    ''' InitializeDiagrams then draws the candidate that matches it.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        _EditWasClicked = False
        _MoreWasClicked = False
        If Not _SelectedOriginalJoinList Is Nothing Then
            _SelectedModifiedJoinList = New List(Of Join)
            If _SelectedOriginalJoinList.Count > 0 Then
                For Each j As Join In _SelectedOriginalJoinList
                    _SelectedModifiedJoinList.Add(j.Clone)
                Next
            End If
        End If
        Me.InitializeDiagrams(True)
    End Sub
    Private _Panel1Drawing As PanelDrawing
    Private _Panel2Drawing As PanelDrawing
    Private _Panel3Drawing As PanelDrawing
    Private _Panel4Drawing As PanelDrawing
    Private _Panel5Drawing As PanelDrawing
    ''' <summary>
    ''' Step colours: join 0 uses _FirstColor, join 1 _SecondColor and so on, both for clicked
    ''' buttons and for the lines between columns.
    ''' </summary>
    Private _FirstColor As System.Drawing.Color = Color.Aqua
    Private _SecondColor As System.Drawing.Color = Color.LightGreen
    Private _ThirdColor As System.Drawing.Color = Color.LightPink
    Private _ForthColor As System.Drawing.Color = Color.Yellow
    Private _RaiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate
    Private _RaiseSelectionStarted As SumsCountsWizard.RaiseSelectionStartedDelegate
    Public Event JoinsSelected( _
      ByVal sender As Object, _
      ByVal jht As Hashtable, _
      ByVal joinOrder As Integer, _
      ByVal tableOrder As Integer, ByVal buttonPosY As Integer)
    ''' <summary>
    ''' Visual Basic allows RaiseEvent only inside the declaring class, so diagrams receive this
    ''' delegate, which raises JoinsSelected on their behalf.
    ''' </summary>
    Public RaiseJoinsSelectedEvent As New RaiseJoinsSelectedDelegate(AddressOf RaiseJoinsSelectedEventHandler)
    Private Sub RaiseJoinsSelectedEventHandler(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, ByVal buttonPosY As Integer)
        RaiseEvent JoinsSelected(sender, jht, joinOrder, tableOrder, buttonPosY)
    End Sub
    Public Delegate Sub RaiseJoinsSelectedDelegate(ByVal sender As Object, ByVal jht As Hashtable, ByVal joinOrder As Integer, ByVal tableOrder As Integer, ByVal buttonPosY As Integer)
    Public Delegate Sub GetRadioSelectionDelegate(ByRef selection As Integer)
    Private _GetRadioSelection As New GetRadioSelectionDelegate(AddressOf GetRadioSelection)
    ''' <summary>
    ''' Lets diagrams read the current join step through a ByRef argument.
    ''' </summary>
    Private Sub GetRadioSelection(ByRef selection As Integer)
        selection = Me._SelectedJoin
    End Sub
    Public Delegate Function UpdateAliasesDelegate(ByVal tableCodeName As String, ByVal tableOrder As Integer) As String
    ''' <summary>
    ''' Passed to each diagram so that destination clicks can obtain a column alias or restack a
    ''' column.
    ''' </summary>
    Private _UpdateAliases As New UpdateAliasesDelegate(AddressOf UpdateAliases)

#End Region

End Class
End Namespace
