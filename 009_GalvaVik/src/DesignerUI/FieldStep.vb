' Runs the wizard step where the user chooses a panel's fields: a tree (tvLeft) offers table
' fields and, for data sources, calculation groups, and a list (lbRight) holds the chosen fields
' in display order. Adding turns tree nodes into list items and column definitions in the dialog's
' ColumnDefs. Removing puts the nodes back into the tree and drops the definitions. In a
' configuration wizard the list is split into columns by divider items: every move, add and remove
' first strips the dividers, changes the list, then rebuilds them with RelocateDividers.
' ReorderGlobalFieldList then rewrites ColumnDefs from the list order. Validation checks that at
' least one column or calculation is chosen, then adds the primary and foreign keys the panel
' needs to RequiredButUnselectedColumns.
Imports BaseClasses.Utils
Imports System.Collections
Imports GalvaVik.DesignerUI
Imports System.ComponentModel
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Generated
Imports System.Drawing
Imports System.Windows.Forms
Imports ListItem = System.Web.UI.WebControls.ListItem

Namespace DesignerUI
	Partial Friend Class FieldStep

#Region "Class Variables"

		''' <summary>
		''' Mirrors the enabled state of the four move buttons; EnableOrDisableMoveButtons sets it,
		''' and the Ctrl+arrow key handler reads it so keyboard moves obey the same rule as the
		''' buttons.
		''' </summary>
		Private _AllowFieldsMove As Boolean = False
		Private _OldListItemText As ArrayList


        Private _OldFieldListItemText As ArrayList
        Private _OldPanelListItemText As ArrayList
        Private _OldPanelListInsideControl As Hashtable

		''' <summary>
		''' Any list item whose text contains this run of dashes counts as a column divider, not a
		''' field. RemoveDividers, RelocateDividers and the selection handler all test by substring,
		''' so the text matters, not the item's position.
		''' </summary>
		Private Const DIVIDER As String = "----------------------------------------"

		''' <summary>
		''' Sorts tree nodes so the four panel group headings come after every other node. Among
		''' themselves the headings order as Table panels, Record panels, Editable table panels,
		''' Editable record panels.
		''' </summary>
		Friend Class NodeSorter
			Implements IComparer

			Private etp As String = "Editable table panels"
			Private erp As String = "Editable record panels"
			Private tp As String = "Table panels"
			Private rp As String = "Record panels"

			''' <summary>
			''' Three cases decide the result: both nodes are headings, only one is a heading, or
			''' neither is, in which case the node texts are compared with culture-sensitive
			''' String.Compare.
			''' </summary>
			Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

				Dim xOriginal As String = CType(x, TreeNode).Text
				Dim yOriginal As String = CType(y, TreeNode).Text

				If xOriginal = etp OrElse _
				   xOriginal = erp OrElse _
				   xOriginal = tp OrElse _
				   xOriginal = rp _
				Then
					If yOriginal = etp OrElse _
					   yOriginal = erp OrElse _
					   yOriginal = tp OrElse _
					   yOriginal = rp _
					Then
						' Each heading name is replaced by a digit so the headings sort in a fixed
						' order rather than alphabetically. For example, "Editable table panels"
						' becomes 3 and "Table panels" becomes 1, so Table panels sorts first.
						' TreeNode.ToString adds the same prefix to both strings, so only the
						' digit decides. The replacements are safe to chain because "table panels"
						' inside the editable names is lowercase and does not match "Table
						' panels".
						Dim xString As String = x.ToString().Replace(etp, "3").Replace(erp, "4").Replace(tp, "1").Replace(rp, "2")
						Dim yString As String = y.ToString().Replace(etp, "3").Replace(erp, "4").Replace(tp, "1").Replace(rp, "2")
						Return String.Compare(xString, yString)
					End If
				End If

				If xOriginal = etp OrElse _
				   xOriginal = erp OrElse _
				   xOriginal = tp OrElse _
				   xOriginal = rp _
				Then
					' Only x is a heading, so x sorts after y.
					Return (1)
				End If

				If yOriginal = etp OrElse _
				   yOriginal = erp OrElse _
				   yOriginal = tp OrElse _
				   yOriginal = rp _
				Then
					' Only y is a heading, so x sorts before it.
					Return (-1)
				End If

				Return String.Compare(xOriginal, yOriginal)
			End Function
		End Class

		''' <summary>
		''' Holds the table keys seen by the last call to HasTableSelectionChangedOrJustInitialize.
		''' It is Nothing until that first call, which therefore always reports a change.
		''' </summary>
		Private prevTable As Hashtable

		''' <summary>
		''' Index selected before the latest selection change. It tells whether the user moved up or
		''' down onto a divider, so the selection can skip past the divider in the same direction.
		''' </summary>
		Private previousItemSelect As Integer = 0
		''' <summary>
		''' Shared, so one flag serves every FieldStep instance. Code that sets lbRight's selection
		''' itself raises this flag so the SelectedValueChanged handler returns at once instead of
		''' re-running its divider logic on its own changes.
		''' </summary>
		Private Shared insideSelectChanged As Boolean = False

		''' <summary>
		''' Maps each calculation type to a fixed slot 0 to 5 in CalculationRoots; any value not
		''' listed falls back to slot 0, the same slot as Average.
		''' </summary>
		Private Function CalculationTypeToIndex(ByVal calculationType As SQLOperationType) As Integer
			Select Case calculationType
				Case SQLOperationType.Average
					Return (0)
				Case SQLOperationType.CountOf
					Return (1)
				Case SQLOperationType.Maximum
					Return (2)
				Case SQLOperationType.Minimum
					Return (3)
				Case SQLOperationType.None
					Return (4)
				Case SQLOperationType.Sum
					Return (5)
			End Select

			Return (0)
		End Function

		''' <summary>
		''' A bound of 5 gives six slots, one per calculation type. Each holds the tree node heading
		''' that calculation's fields ("Sum ..." and so on), or for CountOf the "Count of Records"
		''' leaf itself, or Nothing when that group is not in the tree.
		''' </summary>
		Private CalculationRoots(5) As TreeNode

		''' <summary>
		''' True until InitializeUIForField has filled the list once; it forces the first showing to
		''' clear lbRight and run PopulateFields whatever the table state is.
		''' </summary>
		Dim firstTimeForFields As Boolean = True

#End Region 'end of Class Variables

		''' <summary>
		''' Builds the designer controls, empties the calculation slots, hides the rename button and
		''' sets up the help tooltip for the move buttons.
		''' </summary>
		Friend Sub New()
			MyBase.New()

			InitializeComponent()

			' A new array's slots are already Nothing. Going through CalculationTypeToIndex names
			' each slot by its calculation type.
			Me.CalculationRoots(CalculationTypeToIndex(SQLOperationType.Average)) = Nothing
			Me.CalculationRoots(CalculationTypeToIndex(SQLOperationType.CountOf)) = Nothing
			Me.CalculationRoots(CalculationTypeToIndex(SQLOperationType.Maximum)) = Nothing
			Me.CalculationRoots(CalculationTypeToIndex(SQLOperationType.Minimum)) = Nothing
			Me.CalculationRoots(CalculationTypeToIndex(SQLOperationType.None)) = Nothing
			Me.CalculationRoots(CalculationTypeToIndex(SQLOperationType.Sum)) = Nothing


            Me.btnRename.Visible = False


            ' The tooltip image is read from this form's embedded resources under the key
            ' "ttpMoveButtons.Image".
            Dim res As New System.ComponentModel.ComponentResourceManager(GetType(FieldStep))

            Me.ttpMoveButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.ttpMoveButtons.AutomaticDelay = 500
            Me.ttpMoveButtons.AutoPopDelay = 5000
            Me.ttpMoveButtons.Image = CType(res.GetObject("ttpMoveButtons.Image"), System.Drawing.Image)
            Me.ttpMoveButtons.InfoText = "Select fields and use the buttons or Ctrl+Cursor keys to change the order of fiel" & _
                "ds on the panel."
            Me.ttpMoveButtons.InitialDelay = 500
        End Sub

#Region "Properties"

		Friend Property StepDescriptionText() As String
			Get
				Return Me.lblStepDescription.Text
			End Get
			Set(ByVal value As String)
				Me.lblStepDescription.Text = value
			End Set
		End Property

#End Region 'end of Properties

#Region "Inner classes"
#End Region 'end of Inner classes

#Region "Public Methods"

        ''' <summary>
        ''' Each time the step is shown, the UI is rebuilt only if the tables changed. The query
        ''' wizard's dependent tabs are refreshed, and one queued error message is shown. The wait
        ''' cursor and suspended layout are undone even if a step throws: the cursor in Finally, the
        ''' layout before the error dialog.
        ''' </summary>
        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)

            ' Saved so Finally puts back exactly the cursor that was active before, not a default
            ' one.
            Dim prev As Cursor = CType(Me.CurrentWizard, Control).Cursor
            Try
                MyBase.OnShowStep(e)


                CType(Me.CurrentWizard, Control).Cursor = Cursors.WaitCursor
                Me.SuspendLayout()

                ' Must run after the base OnShowStep so the wizard state it reads is current.
                Me.InitializeUI()

                If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then

                    'Turn on/off the enable state of the Join panel.

                    Dim qw As QueryWizard = CType(CurrentWizardDialog.CurrentWizard, QueryWizard)

                    ' Join, TOP/WHERE and ORDER BY steps depend on the fields chosen here, so
                    ' their enabled state is refreshed each time this step is shown.
                    qw.UpdateJoinEnabling()
                    qw.UpdateTOPAndWHEREEnabling()
                    qw.UpdateOrderByEnabling()


                End If

                'check for multiples of enabling tabs to Data Source 
                If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard AndAlso _
                   Not IsNothing(CurrentWizard._tableStep) AndAlso CurrentWizard._tableStep.GetTableCount.Length > 1 Then
                    ' The whole step is disabled when the table step of a query wizard reports
                    ' more than one entry; the user cannot pick fields until that is resolved.
                    Me.Enabled = False
                End If

                ' Focus goes to the selected-fields list so keyboard shortcuts (Ctrl+arrows,
                ' Delete, Insert) work at once.
                Me.lbRight.Focus()

                Me.ResumeLayout(True)

                ' A message queued by an earlier step is shown once; both fields are then emptied
                ' so showing the step again does not repeat it.
                If MessageBoxErrorMsg <> "" Then
                    MessageBox.Show(Me, MessageBoxErrorMsg, MessageBoxErrorCaption, MessageBoxButtons.OK)
                    MessageBoxErrorCaption = ""
                    MessageBoxErrorMsg = ""
                End If

                ' Records that the step has been displayed at least once; the flag is kept by the
                ' base class.
                Me.IsVisibleOnce = True

                CurrentWizard.EnableTableConfigurationSteps()


            Catch ex As Exception

                WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)

            Finally
                ' Runs on both success and failure, so an exception never leaves the wizard with
                ' the wait cursor.
                CType(Me.CurrentWizard, Control).Cursor = prev
            End Try


        End Sub

        ''' <summary>
        ''' Rebuilds the tree and list only when the tables or the panel style changed; otherwise
        ''' the user's current choices stay as they are.
        ''' </summary>
        Friend Overridable Sub InitializeUI()

            ' HasTableSelectionChangedOrJustInitialize also stores the current table set, so a
            ' second call right after returns False unless the tables differ again.
            If Me.HasTableSelectionChangedOrJustInitialize OrElse Me.HasStyleChanged Then
                Me.InitializeUIForField()
            End If

        End Sub

        'Check if the table selection has changed.  Steps coming before and after can change the table 
        'selection.  If that has happened, the user would have to redo their fields.
        Protected Function HasTableSelectionChangedOrJustInitialize() As Boolean


            ' A configuration wizard never reports a table change through this method, and its
            ' snapshot in prevTable is not touched.
            If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.ConfigurationWizard Then
                Return (False)
            End If

            If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
                Dim qw As QueryWizard = CType(CurrentWizardDialog.CurrentWizard, QueryWizard)
                ' A join change in the query wizard counts as a change at once; this returns
                ' before prevTable is refreshed, so the next call still compares against the older
                ' snapshot.
                If qw.JoinChangedForSelectStep Then
                    Return True
                End If
            End If

            Dim newTable As New Hashtable
            Dim hasJoinChanged As Boolean = False

            For Each withKey As DictionaryEntry In Me.CurrentWizardDialog.DBTables
                ' The key joins server, database name and table alias with no separator, e.g.
                ' "Srv1"+"Sales"+"o" gives "Srv1Saleso". Keys must be distinct, because
                ' Hashtable.Add throws on a duplicate.
                Dim key As String = CType(withKey.Value, DatabaseTable).DatabaseServer & CType(withKey.Value, DatabaseTable).DatabaseName & CType(withKey.Value, DatabaseTable).TableAlias
                newTable.Add(key, Nothing)
            Next

            If IsNothing(Me.prevTable) Then
                hasJoinChanged = True
            Else

                ' Equal counts and every old key present in the new set mean the two sets are
                ' identical; any difference counts as a join change.
                If newTable.Count <> Me.prevTable.Count Then
                    hasJoinChanged = True
                Else

                    For Each key As String In Me.prevTable.Keys
                        If Not newTable.ContainsKey(key) Then
                            hasJoinChanged = True
                            Exit For
                        End If
                    Next

                End If
            End If

            ' The snapshot is replaced on every call, so each result compares with the previous
            ' call, not with the first.
            Me.prevTable = newTable

            Return (hasJoinChanged)

        End Function

		''' <summary>
		''' Some steps can cause the physical style of a panel to change.  In columns layout,
		''' and a column collapses to zero, and in tab layouts, if
		''' the tabs collapse enough.  This style change does not change the table join, columns
		''' exposed, nor break rules.
		''' </summary>
		Protected Overridable Function HasStyleChanged() As Boolean
			'If this happens, in the base class, nothing bad can change
            Return (False)
		End Function

