' Lists every column from the wizard dialog's column definitions as a row with a page-total and a
' grand-total checkbox, and records each choice in two hashtables keyed by the row's table name, a
' dot and its field name. InitializeUI makes sure both hashtables exist and then rebuilds the
' panel through PopulateFieldPanel and AddRow. AddRow seeds each row from an existing hashtable
' entry, so choices survive a rebuild, or else from whether the dialog's totals lists already hold
' a matching entry. Each row's checkbox handlers write changes back into the hashtables, and two
' "all" checkboxes switch every enabled row at once.
Imports System.ComponentModel
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class TotalsStep

    ''' <summary>
    ''' Left margin of every row inside pnlFieldRows; it is also subtracted from the panel width so
    ''' a row starting here reaches the panel's right edge.
    ''' </summary>
    Private _startingX As Integer = 10
    Private _currentX As Integer
    ''' <summary>
    ''' Top of the next row; PopulateFieldPanel resets it to 10 and AddRow adds Y_OFFSET after each
    ''' row, so the third row sits at y = 60.
    ''' </summary>
    Private _currentY As Integer
    Private rowCount As Integer = 0
    Const ITEM_HEIGHT As Integer = 15
    Const CHECKBOX_WIDTH As Integer = 25
    ''' <summary>
    ''' Equal to TotalsRow.ROW_HEIGHT (25), so rows stack with no gap or overlap.
    ''' </summary>
    Const Y_OFFSET As Integer = 25
    Const LABEL_PREFIX As String = "Label"
    Const PAGETOTAL_PREFIX As String = "PageTotal"
    Const GRANDTOTAL_PREFIX As String = "GrandTotal"
    Const TOTALSROW_PREFIX As String = "TotalsRow"


    ''' <summary>
    ''' Maps "table.field" to a Boolean page-total choice; InitializeUI creates it when it is
    ''' Nothing, and entries exist only for numeric columns.
    ''' </summary>
    Private _pageTotalsChecked As Hashtable
    Friend Property PageTotalsChecked() As Hashtable
        Get
            Return _pageTotalsChecked
        End Get
        Set(ByVal Value As Hashtable)
            _pageTotalsChecked = Value
        End Set
    End Property

    Private _grandTotalsChecked As Hashtable
    Friend Property GrandTotalsChecked() As Hashtable
        Get
            Return _grandTotalsChecked
        End Get
        Set(ByVal Value As Hashtable)
            _grandTotalsChecked = Value
        End Set
    End Property

    ''' <summary>
    ''' InitializeUI already runs here, so the rows exist before the step is first shown.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Win Form Designer.
        InitializeComponent()


        'Add any initialization after the InitializeComponent() call
        InitializeUI()
    End Sub

    ''' <summary>
    ''' The panel is rebuilt on showing only when the base step reports it is not initialized.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        If Not Me.IsInitialized Then
            InitializeUI()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the rows under a wait cursor with layout suspended; any error goes to
    ''' WizardUtils.ShowError, which skips enabling Finish, while the Finally block still resumes
    ''' layout and restores the cursor.
    ''' </summary>
    Friend Sub InitializeUI()
        Try
            If Not IsNothing(CurrentWizard) Then
                CurrentWizard.Cursor = Cursors.WaitCursor
            End If

            Me.SuspendLayout()
            If IsNothing(_pageTotalsChecked) Then
                _pageTotalsChecked = New Hashtable
            End If
            If IsNothing(_grandTotalsChecked) Then
                _grandTotalsChecked = New Hashtable
            End If
            PopulateFieldPanel()
            If Not IsNothing(CurrentWizard) Then
                CurrentWizard.FinishEnabled = True
            End If
        Catch ex As Exception
            ' With no dialog the error is shown with an empty caption.
            WizardUtils.ShowError(Me, If(IsNothing(CurrentWizardDialog), "", CurrentWizardDialog.Text), ex.Message)
        Finally
            Me.ResumeLayout(True)
            If Not IsNothing(CurrentWizard) Then
                CurrentWizard.Cursor = Cursors.Default
            End If
        End Try
    End Sub

    ''' <summary>
    ''' One row per column: a label and two checkboxes, with a reference back to the owning step so
    ''' checkbox changes land in that step's hashtables.
    ''' </summary>
    Protected Class TotalsRow
        Inherits Panel

        Friend Property TableName() As String
        Friend Property FieldName() As String

        Private WithEvents _lbl As Label
        Private WithEvents _pageTotalCheckbox As CheckBox
        ''' <summary>
        ''' Setting this raises the checkbox's CheckedChanged, which updates the step's hashtable
        ''' only when the key already exists.
        ''' </summary>
        Friend Property PageTotalChecked() As Boolean
            Get
                Return Me._pageTotalCheckbox.Checked
            End Get
            Set(ByVal value As Boolean)
                Me._pageTotalCheckbox.Checked = value
            End Set
        End Property
        Friend Property PageTotalEnabled() As Boolean
            Get
                Return Me._pageTotalCheckbox.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me._pageTotalCheckbox.Enabled = value
            End Set
        End Property

        Private WithEvents _grandTotalCheckBox As CheckBox
        Friend Property GrandTotalChecked() As Boolean
            Get
                Return Me._grandTotalCheckBox.Checked
            End Get
            Set(ByVal value As Boolean)
                Me._grandTotalCheckBox.Checked = value
            End Set
        End Property
        Friend Property GrandTotalEnabled() As Boolean
            Get
                Return Me._grandTotalCheckBox.Enabled
            End Get
            Set(ByVal value As Boolean)
                Me._grandTotalCheckBox.Enabled = value
            End Set
        End Property


        Private _totalsStep As TotalsStep

        Private _IsVirtualTable As Boolean = True
        Friend Property IsVirtualTable() As Boolean
            Get
                Return _IsVirtualTable
            End Get
            Set(ByVal Value As Boolean)
                _IsVirtualTable = Value
            End Set
        End Property

        Private Const ROW_WIDTH As Integer = 437
        Friend Const ROW_HEIGHT As Integer = 25

        Private Const PAGETOTAL_CHECKBOX_NAME As String = "PageTotal"
        Private Const GRANDTOTAL_CHECKBOX_NAME As String = "GrandTotal"

        Private Const ITEM_HEIGHT As Integer = 15
        Private Const CHECKBOX_WIDTH As Integer = 25
        Private Const PAGETOTAL_CHECKBOX_X As Integer = 29
        Private Const GRANDTOTAL_CHECKBOX_X As Integer = 103
        Private Const CHECKBOX_Y As Integer = 10
        Private Const LABEL_X As Integer = 169

        ''' <summary>
        ''' TableName is the alias when one is set, else the table definition's name, and FieldName
        ''' is the column's UniqueName; together they form the hashtable key. The row's width is the
        ''' panel width minus _startingX, so a 460-wide panel gives a 450-wide row at x = 10, and
        ''' the right anchor stretches it as the panel resizes.
        ''' </summary>
        Friend Sub New(ByVal colDef As AliasColumnDefinition, ByVal tStep As TotalsStep)
            MyBase.New()

            TableName = colDef.TableDef.TableName
            If Not colDef.AliasName Is Nothing AndAlso colDef.AliasName <> "" Then
                TableName = colDef.AliasName
            End If
            FieldName = colDef.UniqueName
            _totalsStep = tStep

            ' Virtual-table rows show only the field name, without schema and table.
            Me.IsVirtualTable = (colDef.TableDef.Type = Definition.TABLETYPES.VIRTUAL)

            Me.Width = _totalsStep.pnlFieldRows.Width - _totalsStep._startingX
            Me.Height = ROW_HEIGHT
            Me.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right


            Me._lbl = New Label()

            ' Label text is the schema-and-table display text from TableNamingManager, a dot, then
            ' the field name.
            Dim schemaString As String = TableNamingManager.GetSchemaAndTableDisplayText(TableName, True)
            Me._lbl.Text = schemaString & "." & FieldName
            If Me.IsVirtualTable = True Then
                Me._lbl.Text = FieldName
            End If
            Me._lbl.Name = "label1"
            Me._lbl.Location = New System.Drawing.Point(LABEL_X, CHECKBOX_Y)

            Me._lbl.Height = ITEM_HEIGHT
            Me._lbl.AutoSize = True
            Me._lbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.Controls.Add(Me._lbl)

            Me._pageTotalCheckbox = New System.Windows.Forms.CheckBox()
            Me._pageTotalCheckbox.Name = PAGETOTAL_CHECKBOX_NAME
            Me._pageTotalCheckbox.Height = ITEM_HEIGHT
            Me._pageTotalCheckbox.Width = CHECKBOX_WIDTH
            Me._pageTotalCheckbox.Location = New System.Drawing.Point(PAGETOTAL_CHECKBOX_X, CHECKBOX_Y)
            Me._pageTotalCheckbox.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            Me._pageTotalCheckbox.BringToFront()
            Me.Controls.Add(Me._pageTotalCheckbox)

            Me._grandTotalCheckBox = New System.Windows.Forms.CheckBox()
            Me._grandTotalCheckBox.Name = GRANDTOTAL_CHECKBOX_NAME
            Me._grandTotalCheckBox.Location = New System.Drawing.Point(GRANDTOTAL_CHECKBOX_X, CHECKBOX_Y)
            Me._grandTotalCheckBox.Height = ITEM_HEIGHT
            Me._grandTotalCheckBox.Width = CHECKBOX_WIDTH
            Me._grandTotalCheckBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            Me._grandTotalCheckBox.BringToFront()
            Me.Controls.Add(Me._grandTotalCheckBox)
        End Sub

        ''' <summary>
        ''' The ContainsKey guard matters during AddRow: a row's first Checked assignment happens
        ''' before its key is added, so this handler skips it and AddRow stores the value itself.
        ''' </summary>
        Private Sub _pageTotalCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles _pageTotalCheckbox.CheckedChanged
            If _totalsStep.PageTotalsChecked.ContainsKey(Me.TableName & "." & Me.FieldName) Then
                _totalsStep.PageTotalsChecked(Me.TableName & "." & Me.FieldName) = Me.PageTotalChecked
            End If
        End Sub

        Private Sub _grandTotalCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles _grandTotalCheckBox.CheckedChanged
            If _totalsStep.GrandTotalsChecked.ContainsKey(Me.TableName & "." & Me.FieldName) Then
                _totalsStep.GrandTotalsChecked(Me.TableName & "." & Me.FieldName) = Me.GrandTotalChecked
            End If
        End Sub
    End Class

    Friend Sub UpdatePageTotals()
        Dim i As Integer = 0
    End Sub
    Friend Sub UpdateGrandTotals()
        Dim i As Integer = 0
    End Sub

    ''' <summary>
    ''' Returns True at the first row whose grand-total box is checked, and False for an empty
    ''' panel; the loop casts every panel control to TotalsRow, so the panel must hold only rows.
    ''' </summary>
    Protected Function IfHasGrandTotals() As Boolean
        Dim row As TotalsStep.TotalsRow
        Dim grandTotals As New ArrayList()
        For Each row In Me.pnlFieldRows.Controls
            If row.GrandTotalChecked Then
                Return True
            End If
        Next
        Return False

    End Function
    Protected Function IfHasPageTotals() As Boolean
        Dim row As TotalsStep.TotalsRow
        Dim pageTotals As New ArrayList()
        For Each row In Me.pnlFieldRows.Controls
            If row.PageTotalChecked Then
                Return True
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' Builds one row and reports through the two ByRef flags whether its page and grand totals are
    ''' enabled, so PopulateFieldPanel can count them; the row is added to the panel before its
    ''' checkbox states are set.
    ''' </summary>
    Private Sub AddRow(ByVal colDef As AliasColumnDefinition, ByRef pageTotalEnabled As Boolean, ByRef grandTotalEnabled As Boolean)

        Dim newLabel As New Label()
        Dim newTotalsRow As TotalsStep.TotalsRow = New TotalsStep.TotalsRow(colDef, Me)
        newTotalsRow.Name = TOTALSROW_PREFIX & rowCount
        newTotalsRow.Location = New Point(_startingX, _currentY)
        Me.pnlFieldRows.Controls.Add(newTotalsRow)
        pageTotalEnabled = True
        grandTotalEnabled = True

        ' Non-numeric columns get a disabled box and no hashtable entry.
        If Not AppWizardUtils.isNumber(colDef.Type) Then
            newTotalsRow.PageTotalEnabled = False
            pageTotalEnabled = False
        Else
            ' A stored choice from an earlier build wins over what the dialog's totals list says.
            If _pageTotalsChecked.ContainsKey(newTotalsRow.TableName & "." & newTotalsRow.FieldName) Then
                newTotalsRow.PageTotalChecked = CType(_pageTotalsChecked(newTotalsRow.TableName & "." & newTotalsRow.FieldName), Boolean)
            Else
                ' First time this column is seen: seed from the dialog's PageTotalsList, then add
                ' the key, which must follow the Checked assignment because the row's handler
                ' ignores keys that are missing.
                newTotalsRow.PageTotalChecked = PageTotalObjectExists(colDef)
                Me._pageTotalsChecked.Add(newTotalsRow.TableName & "." & newTotalsRow.FieldName, newTotalsRow.PageTotalChecked)
            End If
        End If
        If Not AppWizardUtils.isNumber(colDef.Type) Then
            newTotalsRow.GrandTotalEnabled = False
            grandTotalEnabled = False
        Else
            If _grandTotalsChecked.ContainsKey(newTotalsRow.TableName & "." & newTotalsRow.FieldName) Then
                newTotalsRow.GrandTotalChecked = CType(_grandTotalsChecked(newTotalsRow.TableName & "." & newTotalsRow.FieldName), Boolean)
            Else
                ' Same seeding as for page totals, against the dialog's GrandTotalsList.
                newTotalsRow.GrandTotalChecked = GrandTotalObjectExists(colDef)
                Me._grandTotalsChecked.Add(newTotalsRow.TableName & "." & newTotalsRow.FieldName, newTotalsRow.GrandTotalChecked)
            End If
        End If
        _currentY += Y_OFFSET
    End Sub
    ''' <summary>
    ''' Copies the "all" state to every enabled row; each assignment passes through the row's
    ''' handler into _pageTotalsChecked, and disabled non-numeric rows keep their state.
    ''' </summary>
    Private Sub cbxPageTotalAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxPageTotalAll.CheckedChanged

        Dim row As TotalsStep.TotalsRow
        For Each row In Me.pnlFieldRows.Controls
            If row.PageTotalEnabled = True Then
                row.PageTotalChecked = cbxPageTotalAll.Checked
            End If

        Next


    End Sub
    ''' <summary>
    ''' Same as the page-total "all" box, for grand totals.
    ''' </summary>
    Private Sub cbxGrandTotalAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxGrandTotalAll.CheckedChanged
        Dim row As TotalsStep.TotalsRow
        For Each row In Me.pnlFieldRows.Controls
            If row.GrandTotalEnabled = True Then
                row.GrandTotalChecked = cbxGrandTotalAll.Checked
            End If

        Next
    End Sub


    ''' <summary>
    ''' Rebuilds the panel from PageBuilderWizardDialog.Instance.ColumnDefs and enables each "all"
    ''' box only when at least one row has that total enabled. For example, columns Name (text),
    ''' Price and Qty (numeric) give counts of 2 and 2, so both boxes are enabled; text-only columns
    ''' leave both disabled.
    ''' </summary>
    Friend Sub PopulateFieldPanel()
        Dim pageTotal As Boolean

        Dim pageTotalEnabledCount As Integer = 0
        Dim grandTotalEnabledCount As Integer = 0
        Dim colDefsCount As Integer = 0

        Dim grandTotal As Boolean
        ' Disposing a control removes it from its parent's collection, so walking backwards keeps
        ' the remaining indices valid.
        For i As Integer = pnlFieldRows.Controls.Count - 1 To 0 Step -1
            pnlFieldRows.Controls(i).Dispose()
        Next
        pnlFieldRows.Controls.Clear()
        _currentY = 10
        Dim colDef As AliasColumnDefinition


        For Each colDef In PageBuilderWizardDialog.Instance.ColumnDefs
            ' AddRow resets both flags to True on each call, so every column is counted on its
            ' own.
            AddRow(colDef, pageTotal, grandTotal)
            colDefsCount += 1
            If pageTotal Then
                pageTotalEnabledCount += 1

            End If
            If grandTotal Then
                grandTotalEnabledCount += 1
            End If

        Next
        If pageTotalEnabledCount > 0 Then
            cbxPageTotalAll.Enabled = True
        Else
            cbxPageTotalAll.Enabled = False

        End If
        If grandTotalEnabledCount > 0 Then
            cbxGrandTotalAll.Enabled = True
        Else
            cbxGrandTotalAll.Enabled = False

        End If


    End Sub

    ''' <summary>
    ''' Case-insensitive search of the dialog's PageTotalsList for an entry matching this column.
    ''' The table is the table definition's name, or the alias when several tables are used, and the
    ''' field is DisplayName, not the UniqueName used in the hashtable key. Any exception yields
    ''' False.
    ''' </summary>
    Private Function PageTotalObjectExists(ByVal colDef As AliasColumnDefinition) As Boolean
        Try
            If Not PageBuilderWizardDialog.Instance.PageTotalsList Is Nothing Then

                Dim item As TotalsObject
                For Each item In PageBuilderWizardDialog.Instance.PageTotalsList
                    ' A Nothing entry ends the search with False, even if a later entry would
                    ' match.
                    If item Is Nothing Then
                        Return False
                    End If
                    Dim table As String = colDef.TableDef.TableName
                    Dim field As String = colDef.DisplayName

                    ' With several tables, entries are matched by alias so two uses of one table
                    ' stay distinct.
                    If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                        table = colDef.AliasName
                    End If
                    If BaseClasses.Utils.StringUtils.InvariantLCase(item.TableName) = BaseClasses.Utils.StringUtils.InvariantLCase(table) AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(item.FieldName) = BaseClasses.Utils.StringUtils.InvariantLCase(field) Then
                        Return True
                    End If

                Next
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False

    End Function
    ''' <summary>
    ''' Same matching rules as PageTotalObjectExists, run against GrandTotalsList.
    ''' </summary>
    Private Function GrandTotalObjectExists(ByVal colDef As AliasColumnDefinition) As Boolean
        Try
            If Not PageBuilderWizardDialog.Instance.GrandTotalsList Is Nothing Then

                Dim item As TotalsObject
                For Each item In PageBuilderWizardDialog.Instance.GrandTotalsList
                    If item Is Nothing Then
                        Return False
                    End If
                    Dim table As String = colDef.TableDef.TableName
                    Dim field As String = colDef.DisplayName


                    If PageBuilderWizardDialog.Instance.MultipleTablesUsed() Then
                        table = colDef.AliasName
                    End If
                    If BaseClasses.Utils.StringUtils.InvariantLCase(item.TableName) = BaseClasses.Utils.StringUtils.InvariantLCase(table) AndAlso BaseClasses.Utils.StringUtils.InvariantLCase(item.FieldName) = BaseClasses.Utils.StringUtils.InvariantLCase(field) Then
                        Return True
                    End If

                Next
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False

    End Function
End Class
End Namespace
