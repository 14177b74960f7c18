' Lets the user choose which table columns a page component's SELECT query includes, and stores
' that choice as properties on the component. The constructor resolves the component and its
' linked table definition, then checks a radio button based on the stored properties. A change in
' checked state raises that button's CheckedChanged handler, which calls InitializeUI to hide,
' fill or lock the two list boxes. In manual mode, columns move between the left list (excluded)
' and the right list (included) through AddField and RemoveField, driven by buttons, double clicks
' and the Insert and Delete keys. SaveData writes the right list back as a comma-separated Fields
' property, and GetFieldsToSelect turns stored properties back into column definitions.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
Partial Public Class TableQueryPanel

    ''' <summary>
    ''' The control's attribute group, looked up by control name; the stored mode and field list are
    ''' read from and written to it.
    ''' </summary>
    Private _Comp As ComponentAttributeGroup
    Private _CBF As ComponentDefinition
    ''' <summary>
    ''' The table definition linked to _Comp's table; every column shown in either list comes from
    ''' it.
    ''' </summary>
    Private _Tbf As XmlTableDefinition

    ''' <summary>
    ''' Mode values. Only Manual is ever written to the FieldSelectionType property. All and
    ''' Automatic are represented by the property being absent, so the constructor treats any
    ''' non-empty stored value as manual.
    ''' </summary>
    Friend Const Automatic As String = "Automatic"
    Friend Const Manual As String = "Manual"
    Friend Const All As String = "All"

    ''' <summary>
    ''' Property names read and written on _Comp.
    ''' </summary>
    Friend Const FieldSelectionType As String = "FieldSelectionType"
    Friend Const Fields As String = "Fields"
    Friend Const HasSelectorRowClick As String = "HasSelectorRowClick"

    Public Sub New(ByVal cbf As ComponentDefinition, ByVal ctrlName As String)

        'this control initializes differently than normal controls
        InitializeComponent()

        Me.SuspendLayout()

        ' These three fields must be set before any radio button is checked below, because a
        ' change in checked state runs InitializeUI, which reads _Tbf and _CBF.
        _CBF = cbf
        _Comp = cbf.GetCompositor(ctrlName, False)
        _Tbf = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(_Comp.TableName)

        Dim fieldSelectionMode As String = _Comp.GetPropertyString(FieldSelectionType, False, "")

        Dim tipControl As New InfoTip
        tipControl.InfoText = "GalvaVik Designer determines which fields to include in the SELECT statement.  Consider manual field selection if you have code customizations."
        ' Places the tip to the right of the Manual radio button, one pixel below its top.
        tipControl.Location = New Point(195, rbtnManual.Location.Y + 1)
        tipControl.AutoScaleMode = Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(tipControl)

        ' When the component has a selector row click, Automatic is offered in place of All. In
        ' either branch an empty stored mode checks the default option and any other value checks
        ' Manual.
        If BaseClasses.Utils.StringUtils.InvariantEquals(_Comp.GetPropertyString(HasSelectorRowClick, False, ""), "True", True) Then
            rbtnAutomatic.Visible = True
            rbtnAll.Visible = False
            If fieldSelectionMode = "" Then
                rbtnAutomatic.Checked = True
            Else
                rbtnManual.Checked = True
            End If
            tipControl.InfoText = "GalvaVik Designer determines which fields to include in the SELECT statement.  Consider manual field selection if you have code customizations, added new controls or want to improve query performance."
        Else
            rbtnAutomatic.Visible = False
            rbtnAll.Visible = True
            If fieldSelectionMode = "" Then
                rbtnAll.Checked = True
            Else
                rbtnManual.Checked = True
            End If
            tipControl.InfoText = "You can improve performance of the query by manually including in the SELECT statement only columns that are used on the page's controls, formulas and code customizations."
        End If

        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Derives the mode from the checked radio button, falling back to Automatic when none is
    ''' checked. Automatic hides Panel1. Manual allows multi-select and fills the lists only when
    ''' both are empty. All shows every column on the right with selection turned off.
    ''' </summary>
    Public Sub InitializeUI()
        Dim fieldSelectionMode As String = Automatic
        If rbtnAll.Checked Then
            fieldSelectionMode = All
        ElseIf rbtnAutomatic.Checked Then
            fieldSelectionMode = Automatic
        ElseIf rbtnManual.Checked Then
            fieldSelectionMode = Manual
        End If
        If fieldSelectionMode = Automatic Then
            Panel1.Visible = False

        Else
            Panel1.Visible = True
            If fieldSelectionMode = Manual Then
                lbLeft.SelectionMode = SelectionMode.MultiExtended
                lbRight.SelectionMode = SelectionMode.MultiExtended
                ' The lists are filled only once: every column goes to the left, then the columns
                ' named in the stored Fields property move right. Coming from All mode, the right
                ' list already holds every column, so this step is skipped and all columns stay
                ' included.
                If lbLeft.Items.Count = 0 AndAlso lbRight.Items.Count = 0 Then
                    Dim dataColumn As SchemaManagement.ColumnDefinition
                    For Each dataColumn In _Tbf.GetColumns
                        Dim litem As New System.Web.UI.WebControls.ListItem(dataColumn.DisplayName)
                        lbLeft.Items.Add(litem)
                    Next

                    Dim frParamList As SchemaManagement.ColumnDefinition() = GetFieldsToSelect(_CBF, _Comp, _Tbf, fieldSelectionMode)
                    Dim dataColumnDef As SchemaManagement.ColumnDefinition
                    For Each dataColumnDef In frParamList
                        Me.AddField(dataColumnDef.DisplayName)
                    Next
                End If
                If lbLeft.Items.Count > 0 Then
                    ' Clearing the selection first leaves only the first item selected in a
                    ' multi-select list. The resulting SelectedIndexChanged enables the matching
                    ' button.
                    lbLeft.SelectedItem = Nothing
                    lbLeft.SelectedIndex = 0
                End If
                If lbRight.Items.Count > 0 Then
                    lbRight.SelectedItem = Nothing
                    lbRight.SelectedIndex = 0
                End If
            Else
                ' Both lists are rebuilt from scratch with every column on the right. Selection
                ' mode None stops the user from picking items.
                btnAdd.Enabled = False
                btnRemove.Enabled = False
                lbLeft.Items.Clear()
                lbRight.Items.Clear()
                Dim col As SchemaManagement.ColumnDefinition
                For Each col In _Tbf.GetColumns
                    Dim litem As New System.Web.UI.WebControls.ListItem(col.DisplayName)
                    lbRight.Items.Add(litem)
                Next
                lbLeft.SelectionMode = SelectionMode.None
                lbRight.SelectionMode = SelectionMode.None
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns columns in table order. For Manual, it returns those whose display name exactly
    ''' matches an entry of the comma-separated Fields property. For example, Fields "Name,Id"
    ''' against columns Id, Name, Email gives Id, Name. Automatic or any other mode gives an empty
    ''' array.
    ''' </summary>
    Friend Shared Function GetFieldsToSelect(ByVal cbf As ComponentDefinition, ByVal comp As ComponentAttributeGroup, ByVal tbf As XmlTableDefinition, ByVal fieldSelectionMode As String) As SchemaManagement.ColumnDefinition()
        Dim columncList As New List(Of SchemaManagement.ColumnDefinition)

        Select Case fieldSelectionMode
            Case All
                Dim col As SchemaManagement.ColumnDefinition
                For Each col In tbf.GetColumns
                    columncList.Add(col)
                Next
            Case Manual
                Dim includedFields() As String = comp.GetPropertyString(Fields, False, "").Split(","c)
                Dim col As SchemaManagement.ColumnDefinition
                For Each col In tbf.GetColumns
                    If includedFields.Contains(col.DisplayName) Then
                        columncList.Add(col)
                    End If
                Next
        End Select

        Return columncList.ToArray
    End Function

    Private Sub AddField(ByVal field As String)
        ' Items are copied first because the loop removes from lbLeft.Items, which cannot change
        ' while being enumerated. Matching uses Value, which for items built from text alone
        ' equals the display name; every matching item moves.
        Dim liList As New ArrayList
        liList.AddRange(lbLeft.Items)
        Dim li As System.Web.UI.WebControls.ListItem
        For Each li In liList
            If li.Value = field Then
                lbLeft.Items.Remove(li)
                lbRight.Items.Add(li)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of AddField: matching right-list items are appended to the end of the left list, so
    ''' the left list's original column order is not restored.
    ''' </summary>
    Private Sub RemoveField(ByVal field As String)
        Dim liList As New ArrayList
        liList.AddRange(lbRight.Items)
        Dim li As System.Web.UI.WebControls.ListItem
        For Each li In liList
            If li.Value = field Then
                lbRight.Items.Remove(li)
                lbLeft.Items.Add(li)  ' this is where we add
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False when nothing should be saved yet: an empty manual selection, or a declined
    ''' primary key warning. All and Automatic both delete the stored properties, so the constructor
    ''' later falls back to the default option.
    ''' </summary>
    Friend Function SaveData() As Boolean
        If rbtnAll.Checked Then
            _Comp.RemoveProperty(FieldSelectionType, False)
            _Comp.RemoveProperty(Fields, False)
        ElseIf rbtnAutomatic.Checked Then
            _Comp.RemoveProperty(FieldSelectionType, False)
            _Comp.RemoveProperty(Fields, False)
        ElseIf rbtnManual.Checked Then
            If lbRight.Items.Count = 0 Then
                MessageBox.Show(Me, "Please select at least one field in the SELECT Step.", "No Fields Selected", MessageBoxButtons.OK)
                Return False
            Else
                ' If on the Manual Select, user removes the PK column from the SELECT,
                ' warn him that it will break Edit page.
                ' Give him the option to bail out. If user wants to cancel, don't allow that.
                ' If userwants to Proceed with that, do it.
                If _Comp.GetPropertyString(Fields, False, "") <> GetSelectFieldSeparatedByComma() Then
                    ' This check runs only when the field list differs from the stored one; a
                    ' change of order alone counts. The prompt appears at most once, for the first
                    ' primary key column found in the excluded list. Yes stops the scan and saves,
                    ' while No returns False with nothing written.
                    Dim msg As String = "You are about to remove Primary Key field in the SELECT Step that is required to show, edit, or redirect to a record page." & ControlChars.CrLf & "Are you sure you want to proceed?"
                    Dim removingPKCol As Boolean = False
                    For Each li As System.Web.UI.WebControls.ListItem In lbLeft.Items
                        Dim dataColumn As SchemaManagement.ColumnDefinition = _Tbf.GetColumnByDisplayName(li.Text)
                        If dataColumn.PrimaryKey Then
                            If MessageBox.Show(Me, msg, "GalvaVik Designer", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                Exit For
                            End If
                            Return False
                        End If
                    Next
                End If
            End If

            ' Fields holds display names joined by commas in right-list order, the form
            ' GetFieldsToSelect splits.
            _Comp.CreateOrUpdatePassthroughAttribute(FieldSelectionType, Manual)
            _Comp.CreateOrUpdatePassthroughAttribute(Fields, GetSelectFieldSeparatedByComma())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Joins the right list's texts in display order. For example, a right list of Id, Name gives
    ''' "Id,Name", and an empty list gives an empty string.
    ''' </summary>
    Friend Function GetSelectFieldSeparatedByComma() As String
        Dim frParamList As New List(Of String)
        For Each li As System.Web.UI.WebControls.ListItem In lbRight.Items
            frParamList.Add(li.Text)
        Next
        Return String.Join(",", frParamList.ToArray)
    End Function

    ''' <summary>
    ''' Unchecking a radio button also raises CheckedChanged, so each handler acts only when its own
    ''' button becomes checked. This way one switch runs InitializeUI once.
    ''' </summary>
    Private Sub rbtnAutomatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnAutomatic.CheckedChanged
        If rbtnAutomatic.Checked Then
            InitializeUI()
        End If
    End Sub

    Private Sub rbtnManual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnManual.CheckedChanged
        If rbtnManual.Checked Then
            InitializeUI()
        End If
    End Sub

    Private Sub rbtnAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnAll.CheckedChanged
        If rbtnAll.Checked Then
            InitializeUI()
        End If
    End Sub

    Private Sub lbLeft_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbLeft.DoubleClick
        ' Forwarding to the button moves the whole current selection, not just the clicked item.
        btnAdd.PerformClick()
    End Sub

    Private Sub lbRight_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbRight.DoubleClick
        btnRemove.PerformClick()
    End Sub

    ''' <summary>
    ''' Moves every selected left item to the right, selects the moved items there, and keeps the
    ''' left cursor near its old place. For example, with left A, B, C, D and B and C selected,
    ''' lastSelectedIndex is 1; the left list becomes A, D and D is selected. With C and D selected,
    ''' index 2 is past the end of A, B, so the last item, B, is selected.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If lbLeft.SelectedItems IsNot Nothing AndAlso lbLeft.SelectedItem IsNot Nothing Then
            lbRight.SelectedItems.Clear()

            Dim lastSelectedIndex As Integer = lbLeft.Items.IndexOf(lbLeft.SelectedItem)
            Dim selectedItems As New ArrayList
            ' The selection is copied because AddField changes lbLeft's items and therefore its
            ' selection while the loop runs.
            selectedItems.AddRange(lbLeft.SelectedItems)
            Dim li As System.Web.UI.WebControls.ListItem
            For Each li In selectedItems
                Me.AddField(li.Text)
                lbRight.SelectedItems.Add(li)
            Next
            If lbLeft.Items.Count > lastSelectedIndex Then
                lbLeft.SelectedIndex = lastSelectedIndex
            ElseIf lbLeft.Items.Count > 0 Then
                lbLeft.SelectedIndex = lbLeft.Items.Count - 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of btnAdd_Click for the right list; removed items go to the end of the left list and
    ''' are selected there.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If lbRight.SelectedItems IsNot Nothing AndAlso lbRight.SelectedItem IsNot Nothing Then
            lbLeft.SelectedItems.Clear()

            Dim lastSelectedIndex As Integer = lbRight.Items.IndexOf(lbRight.SelectedItem)
            Dim selectedItems As New ArrayList
            selectedItems.AddRange(lbRight.SelectedItems)
            Dim li As System.Web.UI.WebControls.ListItem
            For Each li In selectedItems
                Me.RemoveField(li.Text)
                lbLeft.SelectedItems.Add(li)
            Next
            If lbRight.Items.Count > lastSelectedIndex Then
                lbRight.SelectedIndex = lastSelectedIndex
            ElseIf lbRight.Items.Count > 0 Then
                lbRight.SelectedIndex = lbRight.Items.Count - 1
            End If

        End If
    End Sub
    ''' <summary>
    ''' Keeps btnAdd enabled only while the left list has a selected item; the handler below does
    ''' the same for btnRemove.
    ''' </summary>
    Private Sub lbLeft_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbLeft.SelectedIndexChanged
        If lbLeft.SelectedItem Is Nothing Then
            btnAdd.Enabled = False
        Else
            btnAdd.Enabled = True
        End If
    End Sub

    Private Sub lbRight_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbRight.SelectedIndexChanged
        If lbRight.SelectedItem Is Nothing Then
            btnRemove.Enabled = False
        Else
            btnRemove.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shadows is required because the name matches the KeyDown event inherited from Control.
    ''' Insert adds the left list's selection and Delete removes the right list's selection,
    ''' whichever list has focus.
    ''' </summary>
    Private Shadows Sub KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbRight.KeyDown, lbLeft.KeyDown
        If e.KeyCode = Keys.Insert Then
            btnAdd.PerformClick()
        End If
        If e.KeyCode = Keys.Delete Then
            btnRemove.PerformClick()
        End If
    End Sub
End Class
End Namespace