#Region "SelectedTables Tree Methods"

		''' <summary>
		''' Expands only the first root node; an empty tree is left alone.
		''' </summary>
		Private Sub ExpandFirstPopulatedNode()
			If Me.tvLeft.Nodes.Count > 0 Then
				Me.tvLeft.Nodes(0).Expand()
			End If
		End Sub

#End Region 'end of SelectedTables Tree Methods

#Region "Add Button Methods"

		''' <summary>
		''' ShouldValidate makes the next OnValidateStep run its checks and reorder ColumnDefs even
		''' if the tables are unchanged.
		''' </summary>
		Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
			Me.btnAdd_ClickForField(sender, e)
			Me.ShouldValidate = True
		End Sub

#End Region 'end of Add Button Methods

#Region "Remove Button Methods"

		''' <summary>
		''' As with Add, a removal marks the step for validation so ColumnDefs is rebuilt from the
		''' list on the next step change.
		''' </summary>
		Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click
			Me.btnRemove_ClickForField(sender, e)
			Me.ShouldValidate = True
		End Sub

#End Region 'end of Remove Button Methods

#Region "Move Up/Down Button Methods"

		''' <summary>
		''' Rename needs at least one selected item. Moving needs a selection and more than one item
		''' in the list. In the custom query wizard, unless it is a data source, all of these stay
		''' disabled.
		''' </summary>
		Private Sub EnableOrDisableMoveButtons()
			Dim isEnabled As Boolean = False
			Dim allowFieldsMove As Boolean = False
			' Custom query wizards that are not data sources keep every button off; every other
			' wizard type goes on to the selection tests.
			If Me.CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard OrElse Me.CurrentWizardDialog.IsDataSource Then
				If Me.lbRight.SelectedItems.Count > 0 Then
					isEnabled = True
					If Me.lbRight.Items.Count > 1 Then
						'In Custom Query Wizard and View Wizard, don't allow moving fields.
						allowFieldsMove = True
					End If
				End If
			End If

			Me.btnRename.Enabled = isEnabled
			Me.btnMoveUp.Enabled = allowFieldsMove
			Me.btnMoveDown.Enabled = allowFieldsMove
			Me.btnMoveTop.Enabled = allowFieldsMove
			Me.btnMoveBottom.Enabled = allowFieldsMove
			' Stored so the Ctrl+arrow shortcuts in lbRight follow the same rule as the buttons.
			Me._AllowFieldsMove = allowFieldsMove

			If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
				' Replaces the instruction text set in the constructor with a notice that moving
				' is not allowed.
				Me.ttpMoveButtons.InfoText = "Moving fields is not allowed in Custom Query Wizard."
			End If
		End Sub

		''' <summary>
		''' Insert in the tree adds the selected nodes to the list as if Add were clicked;
		''' Ctrl+Insert is left to the control's default handling.
		''' </summary>
		Protected Overridable Sub tvSelectedTables_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvLeft.KeyDown
			If Not e.Control AndAlso e.KeyCode = Keys.Insert Then
				Me.btnAdd.PerformClick()
				e.Handled = True
			End If
		End Sub

		''' <summary>
		''' Ctrl+Down/Up/Home/End call the move handlers directly, passing Nothing because those
		''' handlers do not read their arguments. Delete removes the selection and keeps the caret
		''' in place. Insert adds from the tree.
		''' </summary>
		Private Sub lbxSelectedFields_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbRight.KeyDown
			If e.Control Then
				' When moving is not allowed, all Ctrl shortcuts are ignored, not just the arrow
				' keys.
				If Not Me._AllowFieldsMove Then
					Return
				End If

				Select Case e.KeyCode
					Case Keys.Down
						Me.btnMoveDown_Click(Nothing, Nothing)
						e.Handled = True
					Case Keys.Up
						Me.btnMoveUp_Click(Nothing, Nothing)
						e.Handled = True
					Case Keys.Home
						Me.btnMoveTop_Click(Nothing, Nothing)
						e.Handled = True
					Case Keys.End
						Me.btnMoveBottom_Click(Nothing, Nothing)
						e.Handled = True
				End Select
			ElseIf e.KeyCode = Keys.Delete Then

				If Not Me.btnRemove.Enabled Then
					Return
				End If

				' The index is captured before removal so the selection can stay at the same
				' place. With five items and index 2 removed, four remain and index 2 (the item
				' that slid up) is selected. If index 4 is removed, the count 4 equals the old
				' index, so index 3 is selected.
				Dim lbSelected As Integer = Me.lbRight.SelectedIndex
				Me.btnRemove.PerformClick()
				e.Handled = True
				If Me.lbRight.Items.Count > lbSelected Then
					Me.lbRight.SelectedIndex = lbSelected
				ElseIf Me.lbRight.Items.Count = lbSelected Then
					Me.lbRight.SelectedIndex = lbSelected - 1
				End If

			ElseIf e.KeyCode = Keys.Insert Then
				If Not Me.btnAdd.Enabled Then
					Return
				End If
				Me.btnAdd.PerformClick()
				e.Handled = True
			End If
		End Sub

		''' <summary>
		''' Refreshes the move buttons, then keeps the selection off divider items. When the user
		''' lands on a divider, the selection moves one more step in the direction of travel and is
		''' clamped to the list.
		''' </summary>
		Private Sub lbxSelectedFields_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbRight.SelectedValueChanged
			' Setting SelectedIndex below raises this event again; the shared flag makes that
			' nested call return at once.
			If insideSelectChanged Then
				Return
			End If

			Me.EnableOrDisableMoveButtons()

			insideSelectChanged = True
			Dim lb As ListBox = CType(sender, ListBox)
            Dim iTest As Integer = lb.SelectedIndex
			If (iTest >= 0) AndAlso (Not IsNothing(lb.SelectedItem)) Then
				Dim item As ListItem = CType(lb.SelectedItem, ListItem)
				If item.Text.Contains(DIVIDER) Then
					' Coming from a higher index means the user moved up, so the selection skips
					' to the item above the divider. For example, going from 3 to a divider at 2
					' selects 1, while going from 1 to a divider at 2 selects 3.
					If iTest < previousItemSelect Then
						iTest = iTest - 1
					Else
						iTest = iTest + 1
					End If

					' Keeps the new index inside the list when the divider was the first or last
					' item.
					If iTest < 0 Then
						iTest = 0
					ElseIf iTest >= Me.lbRight.Items.Count Then
						iTest = Me.lbRight.Items.Count - 1
					End If

					' If the clamp leads back to a divider at the top (the first column's
					' divider), step down once more to the first real item.
					If iTest = 0 Then
						item = CType(lb.Items.Item(iTest), ListItem)
						If item.Text.Contains(DIVIDER) Then
							iTest = iTest + 1
						End If
					End If

					' Clearing first matters in multi-select mode: without it the divider would
					' stay selected next to the new item.
					Me.lbRight.SelectedItem = Nothing

					If iTest >= Me.lbRight.Items.Count Then
						iTest = Me.lbRight.Items.Count - 1
					End If

					Me.lbRight.SelectedIndex = iTest
				End If
			End If
			' Records the index after any adjustment, so the next direction test starts from where
			' the selection really is.
			previousItemSelect = lb.SelectedIndex

			insideSelectChanged = False

		End Sub

		''' <summary>
		''' A double click removes the item only when exactly one item is selected and removing is
		''' currently allowed.
		''' </summary>
		Private Sub lbxSelectedFields_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbRight.DoubleClick
			If Not Me.btnRemove.Enabled Then
				Return
			End If

			If Me.lbRight.SelectedItems.Count = 1 Then
				Me.btnRemove_Click(Me, Nothing)
			End If
		End Sub

		''' <summary>
		''' Selecting the node being expanded makes a following Add or Insert act on the group the
		''' user just opened.
		''' </summary>
		Protected Overridable Sub tvLeft_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvLeft.BeforeExpand
			Me.tvLeft.SelectedNode = e.Node
		End Sub

#End Region 'end of Move Up/Down Button Methods

#Region "MoveButtons Tooltip Methods"

#End Region 'end of MoveButtons Tooltip Methods

#Region "Double Click Add"

		''' <summary>
		''' A double click on a tree node adds it, like Add, but only when removing several selected
		''' nodes at once is not in play.
		''' </summary>
		Protected Overridable Sub tvLeft_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvLeft.DoubleClick
			If Not Me.btnAdd.Enabled Then
				Return
			End If

			' Limited to at most one selected node so a double click does not add a whole
			' multi-selection at once.
			If Me.tvLeft.SelectedNodes.Count <= 1 Then
				Dim tn As TreeNode = Me.tvLeft.SelectedNode
				If Not IsNothing(tn) Then
					Dim newNode As TreeNode = Nothing
					If Not tn.NextNode Is Nothing Then
						newNode = tn.NextNode
					ElseIf Not tn.PrevNode Is Nothing Then
						newNode = tn.PrevNode
					End If

					Me.btnAdd_Click(Me, Nothing)

				End If
			End If
		End Sub

#End Region 'end of Double Click Add

