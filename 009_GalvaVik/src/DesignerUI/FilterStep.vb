' A wizard step that lists the fields of the target table(s) as rows of checkboxes, where the user
' picks which fields get a filter above the table, a filter in the column header, or sorting.
' Derived classes fill pnlFieldRows with FieldRow controls through PopulateFieldPanel, which
' InitializeUI calls once the three tracking hashtables exist. Each FieldRow writes its checkbox
' changes into those hashtables under a "TableName.FieldName" key, and the header "all" checkboxes
' push their state to every enabled row. The Get…List methods read the rows back as FilterObject
' lists, while FilterObjectExists and SortObjectExists match a column against the filter and sort
' lists held by PageBuilderWizardDialog.Instance.
Imports System.ComponentModel
Imports GalvaVik.Designer
Imports BaseClasses.Utils

Namespace DesignerUI

	''' <summary>
	''' Filter step shared for master and detail wizards.
	''' </summary>
	''' <remarks></remarks>
	Friend Class FilterStep
		Inherits PageBuilderBaseWizardStep

		#Region "Global Variables"
			#Region "Public Variables"
			#End Region

			#Region "Private Variables"
			#End Region
		#End Region

		#Region "Constructor"

		    ''' <summary>
		    ''' Constructor
		    ''' </summary>
		    ''' <remarks></remarks>
		    Friend Sub New()

                ' This call is required by the Windows Form Designer.
                InitializeComponent()

                ' Add any initialization after the InitializeComponent() call.
			    InitializeUI()

            End Sub

		#End Region

		#Region "Overridden methods from base class"

			''' <summary>
			''' Overrides WizardStep.OnShowStep.
			''' </summary>
			''' <param name="e"></param>
			''' <remarks></remarks>
			'''
			Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)

			    ' The base class handles the step first; InitializeUI is also called from the
			    ' constructor, so this call depends on the base class's IsInitialized flag to
			    ' decide whether the controls still need building.
			    Call MyBase.OnShowStep(e)

			    '	Initialize the User Interface controls if it has not been done before.
			    If Not Me.IsInitialized Then
				    Call InitializeUI()
			    End If

            End Sub 'OnShowStep

		#End Region

		#Region "Public Properties"
			''' <summary>
			''' Each FieldRow is made this many pixels narrower than pnlFieldRows; for example, a
			''' 400-pixel panel gives 390-pixel rows.
			''' </summary>
			Protected _startingX As Integer = 10
			Protected _currentX As Integer
			Protected _currentY As Integer
			Protected rowCount As Integer = 0

			Protected Const Y_OFFSET As Integer = 25
			Protected Const FIELDROW_PREFIX As String = "FieldRow"

			Protected _filterAllTableChecked As Boolean
			Protected _filterAllColumnChecked As Boolean
			Protected _sortAllChecked         As Boolean

            ''' <summary>
            ''' Created empty by InitializeUI when still Nothing.
            ''' </summary>
            Protected _allColumnsDef As Hashtable

            ''' <summary>
            ''' These three tables map a "TableName.FieldName" key to the Boolean state of that
            ''' field's checkbox, and the FieldRow event handlers write to them. The property
            ''' setters let callers supply tables, and InitializeUI replaces only those that are
            ''' Nothing.
            ''' </summary>
            Private _fieldsFilterableTableChecked As Hashtable = Nothing
            Private _fieldsFilterableColumnChecked As Hashtable = Nothing
            Private _fieldsSortableChecked As Hashtable = Nothing

            Friend Property FieldsFilterableTableChecked() As Hashtable
                Get
                    Return _fieldsFilterableTableChecked
                End Get
                Set(ByVal value As Hashtable)
                    _fieldsFilterableTableChecked = value
                End Set
            End Property
            Friend Property FieldsFilterableColumnChecked() As Hashtable
                Get
                    Return _fieldsFilterableColumnChecked
                End Get
                Set(ByVal value As Hashtable)
                    _fieldsFilterableColumnChecked = value
                End Set
            End Property
            ''' <summary>
            ''' FieldRow updates this table only for keys it already contains, so a field is
            ''' recorded as sortable only if its key was added to the table beforehand.
            ''' </summary>
            Friend Property FieldsSortableChecked() As Hashtable
                Get
                    Return _fieldsSortableChecked
                End Get
                Set(ByVal value As Hashtable)
                    _fieldsSortableChecked = value
                End Set
            End Property
#End Region

        '''<summary>
        ''' Initializes the controls of the step.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub InitializeUI()

            ' Any exception in building the step is shown in an error dialog titled with the
            ' wizard dialog's text, and the Finally block restores the default cursor either way.
            Try
                Me.CurrentWizard.Cursor = Cursors.WaitCursor
                Me.SuspendLayout()

                ' These tables must exist before PopulateFieldPanel runs, because checking a row's
                ' checkbox while the rows are being populated fires FieldRow handlers that write
                ' to these tables. Creating a table only when it is Nothing keeps any table set
                ' earlier instead of resetting it.
                If IsNothing(_fieldsFilterableTableChecked) Then _fieldsFilterableTableChecked = New Hashtable()
                If IsNothing(_fieldsFilterableColumnChecked) Then _fieldsFilterableColumnChecked = New Hashtable()
                If IsNothing(_fieldsSortableChecked) Then _fieldsSortableChecked = New Hashtable()
                If IsNothing(_allColumnsDef) Then _allColumnsDef = New Hashtable()

                ' Populate the filter/sort panel with field rows
                PopulateFieldPanel()

                ' For the modern family, the above-column filter option is hidden, leaving only
                ' the above-table filter and sort columns, and the header labels are renamed.
                If SharedUtils.IsModernFamily() Then
                    Label3.Text = "Sortable Link"
                    lblAboveColumn.Visible = False
                    ttpAboveColumn.Visible = False
                    cbxFilterableAllColumn.Visible = False

                    ' In the configuration wizard, CurrentWizard is cast to ConfigureWizard so the
                    ' current panel's style and device size can choose the wording of the
                    ' above-table label.
                    If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.ConfigurationWizard Then
                        Dim currentDialog As ConfigureWizard = CType(CurrentWizard, ConfigureWizard)

                        ' The listed Case branches are empty on purpose: these search and select
                        ' styles leave isSearchPanel True, and every other style sets it False.
                        Dim isSearchPanel As Boolean = True
                        Select Case currentDialog.CurrentPanelControl.StyleName
                            Case StyleNameEnum.SearchShowRec_DTB_Parent
                            Case StyleNameEnum.SearchEditRec_EDTB_Parent
                            Case StyleNameEnum.SelectShowRec_DTB_Parent
                            Case StyleNameEnum.SelectEditRec_EDTB_Parent
                            Case StyleNameEnum.SearchShowTable
                            Case Else
                                isSearchPanel = False
                        End Select

                        ' Only a small-device panel that is not a search panel says "Inside
                        ' Popup". A small device showing SearchShowTable, or any panel that is not
                        ' small, says "Above Table".
                        If currentDialog.CurrentPanelControl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small AndAlso Not isSearchPanel Then
                            lblAboveTable.Text = "Inside Popup"
                        Else
                            lblAboveTable.Text = "Above Table"
                        End If
                    End If

                    ' This moves the above-table label to Label2's X and centres its checkbox
                    ' under the label. For example, a label at X=100 that is 80 wide, with a
                    ' 25-wide checkbox, gives 100+40-12.5=127.5, which VB converts to the Integer
                    ' 128. The tooltip then takes the X of the hidden column checkbox.
                    lblAboveTable.Location = New Point(Label2.Location.X, lblAboveTable.Location.Y)
                    cbxFilterableAllTable.Location = New Point(lblAboveTable.Location.X + lblAboveTable.Size.Width / 2 - cbxFilterableAllTable.Size.Width / 2, cbxFilterableAllTable.Location.Y)
                    ttpAboveTable.Location = New Point(cbxFilterableAllColumn.Location.X, ttpAboveTable.Location.Y)

                    ' Each control in pnlFieldRows is cast to FieldRow, so the panel must hold
                    ' only FieldRow controls; any other control throws, and the Catch block
                    ' reports it. The hidden column checkbox frees the space, and each table
                    ' checkbox moves to X=67.
                    For Each F As FieldRow In pnlFieldRows.Controls
                        F.FilterableColumnVisible = False
                        F.FilterableCheckboxTable.Location = New Point(67, F.FilterableCheckboxTable.Location.Y)
                    Next

                    ttpAboveTable.InfoText = "Selected fields will have a filter control generated for them in a popup panel."
                End If

                ' Finish is enabled only when the whole build succeeds.
                CurrentWizard.FinishEnabled = True
                Me.ResumeLayout(True)
            Catch ex As Exception

                WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)

            Finally
                ' CurrentWizard is checked for Nothing here because the Try block may have failed
                ' on it before the cursor was ever set.
                If Not IsNothing(CurrentWizard) Then CurrentWizard.Cursor = Cursors.Default
            End Try

        End Sub

        ''' <summary>
        ''' Derived classes must define this to populate the field rows based on the target table(s).
        ''' </summary>
        ''' <remarks></remarks>
        Friend Overridable Sub PopulateFieldPanel()

            ' This base version only shows a message box; a derived class overrides it to add
            ' FieldRow controls to pnlFieldRows.
            MessageBox.Show(Me, "The FilterStep.PopulateFieldPanel method must be defined by the derived class.", "Method Definition Missing")

        End Sub

        ''' <summary>
        ''' Returns True when the dialog's FilterList already holds a filter for this column at the
        ''' given location. The table name, the field name compared with DisplayName, and the format
        ''' type must all match, and names are compared in lower case. A Nothing entry ends the
        ''' search with False, so entries after it are not checked.
        ''' </summary>
        Protected Function FilterObjectExists(ByVal colDef As AliasColumnDefinition, ByVal filterLocation As PageBuilder.FilterInfo.FilterFormatType) As Boolean

            For Each F As FilterObject In PageBuilderWizardDialog.Instance.FilterList

                If F Is Nothing Then
                    Return False
                End If

                ' In VB, a Nothing AliasName equals "", so a Nothing alias also falls back to the
                ' table's own name.
                Dim tableName As String = If(colDef.AliasName <> "", colDef.AliasName, colDef.TableDef.TableName)

                If StringUtils.InvariantLCase(F.TableName) = StringUtils.InvariantLCase(tableName) AndAlso StringUtils.InvariantLCase(F.FieldName) = StringUtils.InvariantLCase(colDef.DisplayName) AndAlso F.FormatType = filterLocation Then
                    Return True
                End If

            Next

            Return False

        End Function

        ''' <summary>
        ''' Returns False when SortList is Nothing, and also when the search reaches a Nothing
        ''' entry. A name match counts only if the sort is a hyperlink sort or an order sort; a
        ''' match with neither flag lets the loop continue.
        ''' </summary>
        Protected Function SortObjectExists(ByVal colDef As AliasColumnDefinition) As Boolean

            If IsNothing(PageBuilderWizardDialog.Instance.SortList) Then
                Return False
            End If

            For Each S As SortObject In PageBuilderWizardDialog.Instance.SortList

                If S Is Nothing Then
                    Return False
                End If

                Dim tableName As String = If(colDef.AliasName <> "", colDef.AliasName, colDef.TableDef.TableName)

                If StringUtils.InvariantLCase(S.TableName) = StringUtils.InvariantLCase(tableName) AndAlso StringUtils.InvariantLCase(S.FieldName) = StringUtils.InvariantLCase(colDef.DisplayName) Then
                    If S.IsHyperlink OrElse S.IsOrderSort Then
                        Return True
                    End If
                End If

            Next

            Return False

        End Function

        ''' <summary>
        ''' Adds the names of the filters shown above the table to the panel's list of filter button consumers.
        ''' </summary>
        ''' <param name="panel"></param>
        ''' <param name="filterList"></param>
        ''' <remarks></remarks>
        Friend Sub SetFilterButtonConsumers(ByVal panel As PanelControl, ByVal filterList As ArrayList)

            ' The consumer list is cleared first, so repeated calls rebuild it instead of
            ' appending to it.
            panel.AbvTblFilterButtonConsumers = ""

            For Each F As FilterControl In filterList

                ' The format is compared by its ToString text. Outside the modern family, only
                ' TextBox and ListBox above-table filters are added; in the modern family, every
                ' above-table filter is added.
                If (F.Format.ToString.Equals("AboveTable")) Then
                    If Not SharedUtils.IsModernFamily Then
                        If F.FilterStyle.Equals("TextBox") OrElse F.FilterStyle.Equals("ListBox") Then
                            PageDefinitionPopulator.SetFilterButtonConsumers(panel, F.Name)
                        End If
                    Else
                        PageDefinitionPopulator.SetFilterButtonConsumers(panel, F.Name)
                    End If
                End If

            Next

        End Sub


        Friend Sub UpdateFilterInfo()

        End Sub

        Friend Sub UpdateSortInfo()

        End Sub

		#Region "Event Defined by the Derived Classes"

			#Region "RaiseEvent"
			#End Region

			#Region "Cancel Events"
			#End Region

		#End Region

		#Region "Methods which build the PanelControl"

        ''' <summary>
        ''' Returns the filters of the fields checked to show above the table, sorted by field name.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function GetAboveTableFilteredColumnsList() As ArrayList

            ' Rows are read in their pnlFieldRows order, and only rows with the above-table box
            ' checked produce a FilterObject.
            Dim filterList As New ArrayList
            For Each row As FieldRow In pnlFieldRows.Controls
                If row.FilterableCheckedTable Then
                    Dim fInfo As New FilterObject(row.TableName, row.FieldName, PageBuilder.FilterInfo.FilterFormatType.AboveTable)
                    filterList.Add(fInfo)
                End If
            Next

            ' Sort the filterCtrlList
            For i As Integer = 0 To filterList.Count - 1
                For j As Integer = i + 1 To filterList.Count - 1
                    Dim filter1 As FilterObject = DirectCast(filterList(i), FilterObject)
                    Dim filter2 As FilterObject = DirectCast(filterList(j), FilterObject)
                    ' An exchange sort: after pass i, position i holds the smallest remaining
                    ' FieldName, compared with VB string ">" under the file's Option Compare
                    ' setting. For example, Zip, City, Age becomes City, Zip, Age, then Age, Zip,
                    ' City, and finally Age, City, Zip.
                    If filter1.FieldName > filter2.FieldName Then
                        filterList(i) = filter2
                        filterList(j) = filter1
                    End If
                Next
            Next
            Return filterList
        End Function
        ''' <summary>
        ''' Returns the filters of the fields checked to show in their column header.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function GetAboveColumnFilteredColumnsList() As ArrayList
            Dim filterCtrlList As New ArrayList
            Dim rowCount As Integer = 0


            ' Unlike the above-table list, this list keeps the row order of the panel and is not
            ' sorted.
            For Each row As FieldRow In pnlFieldRows.Controls
                If row.FilterableCheckedColumn Then
                    Dim fInfo As New FilterObject(row.TableName, row.FieldName, PageBuilder.FilterInfo.FilterFormatType.AboveColumn)
                    filterCtrlList.Add(fInfo)
                End If
            Next
            Return filterCtrlList
        End Function
        ''' <summary>
        ''' The header checkbox copies its state to each row whose box is enabled, and disabled rows
        ''' keep their own state. Each change fires that row's handler, which updates
        ''' FieldsFilterableTableChecked.
        ''' </summary>
        Private Sub cbxFilterableAllTable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxFilterableAllTable.CheckedChanged
            For Each row As FieldRow In pnlFieldRows.Controls
                If row.FilterableTableEnabled Then row.FilterableCheckedTable = cbxFilterableAllTable.Checked
            Next
        End Sub
        ''' <summary>
        ''' Copies the header state to the enabled above-column boxes; through the row handlers,
        ''' this also updates FieldsFilterableColumnChecked.
        ''' </summary>
        Private Sub cbxFilterableAllColumn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxFilterableAllColumn.CheckedChanged
            For Each row As FieldRow In pnlFieldRows.Controls
                If row.FilterableColumnEnabled Then row.FilterableCheckedColumn = cbxFilterableAllColumn.Checked
            Next
        End Sub
        ''' <summary>
        ''' Copies the header state to the enabled sortable boxes; a row's handler records the
        ''' change only if its key already exists in FieldsSortableChecked.
        ''' </summary>
        Private Sub cbxSortableAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxSortableAll.CheckedChanged
            For Each row As FieldRow In pnlFieldRows.Controls
                If row.SortableEnabled Then row.SortableChecked = cbxSortableAll.Checked
            Next
        End Sub
        ''' <summary>
        ''' One row of the step: a Panel holding a field label and three checkboxes at fixed
        ''' positions, which reports each checkbox change back to the owning FilterStep's
        ''' hashtables.
        ''' </summary>
        Protected Class FieldRow
            Inherits Panel
            Private _tableName As String
            Private _fieldName As String
            Private _fieldType As String

            Private WithEvents _lbl As Label
            Private WithEvents _filterableCheckboxTable As CheckBox
            Private WithEvents _filterableCheckboxColumn As CheckBox
            Private WithEvents _sortableCheckBox As CheckBox

            Private _filterStep As FilterStep
            Friend Const ROW_HEIGHT As Integer = 25
            Private Const FILTERABLE_TABLE_CHECKBOX_NAME As String = "FilterableAboveTable"
            Private Const FILTERABLE_COLUMN_CHECKBOX_NAME As String = "FilterableAboveColumn"
            Private Const SORTABLE_CHECKBOX_NAME As String = "Sortable"

            Private Const ITEM_HEIGHT As Integer = 15
            Private Const CHECKBOX_WIDTH As Integer = 25
            ''' <summary>
            ''' The label sits at X=262, to the right of the three checkboxes at 24, 109 and 194,
            ''' which are spaced 85 pixels apart.
            ''' </summary>
            Private Const LABEL_X As Integer = 262
            Private Const LABEL_Y As Integer = 10
            Private Const FILTERABLE_TABLE_CHECKBOX_X As Integer = 24
            Private Const FILTERABLE_COLUMN_CHECKBOX_X As Integer = 109
            Private Const SORTABLE_CHECKBOX_X As Integer = 194
            Private Const CHECKBOX_Y As Integer = 10

            Friend Property TableName() As String
                Get
                    Return _tableName
                End Get
                Set(ByVal Value As String)
                    _tableName = Value
                End Set
            End Property
            Friend Property FieldName() As String
                Get
                    Return _fieldName
                End Get
                Set(ByVal Value As String)
                    _fieldName = Value
                End Set
            End Property
            Friend Property FieldType() As String
                Get
                    Return _fieldType
                End Get
                Set(ByVal Value As String)
                    _fieldType = Value
                End Set
            End Property
            Friend Property FilterableCheckedTable() As Boolean
                Get
                    Return _filterableCheckboxTable.Checked
                End Get
                Set(ByVal Value As Boolean)
                    _filterableCheckboxTable.Checked = Value
                End Set
            End Property
            Friend ReadOnly Property FilterableCheckboxTable() As CheckBox
                Get
                    Return _filterableCheckboxTable
                End Get
            End Property
            Friend Property FilterableCheckedColumn() As Boolean
                Get
                    Return _filterableCheckboxColumn.Checked
                End Get
                Set(ByVal Value As Boolean)
                    _filterableCheckboxColumn.Checked = Value
                End Set
            End Property
            Friend Property FilterableTableEnabled() As Boolean
                Get
                    Return _filterableCheckboxTable.Enabled
                End Get
                Set(ByVal Value As Boolean)
                    _filterableCheckboxTable.Enabled = Value
                End Set
            End Property
            Friend Property FilterableColumnEnabled() As Boolean
                Get
                    Return _filterableCheckboxColumn.Enabled
                End Get
                Set(ByVal Value As Boolean)
                    _filterableCheckboxColumn.Enabled = Value
                End Set
            End Property
            Friend Property FilterableColumnVisible() As Boolean
                Get
                    Return _filterableCheckboxColumn.Visible
                End Get
                Set(ByVal value As Boolean)
                    _filterableCheckboxColumn.Visible = value
                End Set
            End Property
            Friend Property SortableChecked() As Boolean
                Get
                    Return _sortableCheckBox.Checked
                End Get
                Set(ByVal Value As Boolean)
                    _sortableCheckBox.Checked = Value
                End Set
            End Property
            Friend Property SortableEnabled() As Boolean
                Get
                    Return _sortableCheckBox.Enabled
                End Get
                Set(ByVal Value As Boolean)
                    _sortableCheckBox.Enabled = Value
                End Set
            End Property

            ''' <summary>
            ''' FieldName takes the column's UniqueName, and TableName takes the alias, falling back
            ''' to the table's own name when the alias is Nothing, empty or only whitespace.
            ''' </summary>
            Friend Sub New(ByVal colDef As AliasColumnDefinition, ByVal fStep As FilterStep)

                Me.FieldName = colDef.UniqueName
                Me.TableName = colDef.AliasName
                Me.FieldType = colDef.Type

                If (colDef.AliasName Is Nothing OrElse colDef.AliasName.Trim() = "") Then
                    Me.TableName = colDef.TableDef.TableName
                End If

                ' Set FilterStep controls
                _filterStep = fStep

                ' Set row settings
                Me.Width = _filterStep.pnlFieldRows.Width - _filterStep._startingX
                Me.Height = ROW_HEIGHT
                ' Anchoring to the left, top and right makes the row stretch with pnlFieldRows
                ' while its children stay anchored at the left.
                Me.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right

                ' Build label
                _lbl = New Label
                _lbl.Text = FieldName
                ' For a table that is not virtual, the label is prefixed with the schema and table
                ' display text, as in "<display text>.Total"; a virtual table shows only the field
                ' name.
                If colDef.TableDef.Type <> Definition.TABLETYPES.VIRTUAL Then
                    Dim tableDisplayText As String = TableNamingManager.GetSchemaAndTableDisplayText(TableName, True)
                    _lbl.Text = tableDisplayText & "." & FieldName
                End If
                ' Every row gives its label the same Name; names only need to be distinct within
                ' each row's own Controls.
                _lbl.Name = "label1"
                _lbl.Location = New Point(LABEL_X, LABEL_Y)
                _lbl.Height = ITEM_HEIGHT
                _lbl.AutoSize = True
                _lbl.TextAlign = ContentAlignment.MiddleLeft
                Me.Controls.Add(_lbl)

                ' Build filterable checkbox
                _filterableCheckboxTable = New CheckBox
                _filterableCheckboxTable.Name = FILTERABLE_TABLE_CHECKBOX_NAME
                _filterableCheckboxTable.Height = ITEM_HEIGHT
                _filterableCheckboxTable.Width = CHECKBOX_WIDTH
                _filterableCheckboxTable.Location = New Point(FILTERABLE_TABLE_CHECKBOX_X, CHECKBOX_Y)
                _filterableCheckboxTable.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                _filterableCheckboxTable.BringToFront()
                Me.Controls.Add(_filterableCheckboxTable)

                ' Build filterable checkbox
                _filterableCheckboxColumn = New CheckBox
                _filterableCheckboxColumn.Name = FILTERABLE_COLUMN_CHECKBOX_NAME
                _filterableCheckboxColumn.Height = ITEM_HEIGHT
                _filterableCheckboxColumn.Width = CHECKBOX_WIDTH
                _filterableCheckboxColumn.Location = New Point(FILTERABLE_COLUMN_CHECKBOX_X, CHECKBOX_Y)
                _filterableCheckboxColumn.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                _filterableCheckboxColumn.BringToFront()
                Me.Controls.Add(_filterableCheckboxColumn)

                ' Build sortable checkbox
                _sortableCheckBox = New CheckBox
                _sortableCheckBox.Name = SORTABLE_CHECKBOX_NAME
                _sortableCheckBox.Location = New Point(SORTABLE_CHECKBOX_X, CHECKBOX_Y)
                _sortableCheckBox.Height = ITEM_HEIGHT
                _sortableCheckBox.Width = CHECKBOX_WIDTH
                _sortableCheckBox.Anchor = AnchorStyles.Left Or AnchorStyles.Top
                _sortableCheckBox.BringToFront()
                Me.Controls.Add(_sortableCheckBox)

            End Sub

            ''' <summary>
            ''' The key is TableName + "." + FieldName, for example "Orders.Total". Assigning
            ''' through the Hashtable indexer adds the key if it is missing and overwrites it
            ''' otherwise, and the handler fires only when the Checked value actually changes.
            ''' </summary>
            Private Sub _filterableTableCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _filterableCheckboxTable.CheckedChanged

                ' Keep track of what's checked for later use by the panel builder
                _filterStep.FieldsFilterableTableChecked(TableName + "." + FieldName) = Me.FilterableCheckedTable

            End Sub

            Private Sub _filterableColumnCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _filterableCheckboxColumn.CheckedChanged

                ' Keep track of what's checked for later use by the panel builder
                _filterStep.FieldsFilterableColumnChecked(TableName + "." + FieldName) = Me.FilterableCheckedColumn

            End Sub

            ''' <summary>
            ''' Unlike the two filter handlers, this handler never adds a key: a field whose key was
            ''' not placed in FieldsSortableChecked beforehand is never recorded.
            ''' </summary>
            Private Sub _sortableCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sortableCheckBox.CheckedChanged

                ' Keep track of what's checked for later use by the panel builder
                If _filterStep.FieldsSortableChecked.ContainsKey(TableName + "." + FieldName) Then
                    _filterStep.FieldsSortableChecked(TableName + "." + FieldName) = Me.SortableChecked
                End If


            End Sub

        End Class

		#End Region

    End Class 'FilterStep

End Namespace 'GalvaVik.DesignerUI