#Region "OnValidate Methods"



		''' <summary>
		''' Checks for table changes (this updates prevTable), rebuilds if needed, then requires at
		''' least one calculation for a data source (unless it is a filter) or at least one plain
		''' column otherwise. If the check fails, moving on is cancelled and the user is brought
		''' back to this step.
		''' </summary>
		Public Overrides Sub OnValidateStep(ByVal e As CancelEventArgs)

			'check for a join change before the Field Step since tables may have been added and/or deleted
			Dim hasJoinChanged As Boolean = Me.HasTableSelectionChangedOrJustInitialize

			' Nothing was edited and the tables are unchanged, so both the checks and the rebuild
			' of ColumnDefs are skipped.
			If Not Me.ShouldValidate AndAlso Not hasJoinChanged Then
				Return
			End If

			' A rebuild after a table change can drop fields whose tables are gone, so it must run
			' before the counts below.
			If hasJoinChanged Then
				Me.InitializeUIForField()
			End If

			If Me.IsInitialized Then
				Dim displayName As String = ""
				Dim tableName As String = ""
				Dim selectedFieldText As String = ""
				Dim fieldName As String = ""
                Dim fieldAlias As String = ""
                Dim tableAlias As String = ""
                Dim calculationType As SQLOperationType = SQLOperationType.None

                Dim hasColumn As Boolean = False
                Dim hasCalculation As Boolean = False
                Dim li As ListItem

                ' Each item's Value is a field identifier; its calculation type decides whether it
                ' counts as a plain column or a calculation.
                For Each li In lbRight.Items
                    selectedFieldText = li.Value
                    ParseFieldIdentifier(selectedFieldText, _
                                                            tableName, tableAlias, _
                                                            fieldName, displayName, fieldAlias, calculationType)

                    Select Case calculationType
                        Case SQLOperationType.None
                            hasColumn = True
                        Case Else
                            hasCalculation = True
                    End Select
                Next

				' A data source needs a calculation but not a plain column; every other wizard
				' needs a plain column, and calculations alone do not satisfy it.
				If Me.CurrentWizardDialog.IsDataSource Then
					If Not hasCalculation AndAlso Not Me.IsFilter Then
						e.Cancel = True
						' ShouldValidate is cleared before returning, so a second attempt with no
						' edits in between takes the early exit above.
						Me.ShouldValidate = False
						Me.CurrentWizard.JumpToStep(Me)
						MessageBox.Show(PageBuilderWizardDialog.Instance, _
										   "Please select at least one calculation (e.g Sum of, Count of, etc.)", _
										   "No Calculation Selected", MessageBoxButtons.OK)
						Me.tvLeft.Focus()
						Return
					End If
                ElseIf Not hasColumn Then
                    e.Cancel = True
                    Me.ShouldValidate = False
                    Me.CurrentWizard.JumpToStep(Me)
                    MessageBox.Show(PageBuilderWizardDialog.Instance, _
                                       "Please select at least one column.", _
                                       "No Column Selected", MessageBoxButtons.OK)
                    Me.tvLeft.Focus()
                    Return
				End If

			End If

			' Reached when the checks pass or when the step is not yet initialized; it syncs
			' ColumnDefs with the list and adds required keys.
			Me.OnValidateStepForField(e)
			Me.ShouldValidate = False


		End Sub

		''' <summary>
		''' Matches by object identity (Is), not by Equals, so an equal but separate object is not
		''' found.
		''' </summary>
		Private Function IsArrayContain(ByVal list As ArrayList, ByVal obj As Object) As Boolean
			For Each existingObj As Object In list
				If obj Is existingObj Then
					Return (True)
				End If
			Next
			Return (False)
		End Function

		''' <summary>
		''' Ensures that a fk column, say "DeptID", is linked with the corresponding pk column(s), if any, in
		''' the parent table.  For example, when the user links child table "employee" to parent table "dept" using the fk
		''' column "DeptID", this function ensures that "employee.deptid" formula is immediately linked to "dept.name" formula
		''' or "dept.ident_Pk" formula.  
		''' </summary>
		''' <param name="fkCol">the foreign key column that is supposed to be linked to the parent table's PK columns.</param>
		Friend Shared Sub EnsurePKsAreIncluded(ByVal fkCol As SchemaManagement.ColumnDefinition)
			' For each explicit foreign key of the column, every primary key of the parent table
			' that is not already a plain column in ColumnDefs is added to
			' RequiredButUnselectedColumns. An entry with the same table name and display name is
			' not added twice.
			Dim foreignKeys As ArrayList = fkCol.GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
			For Each fk As SchemaManagement.ForeignKey In foreignKeys
				Dim parentTableDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(fk.ParentTable, PageBuilderWizardDialog.Instance.CurrentDBConnection)
				For Each pk As String In parentTableDef.GetPrimaryColumns()
					'look if the pk is already in columnDefs
					If PageBuilderWizardDialog.Instance.FindColumnDef(fk.ParentTable, pk, PageBuilderWizardDialog.Instance.ColumnDefs, SQLOperationType.None) Is Nothing Then
						'The PK is missing...

						'add the required but unselected column
						Dim cd As SchemaManagement.ColumnDefinition = parentTableDef.GetColumnByAnyName(pk)
						Dim unselectedColumn As AliasColumnDefinition = New AliasColumnDefinition(cd)

						' The duplicate check uses the table name and display name, so repeated
						' validations do not pile up copies of the same key.
						If Not PageBuilderWizardDialog.Instance.RequiredButUnselectedColumnExists(unselectedColumn.TableDef.TableName, unselectedColumn.DisplayName) Then
							PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns.Add(unselectedColumn)
						End If
					End If
				Next
			Next
		End Sub


		''' <summary>
		''' Ensures any primary keys and selected FKs used in the panel are also included in the panel.
		''' If not, they are added to PageBuilderWizard.Instance.RequiredButUnselectedColumns list
		''' without being displayed in the GUI.  The PK-has-to-be-included enforcement is done so as
		''' to avoid inserting a record without a PK (the way CreateDOOperationParams() in Controller.cs
		''' figures out if the PK has a value is to look into the values passed from the client to
		''' the server-side method, which are formula strings based on the field displayed on the panel).
		''' An FK may be required depending on the user specified link settings for the child table
		''' </summary>
		Friend Shared Sub EnsureNecessaryPKsAndFKsAreIncluded()
			' A query panel's select columns may not include any key column. Ensure the system puts those columns in.
			' If there is an FK but no PK, then the FKs are added to the required PK
			For Each dbt As DatabaseTable In PageBuilderWizardDialog.Instance.DBTables.Values
				' DBTables can hold Nothing values; those entries are skipped.
				If dbt Is Nothing Then
					Continue For
				End If


				'Check to make sure the table definition has not been deleted
				Dim tableDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(dbt.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)

				' A table whose definition can no longer be found is skipped instead of stopping
				' the whole pass.
				If tableDef Is Nothing Then
					'Ignore this table as the dataview for this has been deleted
					Continue For
				End If

				'go through pk of this table
				For Each colname As String In tableDef.GetPrimaryColumns
					Dim c As SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(colname)

					'If the PK column is null, then some problem has occured. Hence do not add the 
					'required columns.
					If c Is Nothing Then
						Continue For
					End If

					' Ensure pk is on panel if datatype is proper
					Dim alias_c As New AliasColumnDefinition(c)

					' The table alias is set only when several tables are in use; a single-table
					' panel keeps the plain column.
					If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
						alias_c.AliasName = dbt.TableAlias
					End If

					Dim tableName As String = dbt.TableAlias

					' This pass checks for duplicates by table alias, while the foreign key pass
					' below uses the table definition's name.
					If PageBuilderWizardDialog.Instance.RequiredButUnselectedColumnExists(tableName, alias_c.DisplayName) Then
						Continue For
					End If

					PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns.Add(alias_c)
				Next
			Next

            ' Second pass: explicit foreign keys of each table are made required when the parent
            ' table is also in the query, and the parent's primary keys are then made required
            ' too.
            For Each dbt As DatabaseTable In PageBuilderWizardDialog.Instance.DBTables.Values
                If dbt Is Nothing Then
                    Continue For
                End If
                'Check to make sure the table definition has not been deleted
                Dim tableDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(dbt.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)

                If tableDef Is Nothing Then
                    'Ignore this table as the dataview for this has been deleted
                    Continue For
                End If

                'Go through tableDef.FKs
                Dim fks As ArrayList = tableDef.GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                For Each fk As SchemaManagement.ForeignKey In fks
                    For Each col As SchemaManagement.ForeignKeyColumn In fk.Columns

                        Dim lookupColName As String = col.Name
                        ' The foreign key column is looked up by name in the child table's own
                        ' definition.
                        Dim lookupColumnDef As SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(lookupColName)

                        ' A foreign key already chosen as a plain column needs no hidden copy;
                        ' only a missing one is added, and only when its parent table is part of
                        ' the query.
                        If PageBuilderWizardDialog.Instance.FindColumnDef(fk.ChildTableName, lookupColumnDef.UniqueName, PageBuilderWizardDialog.Instance.ColumnDefs, SQLOperationType.None) Is Nothing Then
                            'The FK is missing...
                            If PageBuilderWizardDialog.Instance.TableNameExists(fk.ParentTable) Then
                                'add the required but unselected column

                                Dim ucd As New AliasColumnDefinition(lookupColumnDef)

                                If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                                    ucd.AliasName = dbt.TableAlias
                                End If

                                Dim tableName As String = ucd.TableDef.TableName
                                If Not PageBuilderWizardDialog.Instance.RequiredButUnselectedColumnExists(tableName, ucd.DisplayName) Then
                                    PageBuilderWizardDialog.Instance.RequiredButUnselectedColumns.Add(ucd)
                                End If
                            End If
                        End If

                        ' Runs whether or not the foreign key was already selected, so the
                        ' parent's primary keys are required whenever the parent table is present.
                        If PageBuilderWizardDialog.Instance.TableNameExists(fk.ParentTable) Then
                            'The specific FK column is selected as a child, so
                            'to ensure the related parent is syncronized with the current column value
                            'the associated PK in the parent needs to be inserted in the list 
                            'of "Required But Not Selected" columns
                            EnsurePKsAreIncluded(lookupColumnDef)
                        End If
                    Next
                Next
            Next
		End Sub

		''' <summary>
		''' Returns False only when images need a dedicated column: a non-editable table panel whose
		''' style puts field labels in a repeater. "Edit Multiple Records" panels always return
		''' True.
		''' </summary>
		Private Function NoSpecialTreatmentForImages() As Boolean

			If Me.CurrentWizard.CurrentPanelType = "Edit Multiple Records" Then

				Return True

			End If

			Dim cwizard As ConfigureWizard = Nothing
			If TypeOf Me.CurrentWizard Is ConfigureWizard Then
				cwizard = CType(Me.CurrentWizard, ConfigureWizard)
				If Not Me.IsEditable Then
					If PanelTemplateManager.IsTablePanel(Me.CurrentWizard.CurrentPanelType) Then
						' Configuration wizards test the panel's current style. Other wizards pass
						' an empty style, which DoFieldLabelsGoInRepeater replaces with a fixed
						' style name.
						If Me.DoFieldLabelsGoInRepeater(cwizard.CurrentPanelStyle.ToString) Then
							Return False
						End If
					End If
				End If
			Else
				If Not Me.IsEditable Then
					If PanelTemplateManager.IsTablePanel(Me.CurrentWizard.CurrentPanelType) Then
						If Me.DoFieldLabelsGoInRepeater("") Then
							Return False
						End If
					End If
				End If
			End If
			Return True
		End Function

		''' <summary>
		''' Lists the image columns that go into the dedicated image column, or nothing when there
		''' is no such column. Only configuration wizards can have one.
		''' </summary>
		Private Function ImagesForDedicatedColumnOne() As ArrayList
			Dim arr As New ArrayList
			Dim cwizard As ConfigureWizard = Nothing
			If TypeOf Me.CurrentWizard Is ConfigureWizard Then
				cwizard = CType(Me.CurrentWizard, ConfigureWizard)
				Dim n As Boolean = Me.NoSpecialTreatmentForImages()
				' Table panels on small devices always give images the dedicated column, whatever
				' NoSpecialTreatmentForImages returned.
				If cwizard.CurrentPanelControl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small AndAlso PanelTemplateManager.IsTablePanel(Me.CurrentWizard.CurrentPanelType) Then
					n = False
				End If
				If Not n Then
					For Each col As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
						If col.Type = "Image" Then
							' Image columns set up as files are treated as ordinary fields and
							' stay out of the image column.
							If Not ConfigurationOptions.Instance.IsValidFileColElement(col.UniqueName, "File") Then
								'if not a File
								arr.Add(col)
							End If
						End If
					Next
				End If
			End If
			Return arr
		End Function

		''' <summary>
		''' Lists the fields that go into the full-width area at the bottom of the list. It is empty
		''' outside configuration wizards and when the wide layout does not apply.
		''' </summary>
		Private Function DoubleWidthForDedicatedArea() As ArrayList
			Dim arr As New ArrayList
			Dim cwizard As ConfigureWizard = Nothing
			If TypeOf Me.CurrentWizard Is ConfigureWizard Then
				If Not Me.DoesWideConceptApply Then Return arr
				Dim n As Boolean = Me.NoSpecialTreatmentForImages()
				If n Then
					For Each col As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
						If AppWizardUtils.isWideBodyField(col) Then
							arr.Add(col)
						End If
					Next
				Else
					' When images have their own column, an image that is not a file never counts
					' as wide, even if it qualifies as a wide body field.
					For Each col As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
						If col.Type = "Image" AndAlso _
								Not ConfigurationOptions.Instance.IsValidFileColElement(col.UniqueName, "File") Then
							'images go into the dedicated image column
						ElseIf AppWizardUtils.isWideBodyField(col) Then
							arr.Add(col)
						End If
					Next
				End If
			End If
			Return arr
		End Function

		''' <summary>
		''' Wide fields apply only in configuration wizards, not for gallery panels or small
		''' devices, and on table panels only in the modern family.
		''' </summary>
		Private Function DoesWideConceptApply() As Boolean
			Dim cwizard As ConfigureWizard = Nothing
			If TypeOf Me.CurrentWizard Is ConfigureWizard Then
				cwizard = CType(Me.CurrentWizard, ConfigureWizard)
				If StringUtils.InvariantUCase(cwizard.CurrentPanelControl.PanelType).Equals(StringUtils.InvariantUCase("Show Gallery")) Then Return False
				If cwizard.CurrentPanelControl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then Return False
				'Allow wide/narrow fields on table panel in modern apps only
				If Not SharedUtils.IsModernFamily AndAlso PanelTemplateManager.IsTablePanel(Me.CurrentWizard.CurrentPanelType) Then Return False
			Else
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' Builds a divider's text. -1 gives the wide-fields heading. When an image column exists,
		''' the numbers shift up by one and column 0 is labelled as images only: column 0 becomes
		''' "Column 1 (images only)" and column 1 becomes "Column 2". Without images, column 1 stays
		''' "Column 1".
		''' </summary>
		Private Function GetDividerString(ByVal column As Integer) As String
			Dim addl As String = ""

			Dim images As ArrayList = Me.ImagesForDedicatedColumnOne

			If column = -1 Then Return DIVIDER & " Wide Fields"
			If images.Count > 0 Then
				If column = 0 Then
					addl = " (images only)"
				End If
				column = column + 1
			End If

			Return DIVIDER & " Column " & column.ToString & addl
		End Function

		''' <summary>
		''' Works out how many field columns the panel shows, never less than 1; other wizards
		''' always get 1.
		''' </summary>
		Private Function GetNumberOfColumns() As Integer
			Dim cwizard As ConfigureWizard = Nothing
			If TypeOf Me.CurrentWizard Is ConfigureWizard Then
				cwizard = CType(Me.CurrentWizard, ConfigureWizard)
				' Half the modern cells per row. CInt rounds to even, so 4 cells give 2, 6 give 3,
				' and 5 (2.5) gives 2.
				Dim ret As Integer = CInt(PageDefinitionPopulator.GetModernCellsPerRow(cwizard.CurrentPanelControl.TableFieldsLayout) / 2)

				Dim Image_Arr As ArrayList = Me.ImagesForDedicatedColumnOne
				Dim width_Arr As ArrayList = Me.DoubleWidthForDedicatedArea

				If StringUtils.InvariantUCase(cwizard.CurrentPanelControl.PanelType).Equals(StringUtils.InvariantUCase("Show Gallery")) Then
					ret = 1
				ElseIf PanelTemplateManager.IsTablePanel(cwizard.CurrentPanelControl.PanelType) Then
					If Not Me.DoFieldLabelsGoInRepeater(cwizard.CurrentPanelControl.StyleName.ToString()) OrElse cwizard.CurrentPanelControl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
						'for modern panels, if there are less than two columns, don't use more
						ret = 1
                    ElseIf ret = 2 AndAlso Image_Arr.Count > 0 Then
                        ret = 1
                    ElseIf ret > CurrentWizardDialog.ColumnDefs.Count - Image_Arr.Count - width_Arr.Count Then
                        ret = CurrentWizardDialog.ColumnDefs.Count - Image_Arr.Count - width_Arr.Count
					End If
				Else
					ret = 1
					Dim colCount As Integer = CurrentWizardDialog.ColumnDefs.Count
					Select Case cwizard.CurrentPanelControl.FieldsLayout
						' Automatic layout uses 1 column for up to five fields and 2 columns from
						' six fields on.
						Case FieldsLayoutType.Automatic				'this will be fully 1 or 2 column only
							If colCount < 6 Then
								ret = 1
							Else
								ret = 2
							End If
						Case FieldsLayoutType.ThreeColumns
							ret = 3
						Case FieldsLayoutType.TwoColumns
							ret = 2
						Case Else
							ret = 1
					End Select
				End If

				' When images take their own column, a layout with more than two columns gives one
				' column up to it, e.g. 3 becomes 2.
				If ImagesForDedicatedColumnOne.Count > 0 AndAlso ret > 2 Then
					ret = ret - 1
				End If

				If ret < 1 Then ret = 1
				Return ret
			End If
			Return 1
		End Function

		''' <summary>
		''' Removes every divider from the list so moves and inserts work on field items only;
		''' RelocateDividers puts them back afterwards.
		''' </summary>
		Private Sub RemoveDividers()
			Dim cwizard As ConfigureWizard = Nothing
			If TypeOf Me.CurrentWizard Is ConfigureWizard Then
				cwizard = CType(Me.CurrentWizard, ConfigureWizard)

				Me.lbRight.SuspendLayout()

				Dim param As Integer = 0
				Dim I As ListItem
				Dim arr As New ArrayList
				' Dividers are collected first and removed in a second loop, because removing
				' items while iterating Items would break the enumeration.
				For Each I In Me.lbRight.Items
					If I.Text.Contains(DIVIDER) Then
						arr.Add(I)
					End If
				Next
				Dim L As ListItem
				For Each L In arr
					Me.lbRight.Items.Remove(L)
				Next

				Me.lbRight.ResumeLayout()
			End If
		End Sub

		''' <summary>
		''' Strips the dividers, then reinserts them: an image divider at the top, one divider per
		''' column splitting the ordinary fields evenly with the extra fields going to the first
		''' columns, and a wide-fields divider before the trailing wide fields.
		''' </summary>
		Private Sub RelocateDividers()
			Dim cwizard As ConfigureWizard = Nothing
			If TypeOf Me.CurrentWizard Is ConfigureWizard Then
				cwizard = CType(Me.CurrentWizard, ConfigureWizard)

				Dim num_cols As Integer = Me.GetNumberOfColumns

				Me.lbRight.SuspendLayout()

				Dim param As Integer = 0
				Dim I As ListItem
				Dim arr As New ArrayList

				For Each I In Me.lbRight.Items
					If I.Text.Contains(DIVIDER) Then
						arr.Add(I)
					Else
						' param counts field items only; the image and wide fields are subtracted
						' below, leaving the ordinary fields that the columns share.
						param += 1
					End If
				Next

				Dim L As ListItem
				For Each L In arr
					Me.lbRight.Items.Remove(L)
				Next

				'adjust by modern widths
				Dim Image_Arr As ArrayList = Me.ImagesForDedicatedColumnOne
				Dim width_Arr As ArrayList = Me.DoubleWidthForDedicatedArea
				param -= (width_Arr.Count + Image_Arr.Count)

				' num_cols is at least 1 (GetNumberOfColumns never returns less), so the division
				' is safe; the floor gives the smallest column size.
				Dim cnt_per_col As Integer = CType(Math.Floor(CType(param, Double) / num_cols), Int32)

				' A single column with no image column gets no dividers at all.
				If num_cols > 1 OrElse Image_Arr.Count > 0 Then
					Dim dividerOffset As Integer = 0
					Dim remainder As Integer
					If Image_Arr.Count > 0 Then
						' The first column divider must come after the image divider and all image
						' items, e.g. 2 images give an offset of 3.
						dividerOffset = dividerOffset + (Image_Arr.Count + 1)
						Dim div As New ListItem(GetDividerString(0), "0")
						Me.lbRight.Items.Insert(0, div)
					End If

                    'Limit the number of columns to the number of available fields
					If num_cols > param Then
						num_cols = param
					End If

					remainder = param - (cnt_per_col * num_cols)

                    ' The start value makes the first divider land exactly at dividerOffset.
                    ' Example with 7 fields, 3 columns and no images (size 2, remainder 1):
                    ' dividers go in at 0, 4 and 7, giving column sizes 3, 2 and 2.
                    Dim lastIndex As Integer = 0 - cnt_per_col - 1 + dividerOffset
                    Dim colIndex As Integer
                    For colIndex = 1 To num_cols
                        Dim d As New ListItem(GetDividerString(colIndex), colIndex.ToString)
                        Dim next_pos As Integer = lastIndex + cnt_per_col + 1
                        If colIndex > 1 Then
                            ' Each earlier column that takes one of the remainder fields pushes
                            ' this divider down by one more.
                            If (colIndex - 2) < remainder Then
                                next_pos += 1
                            End If
                        End If
                        ' Positions past the end are clamped; inserting at Count-1 places the
                        ' divider before the last item.
                        If next_pos >= Me.lbRight.Items.Count Then
                            next_pos = Me.lbRight.Items.Count - 1
                        End If
                        Me.lbRight.Items.Insert(next_pos, d)
                        lastIndex = next_pos
                    Next
				End If

				' Wide fields always sit at the end of the list (PopulateFields appends them last
				' and the index limits keep them there), so their divider goes just before the
				' last width_Arr.Count items.
				If Me.DoesWideConceptApply AndAlso width_Arr.Count > 0 Then
					Dim ItmWd As New ListItem(GetDividerString(-1), "-1")
					Dim Idx As Integer = Me.lbRight.Items.Count - width_Arr.Count
					If Idx >= Me.lbRight.Items.Count Then Idx = Me.lbRight.Items.Count - 1
					Me.lbRight.Items.Insert(Idx, ItmWd)
					ItmWd.Selected = False
				End If

				Me.lbRight.ResumeLayout()
			End If
		End Sub

		''' <summary>
		''' Lowest index a field may take in the divider-free list. Images start at 0 and ordinary
		''' fields come after the images. Wide fields come after the ordinary fields, except images
		''' kept on a table panel without special treatment.
		''' </summary>
		Private Function GetFieldTopListboxIndex(ByVal col As SchemaManagement.ColumnDefinition) As Integer
			Dim num_cols As Integer = Me.GetNumberOfColumns()			'num_cols will be the same as modern cells in cols

			Dim Image_Arr As ArrayList = Me.ImagesForDedicatedColumnOne
			Dim width_Arr As ArrayList = Me.DoubleWidthForDedicatedArea

			' An image not set up as a file belongs in the image block at the top.
			If Image_Arr.Count > 0 AndAlso col.Type = "Image" Then
				If Not ConfigurationOptions.Instance.IsValidFileColElement(col.UniqueName, "File") Then
					Return 0					'if a File, add columns like other columns
				End If
			End If

			If Me.DoesWideConceptApply AndAlso AppWizardUtils.isWideBodyField(col) Then
				If Me.NoSpecialTreatmentForImages AndAlso _
				  Me.CurrentWizard.CurrentPanelType <> "Edit Multiple Records" AndAlso _
				  PanelTemplateManager.IsTablePanel(Me.CurrentWizard.CurrentPanelType) AndAlso _
				  col.Type = "Image" Then
					Return Image_Arr.Count
				Else
					' The field being placed is already in ColumnDefs but not in the list, so +1
					' makes up for it. With 9 items, 2 of them wide, the result is 8, just after
					' the 7 ordinary fields, which leaves the moved wide field free to go before
					' or after the other wide field.
					Return Me.lbRight.Items.Count - width_Arr.Count + 1
				End If
			End If

			Return Image_Arr.Count
		End Function

		''' <summary>
		''' Highest index a field may take, the counterpart of GetFieldTopListboxIndex: images stay
		''' inside the image block, ordinary fields stay above the wide block, and wide fields may
		''' go to the very end.
		''' </summary>
		Private Function GetFieldBottomListboxIndex(ByVal col As SchemaManagement.ColumnDefinition) As Integer
			Dim num_cols As Integer = Me.GetNumberOfColumns()			'num_cols will be the same as modern cells in cols

			Dim Image_Arr As ArrayList = Me.ImagesForDedicatedColumnOne
			Dim width_Arr As ArrayList = Me.DoubleWidthForDedicatedArea

			If Image_Arr.Count > 0 AndAlso col.Type = "Image" Then
				If Not ConfigurationOptions.Instance.IsValidFileColElement(col.UniqueName, "File") Then
					'if a File, add columns like other columns
					Dim ret As Integer = Image_Arr.Count - 1
					If ret < 0 Then
						ret = 0
					End If
					Return ret
				End If
			End If

			If Me.DoesWideConceptApply AndAlso AppWizardUtils.isWideBodyField(col) Then
				If Me.NoSpecialTreatmentForImages AndAlso _
				  Me.CurrentWizard.CurrentPanelType <> "Edit Multiple Records" AndAlso _
				  PanelTemplateManager.IsTablePanel(Me.CurrentWizard.CurrentPanelType) AndAlso _
				  col.Type = "Image" Then
					Return Me.lbRight.Items.Count - width_Arr.Count
				Else
					Return Me.lbRight.Items.Count
				End If
			End If

            ' Ordinary fields stop just before the first wide field. With 9 items, 2 of them wide,
            ' the limit is 7.
            Dim _ret As Integer = Me.lbRight.Items.Count - width_Arr.Count
			If _ret < 0 Then
				_ret = 0
			End If
			Return _ret
		End Function

		''' <summary>
		''' Moves each selected field up one place within its allowed range. Nothing moves if the
		''' top field is selected. Afterwards the dividers are rebuilt and ColumnDefs is reordered
		''' to match.
		''' </summary>
		Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
            'validate selection
            If Me.lbRight.SelectedItems.Count = 0 Then
                MessageBox.Show(Me, "Please select a field from the ""Selected Fields"" list.", "No Fields Selected", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                'move options
                Dim iIndex As Integer
                Dim arrSelection As New ArrayList(Me.lbRight.Items.Count)
                Dim liMove As ListItem
                Dim bHasFirstItemSelected As Boolean
                Dim iElement As Integer

                'hack for IE/EO differences in SelectedIndex
                liMove = CType(Me.lbRight.Items(0), ListItem)
                bHasFirstItemSelected = False

                ' After dividers are removed, index 0 is the first real field; the loop below
                ' tests for that field being selected.
                Me.RemoveDividers()

                ' liMove was read before the dividers were removed, so in a divided list this
                ' tests the first item as it was then.
                If Not liMove.Selected Then
                    'need to remove last item from the list to avoid problems in clearing the selection
                    For Each liMove In Me.lbRight.SelectedItems
                        'set selected items index in the data container
                        arrSelection.Add(liMove)

                        ' save off reference to the item, if item is first item in the list
                        If Me.lbRight.Items.IndexOf(liMove) = 0 Then bHasFirstItemSelected = True
                    Next

                    If Not bHasFirstItemSelected Then
                        Dim liPrevious As ListItem
                        liPrevious = Nothing

                        ' SelectedItems are handled in list order, so neighbouring selected fields
                        ' move up together without passing each other; e.g. selected 2 and 3 go to
                        ' 1 and 2.
                        For iIndex = 0 To (arrSelection.Count - 1)
                            liMove = CType(arrSelection.Item(iIndex), ListItem)
                            iElement = Me.lbRight.Items.IndexOf(liMove)
                            Me.lbRight.Items.Remove(liMove)
                            Dim f As Integer = iElement - 1
                            ' Clamps the target index so a field cannot leave its block (images,
                            ' ordinary, wide).
                            AdjustListItemIndex(liMove.Value, f, False)
                            Me.lbRight.Items.Insert(f, liMove)
                            Me.lbRight.SetSelected(f, True)
                        Next
                    End If
                End If
            End If

			Me.lbRight.Focus()
            Me.RelocateDividers()
            ' Rebuilds ColumnDefs from the new list order so the definitions follow what the user
            ' sees.
            ReorderGlobalFieldList()

			Me.ShouldValidate = True

		End Sub

		''' <summary>
		''' Clamps a target index into the allowed range of the field's block, as given by the top
		''' and bottom index helpers. E.g. with top 2 and bottom 7, a request for 1 becomes 2 and a
		''' request for 9 becomes 7. The index is updated in place.
		''' </summary>
		Private Sub AdjustListItemIndex(ByVal itemTag As String, ByRef index As Integer, ByVal insertingItem As Boolean)
			Dim ophrase As String = itemTag

			Dim ostr As String = ""
			Dim tableName As String = ""
			Dim fieldName As String = ""
			Dim displayName As String = ""
			Dim fieldAlias As String = ""
			Dim calculationType As SQLOperationType = SQLOperationType.None

			' ParseFieldIdentifier fills its ByRef outputs by position; the column below is then
			' looked up by the value that lands in displayName.
			ParseFieldIdentifier(ophrase, ostr, tableName, fieldName, displayName, fieldAlias, calculationType)

			Dim tdef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)

			' If the parsed table name has no definition, the value in fieldName is tried as a
			' table name instead.
			If IsNothing(tdef) Then
				tableName = fieldName
				tdef = GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
			End If

			' If neither the table nor the column can be found, the index passes through
			' unchanged.
			If Not IsNothing(tdef) Then
				Dim col As SchemaManagement.ColumnDefinition = tdef.GetColumnByDisplayName(displayName)
				If Not IsNothing(col) Then
					Dim top_Idx As Integer = Me.GetFieldTopListboxIndex(col)
					Dim bottom_Idx As Integer = Me.GetFieldBottomListboxIndex(col)

					If index < top_Idx Then
						index = top_Idx
					ElseIf index > bottom_Idx Then
						index = bottom_Idx
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Moves each selected field down one place within its block; nothing moves if the last
		''' field is selected.
		''' </summary>
		Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
			'validate selection
            If Me.lbRight.SelectedItems.Count = 0 Then
                MessageBox.Show(Me, "Please select a field from the ""Selected Fields"" list.", "No Fields Selected", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                Me.RemoveDividers()

                'move options
                Dim iIndex As Integer
                Dim arrSelection As New ArrayList(Me.lbRight.Items.Count)
                Dim liMove As ListItem = Nothing
                Dim bHasLastItemSelected As Boolean

                'hack for IE/EO differences in SelectedIndex
                liMove = CType(Me.lbRight.Items(Me.lbRight.Items.Count - 1), ListItem)
                bHasLastItemSelected = False

                If Not liMove.Selected Then
                    'need to remove last item from the list to avoid problems in clearing the selection
                    For Each liMove In Me.lbRight.SelectedItems
                        'set selected items index in the data container
                        arrSelection.Add(liMove)

                        ' save off reference to the item, if item is last item in the list
                        If Me.lbRight.Items.IndexOf(liMove) = Me.lbRight.Items.Count - 1 Then bHasLastItemSelected = True
                    Next

                    If Not bHasLastItemSelected Then
                        Dim liPrevious As ListItem = Nothing
                        ' Walks the selection from the bottom up, so the lowest field moves first
                        ' and neighbouring selected fields keep their order.
                        For iIndex = (arrSelection.Count - 1) To 0 Step -1
                            liMove = CType(arrSelection.Item(iIndex), ListItem)
                            Dim ix As Integer = Me.lbRight.Items.IndexOf(liMove)
                            ' Computed before removal: taking B out of A B C and inserting it at
                            ' its old index + 1 gives A C B.
                            Dim pst As Integer = ix + 1
                            Me.lbRight.Items.Remove(liMove)
                            AdjustListItemIndex(liMove.Value, pst, False)
                            Me.lbRight.Items.Insert(pst, liMove)
                            Me.lbRight.SetSelected(pst, True)
                        Next
                    End If
                End If
            End If

            Me.RelocateDividers()
            ReorderGlobalFieldList()
			Me.lbRight.Focus()

			Me.ShouldValidate = True

		End Sub

		''' <summary>
		''' Moves the selected fields to the top of their allowed range, keeping their relative
		''' order; nothing moves if the top field is selected.
		''' </summary>
		Private Sub btnMoveTop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveTop.Click
			'validate selection
            If Me.lbRight.SelectedItems.Count = 0 Then
                MessageBox.Show(Me, "Please select a field from the ""Selected Fields"" list.", "No Fields Selected", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                Me.RemoveDividers()

                'move options
                Dim iIndex As Integer
                Dim iNewIndex As Integer = 0
                Dim arrSelection As New ArrayList(Me.lbRight.Items.Count)
                Dim liMove As ListItem
                Dim bHasFirstItemSelected As Boolean

                'hack for IE/EO differences in SelectedIndex
                liMove = CType(Me.lbRight.Items(0), ListItem)
                bHasFirstItemSelected = False

                If Not liMove.Selected Then
                    'need to remove last item from the list to avoid problems in clearing the selection
                    For Each liMove In Me.lbRight.SelectedItems
                        'set selected items index in the data container
                        arrSelection.Add(liMove)

                        ' save off reference to the item, if item is first item in the list
                        If Me.lbRight.Items.IndexOf(liMove) = 0 Then bHasFirstItemSelected = True
                    Next

                    If Not bHasFirstItemSelected Then
                        Dim liPrevious As ListItem
                        For iIndex = 0 To (arrSelection.Count - 1)
                            liMove = CType(arrSelection.Item(iIndex), ListItem)
                            Dim b As Integer = Me.lbRight.Items.IndexOf(liMove)
                            Me.lbRight.Items.Remove(liMove)
                            ' The clamp can raise iNewIndex (ByRef), so later fields go in after
                            ' the clamped position. With 2 images, the first ordinary field goes
                            ' to 2 and the next to 3.
                            AdjustListItemIndex(liMove.Value, iNewIndex, False)
                            Me.lbRight.Items.Insert(iNewIndex, liMove)
                            Me.lbRight.SetSelected(iNewIndex, True)
                            iNewIndex = iNewIndex + 1
                        Next
                    End If
                End If
            End If

            Me.lbRight.Focus()
            Me.RelocateDividers()
            ReorderGlobalFieldList()

			Me.ShouldValidate = True
		End Sub

		''' <summary>
		''' Moves the selected fields to the bottom of their allowed range, keeping their relative
		''' order.
		''' </summary>
		Private Sub btnMoveBottom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveBottom.Click
			'validate selection
            If Me.lbRight.SelectedItems.Count = 0 Then
                MessageBox.Show(Me, "Please select a field from the ""Selected Fields"" list.", "No Fields Selected", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Else
                Me.RemoveDividers()

                'move options
                Dim iIndex As Integer
                Dim iNewIndex As Integer
                Dim arrSelection As New ArrayList(Me.lbRight.Items.Count)
                Dim liMove As ListItem
                Dim bHasLastItemSelected As Boolean

                'hack for IE/EO differences in SelectedIndex
                liMove = CType(Me.lbRight.Items(Me.lbRight.Items.Count - 1), ListItem)
                bHasLastItemSelected = False

                If Not liMove.Selected Then
                    'need to remove last item from the list to avoid problems in clearing the selection
                    For Each liMove In Me.lbRight.SelectedItems
                        'set selected items index in the data container
                        arrSelection.Add(liMove)

                        'save off reference to the item, if item is last item in the list
                        If Me.lbRight.Items.IndexOf(liMove) = (Me.lbRight.Items.Count - 1) Then bHasLastItemSelected = True
                    Next

                    If Not bHasLastItemSelected Then
                        Dim liPrevious As ListItem
                        ' Starts at the last index of the divider-free list and works from the
                        ' bottom selected item upward. Each item goes one place above the one
                        ' before it.
                        iNewIndex = (Me.lbRight.Items.Count - 1)
                        For iIndex = (arrSelection.Count - 1) To 0 Step -1
                            liMove = CType(arrSelection.Item(iIndex), ListItem)
                            Dim iOldIndex As Integer = Me.lbRight.Items.IndexOf(liMove)
                            Me.lbRight.Items.Remove(liMove)
                            ' The clamp keeps ordinary fields above the wide block even when moved
                            ' "to the bottom".
                            AdjustListItemIndex(liMove.Value, iNewIndex, False)
                            Me.lbRight.Items.Insert(iNewIndex, liMove)
                            Me.lbRight.SetSelected(iNewIndex, True)
                            iNewIndex = iNewIndex - 1
                        Next
                    End If
                End If
            End If

            Me.lbRight.Focus()
            Me.RelocateDividers()
            ReorderGlobalFieldList()

			Me.ShouldValidate = True

		End Sub

#End Region 'end of OnValidate Methods

#End Region 'end of Public Methods

		''' <summary>
		''' Reads and clears the dialog's table-change flag (and the query wizard's join flag). It
		''' rebuilds the tree and the list when needed, then resets the selection, the buttons and
		''' the dividers. With skipTreePopulation, the tree is rebuilt only on the first run or
		''' after a table change.
		''' </summary>
		Protected Sub InitializeUIForField(Optional ByVal skipTreePopulation As Boolean = False)
			Dim tablesChanged As Boolean = Me.CurrentWizardDialog.TablesRemovedOrAdded
			' Cleared at once, so the change is handled once here and not again on a later call.
			Me.CurrentWizardDialog.TablesRemovedOrAdded = False
			If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
				Dim wz As QueryWizard = CType(Me.CurrentWizardDialog.CurrentWizard, QueryWizard)
				If tablesChanged OrElse _
					wz.JoinChangedForSelectStep Then
					tablesChanged = True
				Else
					tablesChanged = False
				End If
				' The query wizard's join flag is consumed here as well;
				' HasTableSelectionChangedOrJustInitialize reads the same flag.
				wz.JoinChangedForSelectStep = False
			End If

			If Me.firstTimeForFields OrElse tablesChanged Then
				' Stale items would refer to tables that may have changed, so the list starts
				' empty on the first run or after a change.
				Me.lbRight.Items.Clear()
			End If

			' Populate the left and right listboxes.
			' We are re-populating in the case of JoinStep1 to SelectStep then coming back to
			' JoinStep1, adding a new join then advancing back to SelectStep.
			' In this case, the system (in the past) just added the new parent.  So while the 
			' new parent was displayed, any of its children, if they also have children, couldn't be seen and 
			' opened up until the developer went to another tab within the wizard then back to this tab.
			If skipTreePopulation Then
				If Not Me.firstTimeForFields AndAlso Not tablesChanged Then
					GoTo skip_tree_populate_label
				End If
			End If

			' Rebuilding the tree also clears lbRight, so the fields must be filled again; forcing
			' the flag makes PopulateFields run below.
			tablesChanged = True			'set true since the populate below sure changed (either from init of due to table addition/deletion)
			Me.PopulateSelectedTablesTree()
skip_tree_populate_label:
			If Me.firstTimeForFields OrElse tablesChanged Then
				Me.firstTimeForFields = False
				Me.PopulateFields()
			End If

			'HACK:  IE and EO behave differently.  This code normalizes this behavior.
			If Me.lbRight.Items.Count = 0 Then
				Me.lbRight.SelectedIndex = -1
			Else
				Me.lbRight.SelectedIndex = 0
			End If

			Me.CurrentWizard.FinishEnabled = True
            Me.EnableOptionalBreadcrumbs(True)

			'If no field is selected in lbxSelectedFields then disable Move Down/Move Up buttons
			Me.EnableOrDisableMoveButtons()
            ' Runs after PopulateFields and after the button state is set, so the dividers match
            ' the final list.
            Me.RelocateDividers()


			If Me.lbRight.Items.Count > 0 Then
				Me.lbRight.Focus()
			Else
				Me.tvLeft.Focus()
			End If
		End Sub

		''' <summary>
		''' To prevent the user from selecting a paged tree node and not a leaf node
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Protected Overridable Sub tvSelectedTables_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvLeft.BeforeSelect
			' A non-root node with children is a group; trying to select it selects all its leaf
			' nodes instead, and the group's own selection is cancelled.
			If e.Node.Parent IsNot Nothing AndAlso e.Node.Nodes.Count > 0 Then
				DatabaseTableSelection.SelectAllLeafnodes(Me.tvLeft, e.Node, False)
				e.Cancel = True
			End If
		End Sub

		''' <summary>
		''' Moves the fields of the panel's column definitions from the tree to the list of fields to display.
		''' Fields whose tables are no longer reachable are reported to the user.
		''' </summary>
		Friend Sub PopulateFields()
			' For each column definition, finds the matching tree node, adds a list item for it
			' and removes the node, so a field appears in only one place. Definitions with no node
			' are gathered and reported in one message.
			Dim unreachableFields As String = ""

			If Me.CurrentWizardDialog.IsDataSource Then
				' Data source path: calculation labels and identifiers are built from the tree
				' node's table. Nothing happens when the control has no Selects.
				If Not IsNothing(Me.CurrentWizard.CurrentControlCBF.Selects) Then
					For Each cd As AliasColumnDefinition In CurrentWizardDialog.ColumnDefs
						Dim cdTableDef As SchemaManagement.XmlTableDefinition = cd.TableDef
						Dim tableName As String = cd.TableDef.TableName
						Dim tableAlias As String = cd.TableAliasName
						Dim linkedTableDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
						' An alias equal to the table definition's own alias counts as no alias,
						' matching how AddFields tags unaliased nodes.
						If Not IsNothing(linkedTableDef) AndAlso tableAlias = linkedTableDef.TableAliasName Then
							tableAlias = ""
						End If

						Dim tn As TreeNode = Me.FindNodeToSelect(Me.tvLeft.Nodes, CurrentWizardDialog.CurrentDBConnection.DatabaseServerDisplayName, tableName, tableAlias, cd.UniqueName, cd.Calculation)
						If tn Is Nothing Then
							unreachableFields = unreachableFields & vbCrLf & Me.CalculationLabel(cd.Calculation, cd.TableAliasName, cd.DisplayName, cd.TableDef.TableName & "." & cd.DisplayName, cd.AliasName, 0, cd.TableAliasName)
						Else
							Dim dbt As DatabaseTable = CType(tn.Tag, DatabaseTable)
							Dim itemText As String = ""
							Dim dbTableName As String = dbt.TableName
							Dim labelTableName As String = cd.TableAliasName
							Dim fieldText As String = TableNamingManager.GetSchemaAndTableDisplayText(tableName, True) & "." & cd.UniqueName
							' The label shows the node's alias when it differs from the
							' definition's alias and is not empty.
							If Not IsNothing(cdTableDef) AndAlso cdTableDef.TableAliasName <> dbt.TableAlias AndAlso dbt.TableAlias <> "" Then
								labelTableName = dbt.TableAlias
							End If
							Dim fieldName As String = cd.UniqueName
							itemText = Me.CalculationLabel(cd.Calculation, labelTableName, fieldName, fieldText, cd.AliasName, CInt(dbt.Type), dbt.TableAlias)

							' A calculation without an alias gets a default one written into the
							' definition, so the identifier and later lookups use the same name.
							If cd.AliasName = "" AndAlso cd.Calculation <> SQLOperationType.None Then
								cd.AliasName = Me.DefaultFieldAlias(cd.Calculation, cd.TableDef.TableName, cd.DisplayName, cd.TableAliasName)
							End If

							Dim identifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbt.DatabaseServer, dbt.TableName, dbt.TableAlias, cd.UniqueName, cd.AliasName, cd.Calculation)
							Dim li As New ListItem(itemText, identifier)
							Me.lbRight.Items.Add(li)
							' Removing the node stops the same field from being offered for adding
							' again.
							tn.Remove()

							Me.CurrentWizard.FinishEnabled = True
							Me.EnableOptionalBreadcrumbs(True)
						End If
					Next
				End If
			Else
				Dim cwizard As ConfigureWizard = Nothing
				Dim startColumn As Integer = 1
				Dim num_cols As Integer = Me.GetNumberOfColumns()
				Dim Image_Arr As ArrayList = Me.ImagesForDedicatedColumnOne()
				Dim width_Arr As ArrayList = Me.DoubleWidthForDedicatedArea()
				Dim wideItems As New ArrayList
				Dim addField As Boolean = True
				Dim addImages As Boolean = True
				Dim addOthers As Boolean = True

				If TypeOf Me.CurrentWizard Is ConfigureWizard Then
					cwizard = CType(Me.CurrentWizard, ConfigureWizard)
				End If

				If Image_Arr.Count > 0 Then
					startColumn = 0
				End If

				' Goes through the columns one by one so the list reads column by column. Column 0
				' exists only when images have their own column.
				For column As Integer = startColumn To num_cols
					Dim position As Integer = -1
					For Each cd As AliasColumnDefinition In CurrentWizardDialog.ColumnDefs
						Dim cdTableDef As SchemaManagement.XmlTableDefinition = cd.TableDef

						If Not IsNothing(cwizard) Then
							'distribute the fields over the columns
							If column > 0 Then
								' Deals the definitions out round-robin. With 2 columns and
								' definitions 0 to 4, column 1 takes 0, 2, 4 and column 2 takes 1,
								' 3, which matches RelocateDividers giving the first columns the
								' extra field.
								position = position + 1
								If position Mod num_cols <> column - 1 Then
									Continue For
								End If
							End If

							'images go into the dedicated column 0 only
							If Image_Arr.Count > 0 Then
								' In the image column only images are added; in all other columns
								' images are left out.
								If column = 0 Then
									addImages = True
									addOthers = False
								Else
									addImages = False
									addOthers = True
								End If
							End If
						End If

						If cd.Calculation = SQLOperationType.CountOf Then
							' Count definitions get an empty display name. Their lookup does not
							' use it, because FindNodeToSelect returns the Count of Records node
							' for any count.
							cd.DisplayName = ""
						End If

						Dim tableName As String = cd.TableDef.TableName
						Dim tableAlias As String = cd.TableAliasName
						Dim fieldName As String = cd.DisplayName

						' In the custom query wizard, fields are found under the query's name,
						' with the real table name used as the alias.
						If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard AndAlso tableName <> PageBuilderWizardDialog.Instance.QueryName Then
							tableName = PageBuilderWizardDialog.Instance.QueryName
							tableAlias = cd.TableDef.TableName
						Else
							fieldName = cd.UniqueName
						End If

						Dim tn As TreeNode = Me.FindNodeToSelect(Me.tvLeft.Nodes, cdTableDef.Connection.DatabaseServerDisplayName, tableName, tableAlias, fieldName, cd.Calculation)
						If tn Is Nothing Then
							unreachableFields = unreachableFields & vbCrLf & Me.CalculationLabel(cd.Calculation, cd.TableAliasName, cd.DisplayName, cd.TableDef.TableName & "." & cd.DisplayName, cd.AliasName, 0, cd.TableAliasName)
						Else
							Dim dbt As DatabaseTable = CType(tn.Tag, DatabaseTable)
							Dim itemText As String = ""
							' Root nodes and virtual tables use the node text alone; other nodes
							' are prefixed with their parent's text.
							If IsNothing(tn.Parent) OrElse cdTableDef.Type = Definition.TABLETYPES.VIRTUAL Then
								itemText = tn.Text
							Else
								itemText = tn.Parent.Text & "." & tn.Text
							End If

							If cd.Type = "Image" AndAlso Not ConfigurationOptions.Instance.IsValidFileColElement(cd.UniqueName, "File") Then
								addField = addImages
							Else
								addField = addOthers
							End If

							If addField Then
								Dim identifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbt.DatabaseName, cd.TableDef.TableName, cd.TableAliasName, cd.UniqueName, dbt.FieldAlias, dbt.Calculation)
								Dim li As New ListItem(itemText, identifier)
								' Wide fields are held back and appended after all columns, so
								' they form the trailing block the wide divider expects. ListItem
								' equality compares text and value, so a field is queued only
								' once.
								If width_Arr.Contains(cd) Then
									'wide fields are added at the end
									If Not wideItems.Contains(li) Then
										wideItems.Add(li)
									End If
								Else
									Me.lbRight.Items.Add(li)
								End If
								tn.Remove()
							End If

							Me.CurrentWizard.FinishEnabled = True
							Me.EnableOptionalBreadcrumbs(True)
						End If
					Next
				Next

				For Each li As ListItem In wideItems
					Me.lbRight.Items.Add(li)
				Next

				Me.RelocateDividers()

				' The tree is sorted only outside configuration wizards, and only when the main
				' form's alphabetical view option is on.
				If IsNothing(cwizard) AndAlso Main.MainForm.Instance.miView_DisplayAlphabetized.Checked Then
					Me.tvLeft.Sort()
				End If
			End If

			' Configuration wizards drop unreachable fields without telling the user; other
			' wizards list them in one message.
			If unreachableFields <> "" AndAlso CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.ConfigurationWizard Then
				unreachableFields = "This Data Source contains field(s) or calculation(s) referring to tables that are not directly reachable. The likely cause is a JOIN clause removed during database schema synchronization." & vbCrLf & vbCrLf & _
					"To restore the field(s)/calculations(s), configure the JOIN steps to add that table to this Data Source." & vbCrLf & vbCrLf & _
					"The affected fields/calculations are:" & vbCrLf & unreachableFields
				MessageBox.Show(Me, unreachableFields, "Unreachable Fields Removed", MessageBoxButtons.OK)
			End If
		End Sub

		''' <summary>
		''' Finds the tree node that represents the given field, searching child nodes of grouping nodes as well.
		''' </summary>
		Protected Function FindNodeToSelect(ByVal nodes As TreeNodeCollection, ByVal dbName As String, ByVal tableName As String, ByVal tableAlias As String, ByVal fieldName As String, ByVal calculation As SQLOperationType) As TreeNode
			' Finds the node for a field with four passes of decreasing strictness. Group nodes
			' without a DatabaseTable tag are searched recursively, and the first match is
			' returned. Identifiers are compared case-insensitively, and an alias equal to the
			' table name counts as no alias.
			If tableAlias = tableName Then
				tableAlias = ""
			End If

			If calculation = SQLOperationType.CountOf Then
				' All count definitions map to the single Count of Records node, if there is one.
				Return Me.CalculationRoots(Me.CalculationTypeToIndex(calculation))
			End If

			Dim node As TreeNode

			'match with the table alias
			For Each node In nodes
				Dim dbt As DatabaseTable = CType(node.Tag, DatabaseTable)
				If IsNothing(dbt) Then
					' A group's whole subtree is searched, with all four passes, before the next
					' sibling is looked at.
					Dim childNode As TreeNode = Me.FindNodeToSelect(node.Nodes, dbName, tableName, tableAlias, fieldName, calculation)
					If IsNothing(childNode) Then
						Continue For
					End If
					Return childNode
				End If
				Dim nodeIdentifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbt.DatabaseServerDisplayName, dbt.TableName, dbt.TableAlias, dbt.FieldName, "", dbt.Calculation)
				Dim searchIdentifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbName, tableName, tableAlias, fieldName, "", calculation)
				If StringUtils.InvariantLCase(nodeIdentifier) = StringUtils.InvariantLCase(searchIdentifier) Then
					Return node
				End If
			Next

			'match without the table alias
			For Each node In nodes
				Dim dbt As DatabaseTable = CType(node.Tag, DatabaseTable)
				If IsNothing(dbt) Then
					Dim childNode As TreeNode = Me.FindNodeToSelect(node.Nodes, dbName, tableName, tableAlias, fieldName, calculation)
					If IsNothing(childNode) Then
						Continue For
					End If
					Return childNode
				End If
				' Second pass: ignores the aliases on both sides, so a field saved with an alias
				' can still match a node built without one.
				Dim nodeIdentifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbt.DatabaseServerDisplayName, dbt.TableName, "", dbt.FieldName, "", dbt.Calculation)
				Dim searchIdentifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbName, tableName, "", fieldName, "", calculation)
				If StringUtils.InvariantLCase(nodeIdentifier) = StringUtils.InvariantLCase(searchIdentifier) Then
					Return node
				End If
			Next

			'match with the field name qualified by the table alias
			For Each node In nodes
				Dim dbt As DatabaseTable = CType(node.Tag, DatabaseTable)
				If IsNothing(dbt) Then
					Dim childNode As TreeNode = Me.FindNodeToSelect(node.Nodes, dbName, tableName, tableAlias, fieldName, calculation)
					If IsNothing(childNode) Then
						Continue For
					End If
					Return childNode
				End If
				' Third pass: for nodes whose field is stored qualified by the alias, e.g.
				' "o.Amount".
				Dim nodeIdentifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbt.DatabaseServerDisplayName, dbt.TableName, dbt.TableAlias, dbt.TableAlias & "." & dbt.FieldName, "", dbt.Calculation)
				Dim searchIdentifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbName, tableName, tableAlias, fieldName, "", calculation)
				If StringUtils.InvariantLCase(nodeIdentifier) = StringUtils.InvariantLCase(searchIdentifier) Then
					Return node
				End If
			Next

			'match with the field name qualified by the table name
			For Each node In nodes
				Dim dbt As DatabaseTable = CType(node.Tag, DatabaseTable)
				If IsNothing(dbt) Then
					Dim childNode As TreeNode = Me.FindNodeToSelect(node.Nodes, dbName, tableName, tableAlias, fieldName, calculation)
					If IsNothing(childNode) Then
						Continue For
					End If
					Return childNode
				End If
				' Fourth pass: compares with the field qualified by the node's table name and that
				' table name used as the alias.
				Dim nodeIdentifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbt.DatabaseServerDisplayName, tableName, dbt.TableName, dbt.TableName & "." & dbt.FieldName, "", dbt.Calculation)
				Dim searchIdentifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbName, tableName, tableAlias, fieldName, "", calculation)
				If StringUtils.InvariantLCase(nodeIdentifier) = StringUtils.InvariantLCase(searchIdentifier) Then
					Return node
				End If
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Exact, case-sensitive text match among direct children only; subtrees are not searched.
		''' </summary>
		Private Function NodeExists(ByVal nodes As TreeNodeCollection, ByVal tableName As String) As Boolean
			For Each node As TreeNode In nodes
				If node.Text = tableName Then
					Return True
				End If
			Next
			Return False
		End Function

#Region "PopulateComputedFieldsTree and AddField Methods"
		''' <summary>
		''' Adds a node holding the numeric fields of the query's tables for the given calculation.
		''' </summary>
		''' <param name="parentNodes"></param>
		''' <param name="calculation"></param>
		''' <param name="fieldAlias"></param>
		''' <remarks></remarks>
		Private Sub AddCalculatedFields(ByVal parentNodes As TreeNodeCollection, ByVal calculation As SQLOperationType, ByVal fieldAlias As String, ByVal expand As Boolean)
			' Builds one calculation group heading such as "Sum ...". It gathers the query
			' wizard's from table, to table and both ends of each join (an alias when one is set),
			' sorts them, and adds each table's numeric fields under the heading. The group goes
			' into the tree and its CalculationRoots slot only if at least one numeric column was
			' counted.
			Dim t As String = PageBuilderBaseWizardStep.CalculationToString(calculation)
			Dim tn As New TreeNode(t & " ...")
			Dim tableNames As New ArrayList

			Dim qw As QueryWizard = CType(Me.CurrentWizard, QueryWizard)
			Dim tableCount As Integer = 0

			'reset the CalculationRoots to nothing
			Me.CalculationRoots(Me.CalculationTypeToIndex(calculation)) = Nothing

			If qw.FromTable() <> "" AndAlso tableNames.IndexOf(qw.FromTable()) < 0 Then
				Dim fromTableDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(qw.FromTable(), PageBuilderWizardDialog.Instance.CurrentDBConnection)

				tableNames.Add(qw.FromTable())
			End If

			If Not qw.ToTable() Is Nothing AndAlso tableNames.IndexOf(qw.ToTable()(0)) < 0 Then
				tableNames.Add(qw.ToTable()(0))
			End If

			If Not qw.Joins Is Nothing AndAlso qw.Joins.Count > 0 Then
				For Each j As BlockEditor.Join In qw.Joins
					If Not IsNothing(j.ToTable) Then
						Dim nm As String = j.ToTable.TableName
						If j.ToTableAlias <> "" Then
							nm = j.ToTableAlias
						End If
						If tableNames.IndexOf(nm) < 0 Then
							tableNames.Add(nm)
						End If
					End If

					If Not IsNothing(j.FromTable) Then
						Dim nm As String = j.FromTable.TableName
						If j.FromTableAlias <> "" Then
							nm = j.FromTableAlias
						End If
						If tableNames.IndexOf(nm) < 0 Then
							tableNames.Add(nm)
						End If
					End If
				Next
			End If

			' Sorting puts each group's tables in alphabetical order.
			tableNames.Sort()

			Dim tn_name As String
			For Each tn_name In tableNames
				Dim DBTable As DatabaseTable
				If tn_name = qw.FromTable() Then
					DBTable = CType(CurrentWizardDialog.DBTables(qw.FromTable()), DatabaseTable)
					If Not IsNothing(DBTable) Then
						Dim p As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(qw.FromTable(), PageBuilderWizardDialog.Instance.CurrentDBConnection)
						Dim tableAlias As String = ""

						' First look to see if it has been linked 
						' -- if so, display its current linked object type as reported by SchemaManager
						Dim tdfntype As Definition.TABLETYPES = DBTable.Type
						Dim p2 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(qw.FromTable(), CurrentWizardDialog.CurrentDBConnection)
						If Not IsNothing(p2) Then
							tdfntype = p2.Type
						End If
						' The table type comes from the linked definition when there is one.
						' Calculation is set so AddFields stamps it on every field node.
						Dim calcTable As New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, tableAlias, qw.FromTable(), tdfntype)

						calcTable.Calculation = calculation
						tableCount = tableCount + Me.AddFields(tn.Nodes, calcTable, False, True, False)
					End If
				ElseIf Not qw.ToTable() Is Nothing AndAlso tn_name = qw.ToTable()(0) Then
					DBTable = CType(CurrentWizardDialog.DBTables(CurrentWizardDialog.DBTables.Keys(0)), DatabaseTable)
					Dim p As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tn_name, PageBuilderWizardDialog.Instance.CurrentDBConnection)
					Dim tableAlias As String = ""

					If Not IsNothing(DBTable) Then
						' First look to see if it has been linked 
						' -- if so, display its current linked object type as reported by SchemaManager
						Dim tdfntype As Definition.TABLETYPES = DBTable.Type
						Dim p2 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tn_name, CurrentWizardDialog.CurrentDBConnection)
						If Not IsNothing(p2) Then
							tdfntype = p2.Type
						End If

						Dim calcTable As New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, tableAlias, tn_name, tdfntype)
						calcTable.Calculation = calculation
						tableCount = tableCount + Me.AddFields(tn.Nodes, calcTable, False, True, False)
					End If
                ElseIf Not qw.Joins Is Nothing AndAlso qw.Joins.Count > 0 Then


                    ' Join tables match by their unaliased name; the first matching join end
                    ' supplies the fields and the loop stops.
                    For Each j As BlockEditor.Join In qw.Joins

                        If Not IsNothing(j.ToTable) Then

                            Dim toTableName As String = j.ToTable.TableName

                            If tn_name = toTableName Then

                                'Use the unaliased table name to get the DBTable object
                                DBTable = CType(CurrentWizardDialog.DBTables(j.ToTable.TableName), DatabaseTable)
                                If Not IsNothing(DBTable) Then
                                    ' First look to see if it has been linked 
                                    ' -- if so, display its current linked object type as reported by SchemaManager
                                    Dim tdfntype As Definition.TABLETYPES = DBTable.Type
                                    Dim p2 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(DBTable.TableName, CurrentWizardDialog.CurrentDBConnection)
                                    If Not IsNothing(p2) Then
                                        tdfntype = p2.Type
                                    End If
                                    ' The join's table name is passed as the alias, and AddFields
                                    ' is asked to show aliases, so these nodes are labelled by
                                    ' table.
                                    Dim calcTable As New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, toTableName, DBTable.TableName, tdfntype)

                                    calcTable.Calculation = calculation
                                    tableCount = tableCount + Me.AddFields(tn.Nodes, calcTable, False, True, True)
                                    Exit For
                                End If
                            End If
                        End If

                        If Not IsNothing(j.FromTable) Then

                            Dim fromTableName As String = j.FromTable.TableName

                            If tn_name = fromTableName Then

                                'Use the unaliased table name to get the DBTable object so that the
                                'tableName is set properly.
                                DBTable = CType(CurrentWizardDialog.DBTables(j.FromTable.TableName), DatabaseTable)
                                If Not IsNothing(DBTable) Then

                                    Dim tdfntype As Definition.TABLETYPES = DBTable.Type
                                    Dim p2 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(DBTable.TableName, CurrentWizardDialog.CurrentDBConnection)
                                    If Not IsNothing(p2) Then
                                        tdfntype = p2.Type
                                    End If
                                    Dim calcTable As New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, fromTableName, DBTable.TableName, tdfntype)

                                    calcTable.Calculation = calculation
                                    tableCount = tableCount + Me.AddFields(tn.Nodes, calcTable, False, True, True)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
				End If
			Next
			' tableCount counts qualifying columns even when a node was skipped because it is
			' already in the list, so the heading can appear with no children.
			If tableCount > 0 Then
				Me.CalculationRoots(Me.CalculationTypeToIndex(calculation)) = tn
				parentNodes.Add(tn)
			End If
		End Sub

		''' <summary>
		''' Populates the selected tables tree view. It populates the tree view with the values in SchemaDBTables. 
		''' Also lbRight should have been cleared before this call so that when a table is expanded the items in lbRight are not added.
		''' </summary>
		''' <remarks></remarks>
		Protected Sub PopulateSelectedTablesTree()
			' Clears both the tree and the list, then fills the tree. A data source gets a base
			' table's fields plus, unless it is a filter, the Count of Records node and the Sum,
			' Average, Minimum and Maximum groups. Other wizards get every distinct table and
			' alias from DBTables and AdditionalDBTables.
			Me.tvLeft.SuspendLayout()
			Me.tvLeft.Nodes.Clear()
			Me.lbRight.Items.Clear()
			Dim de As DictionaryEntry

			Dim wz As QueryWizard = Nothing
			If Me.CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.QueryWizard Then
				'CustomQueryWizard has no Join Step
				wz = CType(Me.CurrentWizardDialog.CurrentWizard, QueryWizard)
			End If

			If Me.CurrentWizardDialog.IsDataSource Then
				Dim tableName As String = ""
				If Not IsNothing(wz) Then
					' Base table: the query wizard's first to table, or else the first entry found
					' in DBTables.
					If Not IsNothing(wz.ToTable()) AndAlso wz.ToTable().Count > 0 Then
						tableName = wz.ToTable()(0)
					Else
						For Each d As DictionaryEntry In Me.CurrentWizardDialog.DBTables
							Dim t As DatabaseTable = CType(d.Value, DatabaseTable)
							tableName = t.TableName
							Exit For
						Next
					End If
				Else
					For Each d As DictionaryEntry In Me.CurrentWizardDialog.DBTables
						Dim t As DatabaseTable = CType(d.Value, DatabaseTable)
						tableName = t.TableName
						Exit For
					Next
				End If

				Dim tablename_array As String = tableName
				' For query wizards, the fields listed come from the from table, not the table
				' chosen above.
				If Not IsNothing(wz) Then tablename_array = wz.FromTable()

				Dim tdef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tablename_array, CurrentWizardDialog.CurrentDBConnection)

				' getDBTableFromTableName
				Dim DBTable As DatabaseTable = CType(Me.CurrentWizardDialog.DBTables(tablename_array), DatabaseTable)
				' If the from table is not a key in DBTables, a copy of the first DBTables entry
				' supplies server and type information.
				If IsNothing(DBTable) Then
					If CurrentWizardDialog.DBTables.Keys.Count > 0 Then
						Dim copy_tbl As DatabaseTable = CType(CurrentWizardDialog.DBTables.Item(CurrentWizardDialog.DBTables.Keys(0)), DatabaseTable)
						DBTable = New DatabaseTable(copy_tbl.DatabaseServer, copy_tbl.DatabaseServerDisplayName, copy_tbl.DatabaseName, copy_tbl.TableAlias, copy_tbl.TableName, copy_tbl.Type)
					End If
				End If
				Me.AddFields(Me.tvLeft.Nodes, DBTable, True, False, False)

				Dim tdfntype As Definition.TABLETYPES = DBTable.Type
				Dim p As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tableName, CurrentWizardDialog.CurrentDBConnection)
				If Not IsNothing(p) Then
					tdfntype = p.Type
				End If

				' Uses the base table name as both name and alias for the count node.
				Dim copyDBTable As New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, tableName, tableName, tdfntype)

				If Not Me.IsFilter Then
					'add a node for count of records
					Dim tn As New TreeNode("Count of Records")
					copyDBTable.Calculation = SQLOperationType.CountOf
					copyDBTable.FieldAlias = ""
					tn.Tag = copyDBTable
					Me.tvLeft.Nodes.Add(tn)
					' The count slot points at the leaf itself, so FindNodeToSelect and removals
					' treat it as the count's node.
					Me.CalculationRoots(Me.CalculationTypeToIndex(SQLOperationType.CountOf)) = tn

					'add a node for each calculation
					'NOTE that caller determines the order when rendering the node on tree!!
					Me.AddCalculatedFields(Me.tvLeft.Nodes, SQLOperationType.Sum, "", True)
					Me.AddCalculatedFields(Me.tvLeft.Nodes, SQLOperationType.Average, "", False)
					Me.AddCalculatedFields(Me.tvLeft.Nodes, SQLOperationType.Minimum, "", False)
					Me.AddCalculatedFields(Me.tvLeft.Nodes, SQLOperationType.Maximum, "", False)
				End If
			Else
				Dim tableNames As New ArrayList
				For Each d As DictionaryEntry In Me.CurrentWizardDialog.DBTables
					Dim t As DatabaseTable = CType(d.Value, DatabaseTable)
					Dim tn As String = t.TableName
					Dim tdef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tn, CurrentWizardDialog.CurrentDBConnection)

					' The name and alias are joined with a separator into one key, so the same
					' table under two aliases, e.g. "Orders<><><>o1" and "Orders<><><>o2", gets
					' two sets of nodes, while repeats are skipped.
					If tableNames.IndexOf(tn + "<><><>" + t.TableAlias) < 0 Then
						tableNames.Add(tn + "<><><>" + t.TableAlias)
						Me.AddFields(Me.tvLeft.Nodes, t, False, False, True)
					End If
				Next

				For Each d As DictionaryEntry In Me.CurrentWizardDialog.AdditionalDBTables
					Dim t As DatabaseTable = CType(d.Value, DatabaseTable)
					Dim tn As String = t.TableName
					Dim tdef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tn, CurrentWizardDialog.CurrentDBConnection)

					If tableNames.IndexOf(tn + "<><><>" + t.TableAlias) < 0 Then
						tableNames.Add(tn + "<><><>" + t.TableAlias)
						Me.AddFields(Me.tvLeft.Nodes, t, False, False, True)
					End If
				Next
			End If 'iF Filter

			'collapse the groups
			Me.tvLeft.CollapseAll()

			Me.tvLeft.ResumeLayout()
		End Sub

		''' <summary>
		''' Adds one tree node per column of the table, optionally numeric columns only. Each node
		''' is tagged with a DatabaseTable copy carrying server, table, alias, field name and
		''' calculation. Returns how many columns qualified, which can be more than the nodes added.
		''' </summary>
		Private Function AddFields(ByVal parentNodes As TreeNodeCollection, ByVal DBTable As DatabaseTable, _
								   ByVal selectNode As Boolean, ByVal NumericFieldsOnly As Boolean, ByVal showAlias As Boolean) As Integer
            Dim numFields As Integer = 0
			Dim nodeSelected As Boolean = False

			Dim cn As String = DBTable.TableName

			' In the custom query wizard the table definition is found through a column definition
			' with the same alias, using its class name if set or else its table's name. With no
			' such definition, the alias itself is used.
			If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
				cn = DBTable.TableAlias

				Dim cd As AliasColumnDefinition
				For Each cd In PageBuilderWizardDialog.Instance.ColumnDefs
					If cd.TableAliasName = DBTable.TableAlias Then
						cn = cd.TableClassName

						If cn <> "" Then
							Exit For
						End If

						cn = cd.TableDef.TableName
						Exit For
					End If
				Next
			End If

			Dim tableDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(cn, PageBuilderWizardDialog.Instance.CurrentDBConnection)

			If IsNothing(tableDef) Then
				Return 0
			End If

            ' For single-field selection, columns that cannot be filtered are left out.
            Dim oneFieldSelectionOnly As Boolean = Me.IsSingleFieldSelection()

			For Each colDefinition As SchemaManagement.ColumnDefinition In tableDef.GetColumns()
				Dim numeric As Boolean = colDefinition.IsDatabaseTypeNumeric

				If NumericFieldsOnly AndAlso Not numeric Then
					Continue For
				End If

                If oneFieldSelectionOnly AndAlso Not AppWizardUtils.isFilterable(colDefinition.Type) Then
                    Continue For
                End If

				Dim dbt As DatabaseTable
				' Virtual tables keep each column's own table and alias. The field name is the
				' display name for unaliased columns and the unique name otherwise.
				If DBTable.Type = Definition.TABLETYPES.VIRTUAL Then
					If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
						dbt = New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, DBTable.TableAlias, DBTable.TableName, DBTable.Type)
					Else
						dbt = New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, colDefinition.TableAliasName, colDefinition.TableDef.TableName, DBTable.Type)
					End If

					If colDefinition.TableAliasName = "" Then
						dbt.FieldName = colDefinition.DisplayName
					Else
						dbt.FieldName = colDefinition.UniqueName
					End If
				Else
					If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
						dbt = New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, DBTable.TableAlias, PageBuilderWizardDialog.Instance.QueryName, DBTable.Type)
						dbt.FieldName = colDefinition.DisplayName
					Else
						dbt = New DatabaseTable(DBTable.DatabaseServer, DBTable.DatabaseServerDisplayName, DBTable.DatabaseName, DBTable.TableAlias, DBTable.TableName, DBTable.Type)
						dbt.FieldName = colDefinition.UniqueName
					End If
				End If

				dbt.FieldAlias = ""
				dbt.Calculation = DBTable.Calculation

				' Counted before the duplicate check below, so columns already in the list still
				' add to the result.
				numFields = numFields + 1

				Dim nodeText As String = ""

				' Node text is "alias.column" for aliased custom-query and virtual columns.
				' Otherwise it is the schema and table display text, or the alias display text
				' when a different alias is used, followed by the column name.
				If (CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard AndAlso dbt.TableAlias <> "") OrElse _
				   tableDef.Type = Definition.TABLETYPES.VIRTUAL Then
					If DBTable.TableAlias = DBTable.TableName Then
						nodeText = dbt.TableAlias & "." & colDefinition.DisplayName
					ElseIf CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
						If colDefinition.TableAliasName = "" Then
							nodeText = DBTable.TableAlias & "." & colDefinition.DisplayName
						Else
							nodeText = colDefinition.TableAliasName & "." & colDefinition.DisplayName
						End If
					ElseIf dbt.TableAlias = "" Then
						'handling self-join virtual/composite tables
						nodeText = DBTable.TableName & "." & dbt.FieldName
					Else
						nodeText = DBTable.TableName & "." & dbt.FieldName
					End If
				Else
					Dim schemaAndTableDisplayText As String = TableNamingManager.GetSchemaAndTableDisplayText(DBTable.TableName, True)
					' An alias equal to the definition's own alias counts as no alias: the text
					' uses the table and the tag's alias is cleared.
					If tableDef.TableAliasName = DBTable.TableAlias Then
						nodeText = schemaAndTableDisplayText & "." & colDefinition.DisplayName
						dbt.TableAlias = ""
					ElseIf DBTable.TableAlias = "" Then
						nodeText = schemaAndTableDisplayText & "." & colDefinition.DisplayName
					Else
						Dim dbTableNamingAlias As String = TableNamingManager.GetSchemaAndTableDisplayText(DBTable.TableAlias, True)
						nodeText = dbTableNamingAlias & "." & colDefinition.DisplayName
					End If
				End If

				If CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
					' Outside the custom query wizard, an alias equal to the definition's alias or
					' to the table name is dropped from non-virtual tags, so those identifiers
					' look unaliased.
					If (tableDef.TableAliasName = DBTable.TableAlias) OrElse (DBTable.TableAlias = DBTable.TableName) Then
						If (DBTable.Type <> Definition.TABLETYPES.VIRTUAL) Then
							'handling self-join virtual/composite tables
							dbt.TableAlias = ""
						End If
					End If
				End If

				' FindStringExact ignores case, so a field already listed under the same text is
				' not offered again; a multi-selection tree skips this check.
				If Me.tvLeft.MultiSelection OrElse (-1 = Me.lbRight.FindStringExact(nodeText)) Then
					'don't add item if we already have it displayed
					Dim tn As New TreeNode(nodeText)
					DBTable.FieldAlias = ""
					tn.Tag = dbt
					parentNodes.Add(tn)
					' Only the first node added is selected, so the tree opens with one field
					' ready for Add.
					If selectNode AndAlso Not nodeSelected Then
						nodeSelected = True
						Me.tvLeft.SelectedNode = tn
					End If
				End If
			Next
			Return (numFields)
		End Function

		''' <summary>
		''' Rebuilds a tree node from a list item's identifier, for returning a removed field to the
		''' tree. It is inserted at positionToInsert, or else before the first node with greater
		''' text, or before the count node for plain fields. Returns Nothing when the table cannot
		''' be resolved.
		''' </summary>
		Private Function InsertNodeAlphabetically(ByVal parentNodeList As TreeNodeCollection, ByVal selectedItem As ListItem, Optional ByVal positionToInsert As Integer = -1) As TreeNode
			Dim fieldIdentifier As String = selectedItem.Value

			Dim dbServer As String = ""
			Dim fieldAlias As String = ""
            Dim calculationType As SQLOperationType = SQLOperationType.None
			Dim tableName As String = ""
			Dim tableAlias As String = ""
			Dim fieldName As String = ""
			ParseFieldIdentifier(fieldIdentifier, dbServer, tableName, tableAlias, fieldName, fieldAlias, calculationType)

			Dim tdef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
			' If the table name is not found, the alias is tried as a table name.
			If IsNothing(tdef) Then
				tableName = tableAlias
				tdef = GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
			End If

			Dim tNode As TreeNode
			If calculationType = SQLOperationType.CountOf Then
				tNode = New TreeNode("Count of Records")
			ElseIf calculationType = SQLOperationType.None Then
				' A plain field reuses the list item's text as the node text.
				tNode = New TreeNode(selectedItem.Text)
			Else

				Dim tdef2 As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
				Dim schemaAndTableDisplayText As String = TableNamingManager.GetSchemaAndTableDisplayText(tableName, False)
				' Calculated fields are labelled by table display text, unless a real alias is set
				' on a non-virtual table or the alias is wanted in a custom query.
				If tableAlias = "" OrElse (Not IsNothing(tdef2) AndAlso tdef2.TableAliasName = tableAlias) Then
					tNode = New TreeNode(schemaAndTableDisplayText & "." & fieldName)
				ElseIf tdef.Type = Definition.TABLETYPES.VIRTUAL Then
					If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
						tNode = New TreeNode(tableAlias & "." & fieldName)
					Else
						tNode = New TreeNode(schemaAndTableDisplayText & "." & fieldName)
					End If
				Else
					tNode = New TreeNode(tableAlias & "." & fieldName)
				End If
			End If

			Dim dbt As DatabaseTable = Nothing
			dbt = CType(CurrentWizardDialog.DBTables(tableName), DatabaseTable)
			' When the table is not in DBTables, a DatabaseTable is built from the current
			' connection and the definition's type.
			If IsNothing(dbt) Then
				Dim tableDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(tableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
				If Not IsNothing(tableDef) Then
					dbt = New DatabaseTable(CurrentWizardDialog.CurrentDBConnection.DatabaseServer, CurrentWizardDialog.CurrentDBConnection.DatabaseServerDisplayName, CurrentWizardDialog.CurrentDBConnection.DatabaseName, tableAlias, tableName, tableDef.Type)
				Else
					Return Nothing
				End If
			End If

			Dim dbt2 As New DatabaseTable(dbt.DatabaseServer, dbt.DatabaseServerDisplayName, dbt.DatabaseName, dbt.TableAlias, dbt.TableName, dbt.Type)
			dbt2.Calculation = calculationType
			dbt2.FieldAlias = fieldAlias
			dbt2.FieldName = fieldName
			' The tag keeps the alias for virtual or unknown tables and drops it when it equals
			' the definition's own alias, matching how AddFields tags nodes.
			If IsNothing(tdef) OrElse tdef.Type = Definition.TABLETYPES.VIRTUAL Then
				dbt2.TableAlias = tableAlias
			Else
				If tdef.TableAliasName = dbt2.TableAlias Then
					dbt2.TableAlias = ""
				End If
			End If

			tNode.Tag = dbt2

			If positionToInsert = -1 Then
				For Each tn As TreeNode In parentNodeList
					Dim prevDbTable As DatabaseTable = CType(tn.Tag, DatabaseTable)
					' Culture-sensitive comparison finds the first node that sorts after the new
					' one. A plain field also stops before the count node, keeping it below the
					' fields.
					If String.Compare(tn.Text, tNode.Text) > 0 OrElse (calculationType = SQLOperationType.None AndAlso prevDbTable.Calculation = SQLOperationType.CountOf) Then
						parentNodeList.Insert(tn.Index, tNode)
						Return (tNode)
					End If
				Next
			Else
				parentNodeList.Insert(positionToInsert, tNode)
				Return tNode
			End If

			parentNodeList.Add(tNode)
			Return (tNode)
		End Function

		''' <summary>
		''' Only calculated items in a data source have a parent: their calculation's node in
		''' CalculationRoots. Everything else returns Nothing and goes back to the tree's top level.
		''' </summary>
		Private Function FindParentNode(ByVal item As ListItem) As TreeNode
			Dim displayName As String = ""
			Dim fieldAlias As String = ""
			Dim calculationType As SQLOperationType = SQLOperationType.None
			Dim tableName As String = ""
			Dim tableAlias As String = ""
			Dim fieldName As String = ""
			ParseFieldIdentifier(item.Value, tableName, tableAlias, fieldName, displayName, fieldAlias, calculationType)

			Dim nodeCollection As TreeNodeCollection = Me.tvLeft.Nodes
			If Me.CurrentWizardDialog.IsDataSource AndAlso calculationType <> SQLOperationType.None Then
				Return (Me.CalculationRoots(Me.CalculationTypeToIndex(calculationType)))
			End If

			Return (Nothing)
		End Function

		Private Function GetFieldNameOnly(ByVal item As ListItem) As String
			Dim dbServer As String = ""
			Dim fieldAlias As String = ""
			Dim calculationType As SQLOperationType = SQLOperationType.None
			Dim tableName As String = ""
			Dim tableAlias As String = ""
			Dim fieldName As String = ""
			ParseFieldIdentifier(item.Value, dbServer, tableName, tableAlias, fieldName, fieldAlias, calculationType)
			Return (fieldName)
		End Function

#End Region 'end of PopulateComputedFieldsTree and AddField Methods

		''' <summary>
		''' Makes ColumnDefs follow the list order before the key checks, because
		''' EnsureNecessaryPKsAndFKsAreIncluded reads ColumnDefs.
		''' </summary>
		Friend Sub OnValidateStepForField(ByVal e As CancelEventArgs)
			'add your code that does for validation here
			'set e.Cancel = True if validation fails

			Me.ReorderGlobalFieldList()

			'Ensure necessary dependencies are taken care of. Rules: 
			'Set Fields (add and remove buttons): Ensure pks on the right 
			'Since a primary key field is a required but not selected by end-user field, it has to be added by the system
			Me.EnsureNecessaryPKsAndFKsAreIncluded()

		End Sub


		''' <summary>
		''' A name is taken if any list item's alias, or its display name when it has no alias,
		''' equals it exactly (case-sensitive).
		''' </summary>
		Private Function IsAliasNameUnique(ByVal aliasName As String) As Boolean
			Dim displayName As String = ""
			Dim fieldIdentifier As String = ""
			Dim tableName As String = ""
			Dim fieldName As String = ""
			Dim fieldAlias As String = ""
			Dim tableAlias As String = ""
            Dim calculationType As SQLOperationType = SQLOperationType.None

			For Each li As ListItem In Me.lbRight.Items

				fieldIdentifier = li.Value
				ParseFieldIdentifier(fieldIdentifier, tableName, tableAlias, fieldName, displayName, fieldAlias, calculationType)

				Dim tempAliasName As String = fieldAlias

				If tempAliasName = "" Then
					tempAliasName = displayName
				End If

				If tempAliasName = aliasName Then
					Return (False)
				End If

			Next

			Return (True)
		End Function


		''' <summary>
		''' Builds an alias: the field name with a suffix for its calculation ("Avg", "Count",
		''' "Max", "Min", "Sum"). Plain fields get the table as a prefix when several tables are
		''' used. A counter is added until the name is unique in the list. For example, "Amount"
		''' with Sum gives "AmountSum", then "AmountSum1", then "AmountSum2".
		''' </summary>
		Private Function DefaultFieldAlias(ByVal calculation As SQLOperationType, ByVal tableName As String, ByVal fieldName As String, _
										   ByVal tableAlias As String) As String
			Dim fieldAlias As String = ""

			' For calculations, an "alias." prefix on the field name is removed first, so
			' "o.Amount" becomes "Amount".
			If calculation <> SQLOperationType.None AndAlso _
			   fieldName.StartsWith(tableAlias & ".") Then
				fieldName = fieldName.Substring((tableAlias & ".").Length)
			End If

			If fieldName <> "" Then
				fieldName = BaseClasses.Data.BaseColumn.GetVbName(fieldName)
			End If

			If tableName <> "" Then
				tableName = BaseClasses.Data.BaseColumn.GetVbName(tableName)
			End If

            Dim count As Integer = 0
            Do
                Select Case calculation
                    Case SQLOperationType.Average
                        fieldAlias = fieldName & "Avg"
                    Case SQLOperationType.CountOf
                        ' A count is named after its table, e.g. "OrdersCount".
                        fieldAlias = tableName & "Count"
                    Case SQLOperationType.Maximum
                        fieldAlias = fieldName & "Max"
                    Case SQLOperationType.Minimum
                        fieldAlias = fieldName & "Min"
                    Case SQLOperationType.None
                        fieldAlias = fieldName
                    Case SQLOperationType.Sum
                        fieldAlias = fieldName & "Sum"
                End Select

                If calculation = SQLOperationType.None AndAlso _
                   tableName <> "" AndAlso _
                   CurrentWizardDialog.MultipleTablesUsed() Then

                    ' For example, "Orders.Amount" for a plain field when several tables are used.
                    fieldAlias = tableName & "." & fieldAlias
                End If

				' The candidate is rebuilt on each try, so the counter replaces the previous one
				' rather than stacking ("AmountSum2", not "AmountSum12").
				If count > 0 Then
					fieldAlias = fieldAlias + count.ToString()
				End If

                If IsAliasNameUnique(fieldAlias) Then
                    Exit Do
                End If
                count = count + 1
            Loop Until count > 10000

            Return (fieldAlias)
		End Function

		''' <summary>
		''' Builds a list item's text. Calculations read e.g. "Sum of Orders.Amount (AmountSum)",
		''' counts read "Count of Records of Orders (OrdersCount)", and plain fields are just
		''' fieldText. A missing alias is filled with a default that depends on what is in the list
		''' at that moment.
		''' </summary>
		Private Function CalculationLabel(ByVal calculation As SQLOperationType, ByVal tableName As String, ByVal fieldName As String, ByVal fieldText As String, ByVal fieldAlias As String, ByVal type As Integer, ByVal tableAlias As String) As String
			If fieldAlias = "" Then
				If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
					fieldAlias = Me.DefaultFieldAlias(calculation, "", fieldName, tableAlias)
				ElseIf calculation = SQLOperationType.CountOf Then
					fieldAlias = Me.DefaultFieldAlias(calculation, tableName, "", tableAlias)
				Else
					' With several tables, the table name goes into the default alias unless the
					' field is already qualified by it.
					If CurrentWizardDialog.MultipleTablesUsed() AndAlso Not fieldName.StartsWith(tableName & ".") Then
						fieldAlias = Me.DefaultFieldAlias(calculation, tableName, fieldName, tableAlias)
					Else
						fieldAlias = Me.DefaultFieldAlias(calculation, "", fieldName, tableAlias)
					End If
				End If
			End If

			Dim labelAlias As String = " (" & fieldAlias & ")"
			If calculation = SQLOperationType.None Then
				If fieldName = fieldAlias OrElse _
				   (tableName.Replace(" ", "_") & "." & fieldName.Replace(" ", "_")) = fieldAlias OrElse _
				   fieldName.Replace(" ", "_").Replace(".", "_") = fieldAlias Then
					labelAlias = ""
				End If
			End If
			Select Case calculation
				Case SQLOperationType.Average
					Return ("Average of " & fieldText & labelAlias)
				Case SQLOperationType.CountOf
					' Table names that are unique names are shown with their schema and table
					' display text.
					If TableNamingManager.IsTableUniqueName(tableName) Then
						tableName = TableNamingManager.GetSchemaAndTableDisplayText(tableName, True)
					End If

					Return ("Count of Records of " & tableName & labelAlias)
				Case SQLOperationType.Maximum
					Return ("Maximum of " & fieldText & labelAlias)
				Case SQLOperationType.Minimum
					Return ("Minimum of " & fieldText & labelAlias)
				Case SQLOperationType.None
					Return (fieldText)
				Case SQLOperationType.Sum
					Return ("Sum of " & fieldText & labelAlias)
			End Select

			Return ("")
		End Function

		''' <summary>
		''' When a developer tries to add a field already in the right list, we should not allow them to.
		''' </summary>
		''' <remarks>
		''' For Display/Edit/New/Child wizard, there are two ways to run into the same problem.
		''' 1) Pick the field again
		''' 2) Pick the table again
		''' </remarks>
		Protected Sub btnAdd_ClickForField(ByVal sender As Object, ByVal e As System.EventArgs)
			' Adds the selected tree nodes to the list in two phases. First each node is checked
			' and a column definition is inserted at the target position. Then list items are
			' created and the nodes are removed. The Finally block rebuilds dividers and buttons
			' and restores layout and cursor, even on the early Exit Sub paths.
			Dim prev As Cursor = CType(Me.CurrentWizard, Control).Cursor
			Try
				CType(Me.CurrentWizard, Control).Cursor = Cursors.WaitCursor
				Me.tvLeft.SuspendLayout()

				Me.lbRight.SuspendLayout()
				'if a grouping row is present, remove it since the listbox moves can change this rows location
				Me.RemoveDividers()
				Dim clearAndAdd As Boolean = True
				Dim aryRemoveNodes As New ArrayList(20)
				Dim addedColumnDefs As New ArrayList
				' New items go after the selected list item; -1 means append at the end.
				Dim selectedIndex As Integer = Me.lbRight.SelectedIndex
				Dim insertIndex As Integer = selectedIndex
				Dim tn As TreeNode = Nothing
				Dim selectedNodes As ArrayList = Nothing

				If Me.tvLeft.Nodes.Count = 0 Then
					Exit Sub
				End If

				' A multi-selection tree uses all selected nodes (none selected ends the call); a
				' single-selection tree uses SelectedNode, which may be Nothing and is filtered
				' out in the loop.
				If Me.tvLeft.MultiSelection Then
					' run through the selected nodes and remove each node from the tree
					If Not IsNothing(Me.tvLeft.SelectedNode) Then
						selectedNodes = Me.tvLeft.SelectedNodes
					Else
						Exit Sub
					End If
				Else
					selectedNodes = New ArrayList
					selectedNodes.Add(Me.tvLeft.SelectedNode)
				End If

				If IsNothing(selectedNodes) OrElse selectedNodes.Count = 0 Then
					Exit Sub	'there are no selected items
				End If
				For Each tn In selectedNodes
					If Not IsNothing(tn) AndAlso Not IsNothing(tn.Tag) Then
						Dim dbt As DatabaseTable = CType(tn.Tag, DatabaseTable)
						Dim ptn As DatabaseTable = dbt
						If Not IsNothing(tn.Parent) Then
							ptn = CType(tn.Parent.Tag, DatabaseTable)
						End If
						' Every calculation already in the list must be on the same table as the
						' new one; a calculation on another table rejects the whole add.
						If dbt.Calculation <> SQLOperationType.None Then
							'ensure tablename are the same
							'multiple tables are not supported for calculations in a Data Source
							Dim field As String
							For Each li As ListItem In Me.lbRight.Items
								field = li.Value
								Dim tableAliasName As String = ""
								Dim tableName As String = ""
								Dim fieldName As String = ""
								Dim displayName As String = ""
								Dim fieldAlias As String = ""
								Dim calcType As SQLOperationType = SQLOperationType.None
								ParseFieldIdentifier(field, tableAliasName, tableName, fieldName, displayName, fieldAlias, calcType)
								If calcType <> SQLOperationType.None AndAlso _
								   tableName <> dbt.TableName Then
									WizardUtils.ShowError(Me, "Calculation Not Allowed", "Data Sources cannot perform calculations on more than one table. You have attempted to add one or more calculations for an additional table." & vbCrLf & vbCrLf & "Please select different items and try again.")
									' Definitions inserted earlier in this same click are removed,
									' so ColumnDefs never keeps fields that were not shown in the
									' list.
									Me.RemoveAddedColumnDefs(addedColumnDefs)
									Return
								End If
							Next

							' A count on a virtual table is refused outside the custom query
							' wizard, and the click's earlier definitions are rolled back.
							If dbt.Calculation = SQLOperationType.CountOf AndAlso _
								CurrentWizardDialog.CurrentWizardType <> PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
								Dim wz As QueryWizard = CType(CurrentWizardDialog.CurrentWizard, QueryWizard)

								Dim fromTableDef As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(dbt.TableName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
								If Not IsNothing(fromTableDef) AndAlso _
									fromTableDef.Type = Definition.TABLETYPES.VIRTUAL Then
									WizardUtils.ShowError(Me, "Calculation Not Allowed", "Custom Queries cannot perform the Count calculation. " _
															   & vbCrLf & vbCrLf & "Please select different items and try again.")
									Me.RemoveAddedColumnDefs(addedColumnDefs)
									Return
								End If
							End If
						End If

						If Not (Me.CurrentWizardDialog.IsDataSource AndAlso _
							dbt.Calculation <> SQLOperationType.CountOf AndAlso _
							IsNothing(tn.Tag)) Then

							'Only Custom Query Wizard has NO alias
							aryRemoveNodes.Add(tn)

							Dim fname As String = dbt.FieldName
							' Custom query field names may start with "Table."; the prefix is cut
							' off by length, so "Orders.Amount" with table "Orders" becomes
							' "Amount".
							If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard AndAlso _
								dbt.FieldName.Length > (dbt.TableName.Length + 1) Then
								fname = dbt.FieldName.Substring(dbt.TableName.Length + 1)
							End If

							Dim defCount As Integer = CurrentWizardDialog.ColumnDefs.Count
							Dim cdef As AliasColumnDefinition = CurrentWizardDialog.InsertColumnDef(dbt.TableName, fname, dbt.FieldAlias, insertIndex, dbt.Calculation, dbt.TableAlias)

							If Not IsNothing(cdef) Then
								' Only definitions that made ColumnDefs longer count as added, so
								' a definition that was already there is not removed on rollback.
								If CurrentWizardDialog.ColumnDefs.Count > defCount Then addedColumnDefs.Add(cdef)
								If fname <> dbt.FieldName Then
									'this change is intended to help with custom query aliasing across tables
									cdef.TableAliasName = dbt.TableAlias
								End If

								' Several nodes go in at consecutive positions after the selected
								' item.
								If insertIndex >= 0 Then
									insertIndex = insertIndex + 1
								End If
							End If
						End If
					End If
				Next

				' Reset so the list items in phase two are placed from the same starting point as
				' the definitions.
				insertIndex = selectedIndex

				' call RemoveColumnDef here and then add the node back in below
				If aryRemoveNodes.Count > 0 AndAlso Not Me.tvLeft.MultiSelection Then
					' In single-selection mode, the list items selected right now are removed
					' first and go back to the tree before the new field is added.
					Me.btnRemove_ClickForField(sender, e)
				End If

				Try
					For Each tn In aryRemoveNodes
						Dim dbt As DatabaseTable = CType(tn.Tag, DatabaseTable)

						Dim itemText As String = tn.Text
						itemText = Me.CalculationLabel(dbt.Calculation, dbt.TableName, dbt.FieldName, tn.Text, dbt.FieldAlias, CType(dbt.Type, Integer), dbt.TableAlias)

						' A calculation without an alias gets a default one on the node's tag, so
						' the identifier built next carries it.
						If dbt.Calculation <> SQLOperationType.None AndAlso dbt.FieldAlias = "" Then
							If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
								dbt.FieldAlias = Me.DefaultFieldAlias(dbt.Calculation, "", dbt.FieldName, dbt.TableAlias)
							ElseIf dbt.Calculation = SQLOperationType.CountOf Then
								dbt.FieldAlias = Me.DefaultFieldAlias(dbt.Calculation, dbt.TableName, "", dbt.TableAlias)
							Else
								dbt.FieldAlias = Me.DefaultFieldAlias(dbt.Calculation, "", dbt.FieldName, dbt.TableAlias)
							End If
						End If

						Dim identifier As String = PageBuilderBaseWizardStep.CreateFieldIdentifier(dbt, dbt.FieldName)
						Dim li As New ListItem(itemText, identifier)

						Dim tableAlias As String = dbt.TableAlias

						' An alias equal to the table name counts as no alias for the definition
						' lookup.
						If tableAlias = dbt.TableName Then
							tableAlias = ""
						End If

						Dim cdef As AliasColumnDefinition = PageBuilderWizardDialog.Instance.FindColumnDef2(dbt.TableName, tableAlias, dbt.FieldName, _
																											dbt.FieldAlias, PageBuilderWizardDialog.Instance.ColumnDefs, dbt.Calculation)

						' Moves past the selected item; e.g. selected index 2 puts the new item at
						' 3, before the block clamp.
						If insertIndex >= 0 Then
							insertIndex = insertIndex + 1
						End If

						' adjust the position to insert the item in the listbox if pageparts are present
						Me.AdjustListItemIndex(identifier, insertIndex, True)

						If insertIndex = -1 OrElse insertIndex >= Me.lbRight.Items.Count Then
							Me.lbRight.Items.Add(li)
						Else
							Me.lbRight.Items.Insert(insertIndex, li)
						End If

						' If no definition matches the identifier, one is built from the table's
						' column and appended to ColumnDefs. In the custom query wizard, the table
						' is resolved through another definition with the same alias.
						If IsNothing(cdef) Then

							' we need to add the same table name used
							Dim newTableAlias As String = tableAlias
							' get the correct table class name with tableAliasName
							If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
								For Each col As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
									If col.TableAliasName = tableAlias Then
										newTableAlias = col.TableClassName
										If newTableAlias <> "" Then
											Exit For
										Else
											newTableAlias = col.TableDef.TableName
											Exit For
										End If
									End If
								Next
							End If
							Dim p As SchemaManagement.XmlTableDefinition = GetLinkedOrUnlinkedTableDef(newTableAlias, PageBuilderWizardDialog.Instance.CurrentDBConnection)

							If Not p Is Nothing Then
								Dim cDef_add_missing_column As SchemaManagement.ColumnDefinition = p.GetColumnByAnyName(dbt.FieldName)

								If Not IsNothing(cDef_add_missing_column) Then
									cdef = New AliasColumnDefinition(cDef_add_missing_column)
									cdef.TableAliasName = tableAlias
									PageBuilderWizardDialog.Instance.ColumnDefs.Add(cdef)
								End If
							End If
						End If

						Me.lbRight.ClearSelected()
						' Selects the first item with this text; the search ignores case.
						Me.lbRight.SetSelected(Me.lbRight.FindStringExact(li.Text), True)

						'enable the finish button when fields are added
						Me.CurrentWizard.FinishEnabled = True
						Me.CurrentWizard.BackEnabled = True

						' Next is enabled only outside configuration wizards and only when this
						' step has a following step.
						If NextStep <> "" AndAlso Not TypeOf Me.CurrentWizard Is ConfigureWizard Then
							Me.CurrentWizard.NextEnabled = True
						End If
						Me.EnableOptionalBreadcrumbs(True)

						'If no field is selected in lbxSelectedFields then disable Move Down/Move Up buttons
						Me.EnableOrDisableMoveButtons()

						' remove the node only when it is successfully added to the listbox
						Dim selectnode As TreeNode = Nothing
						' The neighbour is picked before removal so the tree selection moves to
						' the next node (or the previous one at the end).
						If Not IsNothing(tn.NextNode) Then
							selectnode = tn.NextNode
						ElseIf Not IsNothing(tn.PrevNode) Then
							selectnode = tn.PrevNode
						End If

						Me.tvLeft.Nodes.Remove(tn)

						If Not IsNothing(selectnode) Then
							Me.tvLeft.SelectedNode = selectnode
						End If

					Next
				Catch ex As Exception
					' A failure stops the remaining nodes and shows one general error; items
					' already added stay in the list.
					WizardUtils.ShowError(Me, "Field Error", "Unable to add the field. Please try again.")
				End Try

				Me.tvLeft.Focus()
			Catch ex As Exception
			Finally
				'If no field is selected in lbxSelectedFields then disable Move Down/Move Up buttons
				Me.EnableOrDisableMoveButtons()
                Me.RelocateDividers()

				Me.tvLeft.ResumeLayout()
				Me.lbRight.ResumeLayout()

				CType(Me.CurrentWizard, Control).Cursor = prev
			End Try
		End Sub

		''' <summary>
		''' Moves the selected list items back into the tree and removes their column definitions.
		''' The selection is then put back at the same index. When the list becomes empty, Finish
		''' and Next are disabled. The Finally block repeats the empty-list handling and rebuilds
		''' the dividers.
		''' </summary>
		Private Sub btnRemove_ClickForField(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim prev As Cursor = CType(Me.CurrentWizard, Control).Cursor
			Try
				CType(Me.CurrentWizard, Control).Cursor = Cursors.WaitCursor
				Me.lbRight.SuspendLayout()
				Me.tvLeft.SuspendLayout()

				' Dividers come out first so the selected index and the later selection restore
				' count fields only.
				Me.RemoveDividers()

				Dim selectedIndex As Integer = Me.lbRight.SelectedIndex
				If Me.lbRight.SelectedItems.Count = 0 Then
					'If no field is selected in lbxSelectedFields then disable Move Down/Move Up buttons
					Me.EnableOrDisableMoveButtons()
					Return
				End If

				' The selection is copied first because removing items changes SelectedItems while
				' it is being enumerated.
				Dim alSelectedItems As New ArrayList(20)
				For Each selectedItem As ListItem In Me.lbRight.SelectedItems
					alSelectedItems.Add(selectedItem)
				Next

				For Each selectedItem As ListItem In alSelectedItems
					' index stays -1, so every item clears the tree selection and its node is
					' placed by text.
					Dim index As Integer = -1
					Dim parentNode As TreeNode = Me.FindParentNode(selectedItem)
					Dim displayName As String = ""
					Dim fieldAlias As String = ""
					Dim calculationType As SQLOperationType
					Dim tableName As String = ""
					Dim tableAlias As String = ""
					Dim fieldName As String = ""
					ParseFieldIdentifier(selectedItem.Value, tableName, tableAlias, fieldName, displayName, fieldAlias, calculationType)
					Me.lbRight.Items.Remove(selectedItem)
					If index = -1 Then
						Me.tvLeft.SelectedNodes.Clear()
					End If

					If calculationType = SQLOperationType.CountOf Then
						Dim tn As TreeNode

						' The count node goes back at the Sum group's index, just before it, as
						' PopulateSelectedTablesTree orders them. Without a Sum group it is
						' appended.
						Dim sumNodeIndex As Integer = Me.tvLeft.Nodes.IndexOf(Me.CalculationRoots(Me.CalculationTypeToIndex(SQLOperationType.Sum)))
						If sumNodeIndex < 0 Then			'no sum node present
							If (Me.tvLeft.Nodes.Count = 0) Then
								sumNodeIndex = 0
							Else
								sumNodeIndex = Me.tvLeft.Nodes.Count
							End If
						End If
						tn = Me.InsertNodeAlphabetically(Me.tvLeft.Nodes, selectedItem, sumNodeIndex)
						Me.tvLeft.SelectedNode = tn
					Else

						Dim nc As TreeNodeCollection = Me.tvLeft.Nodes
						If Not IsNothing(parentNode) Then
							nc = parentNode.Nodes
						End If
						' Calculations return under their calculation's group node; plain fields
						' return to the top level.
						Dim tn As TreeNode = Me.InsertNodeAlphabetically(nc, selectedItem, index)
						Me.tvLeft.SelectedNode = tn
					End If

					'Begin Column Functionality
					Me.CurrentWizardDialog.RemoveColumnDef(selectedItem.Value)
					'End Begin Column Functionality
					If Me.lbRight.Items.Count < 1 Then
						'disable Move Up/Down buttons
						Me.EnableOrDisableMoveButtons()
						Me.CurrentWizard.FinishEnabled = False
						Me.CurrentWizard.EnableBreadCrumb(Me.PreviousStep, True)

						If Not TypeOf Me.CurrentWizard Is ConfigureWizard Then
							Me.CurrentWizard.NextEnabled = False
						End If

                        Me.EnableOptionalBreadcrumbs(False)
					End If

				Next

				' Guarded so setting the index does not run the divider-skipping handler while the
				' dividers are out.
				insideSelectChanged = True
				' Same rule as the Delete key: keep the old index, or step back one when the last
				' item was removed.
				If Me.lbRight.Items.Count > selectedIndex Then
					Me.lbRight.SelectedIndices.Clear()
					Me.lbRight.SelectedIndex = selectedIndex
				ElseIf Me.lbRight.Items.Count = selectedIndex Then
					Me.lbRight.SelectedIndices.Clear()
					Me.lbRight.SelectedIndex = selectedIndex - 1
				End If
				insideSelectChanged = False

				If Me.lbRight.Items.Count > 0 Then
					Me.lbRight.Focus()
				Else
					Me.tvLeft.Focus()
				End If

			Catch ex As Exception
			Finally
                'if a grouping row is present, remove it since the listbox moves can change this rows location
                Me.RelocateDividers()
				'If no field is selected in lbxSelectedFields then disable Move Down/Move Up buttons
				Me.EnableOrDisableMoveButtons()

				' Repeated in Finally so an empty list also disables Finish and Next when the loop
				' above failed partway.
				If Me.lbRight.Items.Count < 1 Then
					'disable Move Up/Down buttons
					Me.EnableOrDisableMoveButtons()
					Me.CurrentWizard.FinishEnabled = False
					Me.CurrentWizard.EnableBreadCrumb(Me.PreviousStep, True)

					If Not TypeOf Me.CurrentWizard Is ConfigureWizard Then
						Me.CurrentWizard.NextEnabled = False
					End If

					Me.EnableOptionalBreadcrumbs(False)
				End If

				Me.tvLeft.ResumeLayout()
				Me.lbRight.ResumeLayout()

				CType(Me.CurrentWizard, Control).Cursor = prev
			End Try
		End Sub


		''' <summary>
		''' Returns True if the style puts the fields in columns, not tables.
		''' False if it renders the fields as a side-by-side uneditable table.
		''' </summary>
		Private Function DoFieldLabelsGoInRepeater(ByVal panelStyle As String) As Boolean
			' A non-empty style is passed on as it is; the empty literal used for
			' non-configuration wizards is replaced with a fixed style name.
			If panelStyle IsNot "" Then
				Return SharedUtils.DoFieldLabelsGoInRepeater(panelStyle)
			Else
				Return SharedUtils.DoFieldLabelsGoInRepeater("ShowManyToMany_Child")
			End If

		End Function

		''' <summary>
		''' Rebuilds ColumnDefs from the list. In configuration wizards it works row by row across
		''' the columns, with wide fields added on the last pass and image-column fields appended at
		''' the end. Items with no matching definition are dropped. Any exception is caught before
		''' ColumnDefs is assigned, so it stays unchanged.
		''' </summary>
		Protected Sub ReorderGlobalFieldList()
			Try
				If Me.lbRight.Items.Count > 0 Then
					Dim colSelected As New ArrayList
					Dim order As Integer = 1
					Dim col_cnt As Integer = 1

					Dim c As AliasColumnDefinition
					Dim cwizard As ConfigureWizard = Nothing

					Dim imageColsStartIndex As Integer = 0
					Dim columnedImageStyleFields As New ArrayList
					Dim imgedStyleImageFieldCnt As Integer = 0
					Dim li As ListItem
					Dim ParentField As New ArrayList
					Dim isTableRepeater As Boolean = Not Me.IsEditable() AndAlso _
						PanelTemplateManager.IsTablePanel(Me.CurrentWizard.CurrentPanelType) AndAlso _
						SharedUtils.DoFieldLabelsGoInRepeater()
					If TypeOf Me.CurrentWizard Is ConfigureWizard Then
						cwizard = CType(Me.CurrentWizard, ConfigureWizard)
						If Not BaseClasses.Utils.StringUtils.InvariantUCase(cwizard.CurrentPanelControl.PanelType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Show Gallery")) Then
							columnedImageStyleFields = Me.ImagesForDedicatedColumnOne
						End If
						imgedStyleImageFieldCnt = columnedImageStyleFields.Count
						col_cnt = GetNumberOfColumns()

						If col_cnt = 1 Then
							order = 1
						Else
							' Number of passes. Divider items count too, so 7 items in 2 columns
							' give 4 passes, enough for the longest column.
							order = CType(Math.Ceiling(Me.lbRight.Items.Count / col_cnt), Integer)
						End If
					End If

					Dim newCol As Integer = 1
					Dim currentOrder As Integer = 0

                    ' Pass i takes the i-th field under each column divider. With D1 a b c D2 d e,
                    ' pass 1 takes a and d, pass 2 takes b and e, and pass 3 takes c, giving a d b
                    ' e c.
                    For i As Integer = 1 To order
                        newCol = 1
                        currentOrder = 0
                        For idx As Integer = 0 To Me.lbRight.Items.Count - 1
                            Dim tableName As String = ""
                            Dim tableAlias As String = ""
                            Dim fieldName As String = ""
                            Dim currentbreadcrumb As String = ""
                            Dim fieldAlias As String = Nothing

                            Dim calculation As SQLOperationType = SQLOperationType.None
                            li = CType(Me.lbRight.Items.Item(idx), ListItem)
                            Me.ParseFieldIdentifier(li.Value, currentbreadcrumb, tableName, tableAlias, fieldName, fieldAlias, calculation)
                            c = Nothing
                            If calculation = SQLOperationType.CountOf Then
                                ' Count items do not match a real column, so a synthetic Number
                                ' definition is built from the linked table's definition with
                                ' fixed values.
                                Dim tdef As SchemaManagement.XmlTableDefinition = PageBuilderWizardDialog.Instance.SchemaManager.GetCurrentlyLinkedTableDefinition(tableName)

                                c = New AliasColumnDefinition("999999", tdef)
                                c.AliasName = fieldAlias
                                c.Calculation = calculation
                                c.TableAliasName = tableAlias
                                c.Type = "Number"
                            ElseIf tableName <> "" Then
                                'If there is only one fieldDef it will always (so far) be the first one
                                Dim baseTdef As SchemaManagement.XmlTableDefinition = Nothing
                                If Not IsNothing(baseTdef) Then
                                    baseTdef = GetLinkedOrUnlinkedTableDef(CurrentWizardDialog.QueryName, PageBuilderWizardDialog.Instance.CurrentDBConnection)
                                End If

                                If (CurrentWizardDialog.MultipleTablesUsed() AndAlso Not IsNothing(baseTdef)) Then
                                    c = New AliasColumnDefinition(imageColsStartIndex.ToString, baseTdef)
                                    c.AliasName = fieldAlias
                                    c.Calculation = calculation
                                    c.TableAliasName = tableAlias
                                    c.Type = "Number"
                                    c.DisplayName = fieldName
                                    If fieldName.IndexOf(tableAlias & ".") = 0 Then
                                        c.DisplayName = fieldName.Substring((tableAlias & ".").Length)
                                    End If
                                    imageColsStartIndex = imageColsStartIndex + 1
                                ElseIf CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard AndAlso PageBuilderWizardDialog.Instance.QueryName <> "" Then
                                    ' In the custom query wizard, definitions are looked up under
                                    ' the query's name.
                                    c = PageBuilderWizardDialog.Instance.FindColumnDef2(PageBuilderWizardDialog.Instance.QueryName, tableAlias, fieldName, _
                                                                                           fieldAlias, PageBuilderWizardDialog.Instance.ColumnDefs, calculation)
                                Else
                                    c = PageBuilderWizardDialog.Instance.FindColumnDef2(tableName, tableAlias, fieldName, _
                                                                                           fieldAlias, PageBuilderWizardDialog.Instance.ColumnDefs, calculation)

                                    ' Configuration wizards try again with no table name and the
                                    ' table name as the alias.
                                    If IsNothing(c) AndAlso CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.ConfigurationWizard Then
                                        c = PageBuilderWizardDialog.Instance.FindColumnDef2("", tableName, fieldName, fieldAlias, PageBuilderWizardDialog.Instance.ColumnDefs, calculation)
                                    End If
                                End If
                            End If

                            If Not IsNothing(cwizard) Then
                                Dim currentrow As String = li.Value
                                ' Divider values mark where a column starts: -1 wide area, 0 image
                                ' column, 1 to 8 field columns. Each resets the position count
                                ' within its column.
                                If currentrow = "-1" Then
                                    newCol = -1
                                    currentOrder = 0
                                ElseIf currentrow = "0" Then
                                    newCol = 0
                                    currentOrder = 0
                                ElseIf currentrow = "1" Then
                                    newCol = 1
                                    currentOrder = 0
                                ElseIf currentrow = "2" Then
                                    newCol = 2
                                    currentOrder = 0
                                ElseIf currentrow = "3" Then
                                    newCol = 3
                                    currentOrder = 0
                                ElseIf currentrow = "4" Then
                                    newCol = 4
                                    currentOrder = 0
                                ElseIf currentrow = "5" Then
                                    newCol = 5
                                    currentOrder = 0
                                ElseIf currentrow = "6" Then
                                    newCol = 6
                                    currentOrder = 0
                                ElseIf currentrow = "7" Then
                                    newCol = 7
                                    currentOrder = 0
                                ElseIf currentrow = "8" Then
                                    newCol = 8
                                    currentOrder = 0
                                Else
                                    currentOrder = currentOrder + 1
                                End If

                                ' A single pass makes every field count as position 1, so all are
                                ' taken in list order.
                                If order = 1 Then
                                    currentOrder = 1
                                End If
                                If newCol = -1 Then
                                    ' the wide column fields are added in the last pass only
                                    If i = order Then
                                    Else
                                        Continue For
                                    End If
                                ElseIf newCol = 0 Then
                                    If columnedImageStyleFields.Count > 0 Then
                                        ' Image-column fields are held in ParentField on the final
                                        ' pass and appended after everything else.
                                        If i = order AndAlso Not IsNothing(c) Then
                                            c.AliasName = fieldAlias
                                            ParentField.Add(c)
                                            Continue For
                                        Else
                                            Continue For
                                        End If
                                    Else
                                        ' A column 0 with no image fields is taken on the first
                                        ' pass.
                                        If i = 1 Then
                                        Else
                                            Continue For
                                        End If
                                    End If
                                ElseIf Not currentOrder = i Then
                                    Continue For
                                End If
                            End If

                            If Not IsNothing(c) Then
                                c.AliasName = fieldAlias
                                colSelected.Add(c)
                            End If
                        Next
                    Next
                    For Each cdef As AliasColumnDefinition In ParentField
                        colSelected.Add(cdef)
                    Next
                    ' Replaces the dialog's definitions as a whole.
                    PageBuilderWizardDialog.Instance.ColumnDefs = colSelected
				End If

			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Passes the definition of each listed field (looked up by table and field as a plain
		''' column) to CreateFieldValueInfoFromColumnDef. An empty list uses every definition in
		''' ColumnDefs instead.
		''' </summary>
		Friend Sub UpdateFieldsInfo()
			If Me.lbRight.Items.Count > 0 Then
				Dim c As AliasColumnDefinition
				Dim li As ListItem
				For Each li In Me.lbRight.Items
					Dim dbServer As String = ""
					Dim fieldName As String = ""
					Dim fieldAlias As String = ""
					Dim tableName As String = ""
					Dim tableAlias As String = ""
					Dim calculation As SQLOperationType = SQLOperationType.None
                    Me.ParseFieldIdentifier(li.Value, dbServer, tableName, tableAlias, fieldName, fieldAlias, calculation)
					c = PageBuilderWizardDialog.Instance.FindColumnDef(tableName, fieldName, PageBuilderWizardDialog.Instance.ColumnDefs, SQLOperationType.None)
					Me.CreateFieldValueInfoFromColumnDef(c)
				Next
			Else
				For Each c As AliasColumnDefinition In PageBuilderWizardDialog.Instance.ColumnDefs
					Me.CreateFieldValueInfoFromColumnDef(c)
				Next
			End If
		End Sub

		''' <summary>
		''' Definitions that are Nothing, e.g. failed lookups from UpdateFieldsInfo, are ignored.
		''' </summary>
		Private Sub CreateFieldValueInfoFromColumnDef(ByVal cd As AliasColumnDefinition)
			If cd IsNot Nothing Then
				Dim dlg As PageBuilderWizardDialog = PageBuilderWizardDialog.Instance
			End If
		End Sub

		''' <summary>
		''' Removes each definition added during a rejected Add; ArrayList.Remove removes the first
		''' equal entry.
		''' </summary>
		Private Sub RemoveAddedColumnDefs(ByVal added As ArrayList)
			For Each cdef As AliasColumnDefinition In added
				PageBuilderWizardDialog.Instance.ColumnDefs.Remove(cdef)
			Next
		End Sub

        ''' <summary>
        ''' Refreshes the move buttons on every index change, including changes made while
        ''' insideSelectChanged is set.
        ''' </summary>
        Private Sub lbRight_AfterSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbRight.SelectedIndexChanged
            EnableOrDisableMoveButtons()
        End Sub
    End Class
End Namespace
