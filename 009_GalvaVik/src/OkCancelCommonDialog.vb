' A dialog with an OK/Cancel button row whose centre panel is filled according to DialogPurpose.
' The constructor builds the button row and an empty common panel. The caller sets DialogPurpose,
' Pattern and NoOfRecords, then calls SetPanelForFilterRoles, which adds the role-search controls
' and copies those properties into the text boxes. Pressing OK checks that the record count parses
' as a non-negative integer, writes both text boxes back into the properties and closes with OK.
' The KeyDown and KeyPress handlers share nonNumberEntered to block non-digit keys in the count
' box.
Option Explicit On
Option Strict On


Public Class OkCancelCommonDialog
	'-------------------------------------------------------------------------------
	'   Audience     
	'       Public
	'
	'   Purpose     
	'       Encapsulate functionality used in dialogs requiring "ok" and "cancel" controls
	'
	'   Methods     
	'       InitalizeBaseComponent()
	'
	'-------------------------------------------------------------------------------

    Public Enum Dialog
        SearchRoles = 0
    End Enum

#Region "Private Variables"

    ''' <summary>
    ''' Defaults to SearchRoles, the enum's value 0, so a new dialog already takes the role-search
    ''' branches.
    ''' </summary>
    Private _dialogPurpose As Dialog
    ''' <summary>
    ''' The field and the ValueList property share one list instance, so a change made through
    ''' either is seen by both.
    ''' </summary>
    Public _valueList As New ArrayList

	Private _pattern As String
	''' <summary>
	''' Held as text; btnOK_Click stores it only after it parses as a non-negative integer.
	''' </summary>
	Private _noOfRecords As String

#End Region

#Region "Public Properties"

    Public Property DialogPurpose() As Dialog
        Get
            Return _dialogPurpose
        End Get
        Set(ByVal Value As Dialog)
            _dialogPurpose = Value
        End Set
    End Property

    Public Property ValueList() As ArrayList
        Get
            Return _valueList
        End Get
        Set(ByVal Value As ArrayList)
            _valueList = Value
        End Set
    End Property

	Public Property Pattern() As String
		Get
			Return _pattern
		End Get
		Set(ByVal Value As String)
			_pattern = Value
		End Set
	End Property

	Public Property NoOfRecords() As String
		Get
			Return _noOfRecords
		End Get
		Set(ByVal Value As String)
			_noOfRecords = Value
		End Set
	End Property

#End Region

#Region "Constructor Methods"

    'audience
    '   friend
    '
    'purpose
    '   nothing special here
    '
    Friend Sub New()
        MyBase.New()
        InitializeBaseComponent()
    End Sub
#End Region

#Region "Public Methods"
    'audience
    '   private
    '
    'purpose
    '   nothing special here
    '
    Private Sub InitializeBaseComponent()
        ' Creates the button row and the common panel that SetPanelForFilterRoles later reuses and
        ' re-adds.
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlCommon = New System.Windows.Forms.Panel
        ' Layout is paused until the ResumeLayout calls at the end, so setting sizes and positions
        ' does not trigger repeated relayout.
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' Two 50% columns split the 195-pixel-wide table, which puts OK at x=4 and Cancel at x=101
        ' in the same row.
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnOk, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        ' At (378, 278) the row sits in the lower right of the 589x329 client area; the
        ' bottom-right anchor keeps it there when the form is resized.
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(378, 278)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(195, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'btnOk
        '
        Me.btnOk.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOk.Location = New System.Drawing.Point(4, 4)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnOk.Name = "OK_Button"
        Me.btnOk.Size = New System.Drawing.Size(89, 28)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        ' With this set, a click on Cancel gives the form a Cancel result even apart from
        ' btnCancel_Click.
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(101, 4)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "Cancel_Button"
        Me.btnCancel.Size = New System.Drawing.Size(89, 28)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'pnlCommon
        '
        Me.pnlCommon.Location = New System.Drawing.Point(35, 26)
        Me.pnlCommon.Name = "Panel1"
        Me.pnlCommon.TabIndex = 1
        '
        'OkCancelCommonDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ' Escape maps to btnCancel and, with AcceptButton above, Enter maps to btnOk, so a
        ' keyboard submit still passes through btnOK_Click's validation.
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(589, 329)
        Me.Controls.Add(Me.pnlCommon)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dialog1"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pnlCommon.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region "SearchRolePanel"

	'-------------------------------------------------------------------------------
	'   Sub Name:   
	'       InitializeComponentForSearchRolePanel
	'
	'   Audience:
	'       Private
	'
	'   Purpose:
	'       Initializes the components for the search role panel
	'
	'   Inputs:
	'       none
	'
	'   Returns:
	'       none
	'
	' -------------------------------------------------------------------------------
	Private Sub InitializeComponentForSearchRolePanel()
		Me.gbxRoleControls = New System.Windows.Forms.Panel
		Me.txtNoOfRecords = New System.Windows.Forms.TextBox
		Me.lblNoOfRecords = New System.Windows.Forms.Label
		Me.lblNoOfRecordsSuff = New System.Windows.Forms.Label
		Me.lblPattern = New System.Windows.Forms.Label
		Me.txtPattern = New System.Windows.Forms.TextBox
		Me.lblInfoPagesSecurityFilter = New System.Windows.Forms.Label

		'
		'gbxRoleControls
		'
		Me.gbxRoleControls.Controls.Add(Me.lblPattern)
		Me.gbxRoleControls.Controls.Add(Me.lblInfoPagesSecurityFilter)
		Me.gbxRoleControls.Controls.Add(Me.txtPattern)
		Me.gbxRoleControls.Controls.Add(Me.txtNoOfRecords)
		Me.gbxRoleControls.Controls.Add(Me.lblNoOfRecords)
		Me.gbxRoleControls.Controls.Add(Me.lblNoOfRecordsSuff)
		Me.gbxRoleControls.Name = "gbxRoleControls"
		Me.gbxRoleControls.Location = New System.Drawing.Point(5, 5)
		Me.gbxRoleControls.Size = New System.Drawing.Size(300, 250)
		Me.gbxRoleControls.Dock = DockStyle.Fill

		'
		'lblPattern
		'
		Me.lblPattern.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPattern.Location = New System.Drawing.Point(2, 14)
		Me.lblPattern.Margin = New System.Windows.Forms.Padding(0)
		Me.lblPattern.Name = "lblSearchText"
		Me.lblPattern.Size = New System.Drawing.Size(55, 16)
		Me.lblPattern.TabIndex = 0
		Me.lblPattern.Text = "Search:"


		'
		'lblInfoPagesSecurityFilter
		'
		Me.lblInfoPagesSecurityFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInfoPagesSecurityFilter.Location = New System.Drawing.Point(2, 75)
		Me.lblInfoPagesSecurityFilter.Name = "csInfoTipPagesSecurity"
		Me.lblInfoPagesSecurityFilter.Size = New System.Drawing.Size(350, 250)
		Me.lblInfoPagesSecurityFilter.Text = "Set Search  to " & vbCrLf & vbCrLf _
			& " '*' to display all roles" & vbCrLf & vbCrLf _
			& " 'abc*' to display all roles beginning with 'abc'" & vbCrLf & vbCrLf _
			& " '*abc' to display all roles ending with 'abc'" & vbCrLf & vbCrLf _
			& " '*abc*' to display all roles containing 'abc'" & vbCrLf

		'
		' txtPattern
		'
		Me.txtPattern.Location = New System.Drawing.Point(64, 14)
		Me.txtPattern.Margin = New System.Windows.Forms.Padding(0)
		Me.txtPattern.Name = "tbxPattern"
		Me.txtPattern.Size = New System.Drawing.Size(130, 22)
		Me.txtPattern.TabIndex = 3

		'
		' txtNoOfRecords
		'
		Me.txtNoOfRecords.Location = New System.Drawing.Point(64, 43)
		Me.txtNoOfRecords.Name = "tbxQty"
		Me.txtNoOfRecords.Size = New System.Drawing.Size(62, 22)
		Me.txtNoOfRecords.TabIndex = 4

		'
		'lblNoOfRecords
		'
		Me.lblNoOfRecords.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNoOfRecords.Location = New System.Drawing.Point(2, 43)
		Me.lblNoOfRecords.Name = "Label2"
		Me.lblNoOfRecords.Size = New System.Drawing.Size(100, 16)
		Me.lblNoOfRecords.TabIndex = 40
		Me.lblNoOfRecords.Text = "Show first"
		'
		'lblNoOfRecordsSuff
		'
		Me.lblNoOfRecordsSuff.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblNoOfRecordsSuff.Location = New System.Drawing.Point(130, 43)
		Me.lblNoOfRecordsSuff.Name = "Label3"
		Me.lblNoOfRecordsSuff.Size = New System.Drawing.Size(40, 16)
		Me.lblNoOfRecordsSuff.TabIndex = 41
		Me.lblNoOfRecordsSuff.Text = "roles"

	End Sub
	'-------------------------------------------------------------------------------
	'   Sub Name:   
	'       SetPanelForFilterRoles
	'
	'   Audience:
	'       Public
	'
	'   Purpose:
	'       Setup the dialog for searching roles
	'
	'   Inputs:
	'       none
	'
	'   Returns:
	'       none
	'
	' -------------------------------------------------------------------------------
	Public Sub SetPanelForFilterRoles()
		' Only the SearchRoles purpose rebuilds the form; any other value leaves the base layout
		' untouched.
		If Me.DialogPurpose = Dialog.SearchRoles Then

			' Each call creates new role controls and assigns them to the fields, replacing any
			' controls made by an earlier call.
			Me.InitializeComponentForSearchRolePanel()

			Me.gbxRoleControls.Dock = DockStyle.Fill
			' Clearing removes the base panel and button row; both are added back below after the
			' panel receives the role controls.
			Me.Controls.Clear()
			' The narrower 405-pixel client width is why the button row moves to x=194: its
			' 195-pixel width then ends at x=389.
			Me.ClientSize = New System.Drawing.Size(405, 325)

			Me.pnlCommon.Controls.Add(Me.gbxRoleControls)
			Me.pnlCommon.Size = New System.Drawing.Size(350, 250)

			Me.Controls.Add(Me.pnlCommon)
			Me.Controls.Add(Me.TableLayoutPanel1)

			TableLayoutPanel1.Location = New System.Drawing.Point(194, 278)
			Me.Text = "Search Roles"
			Me.btnOk.Text = "Search"
			' Callers must set Pattern and NoOfRecords before this call, because their values are
			' copied into the boxes only here.
			Me.txtPattern.Text = Me.Pattern
			Me.txtNoOfRecords.Text = Me.NoOfRecords

			' A fixed border with no size grip keeps the user from resizing the search dialog.
			Me.SizeGripStyle = SizeGripStyle.Hide
			Me.FormBorderStyle = FormBorderStyle.FixedDialog
		End If
	End Sub

	'-------------------------------------------------------------------------------
	'   Sub Name:   
	'       btnOK_Click
	'
	'   Audience:
	'       Private
	'
	'   Purpose:
	'       if the dialog is being used for searching roles, we validate and cache
	'       the search values before closing
	'
	'   Inputs:
	'       sender
	'       e 
	'
	'   Returns:
	'       none
	'
	' -------------------------------------------------------------------------------
	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
		If Me.DialogPurpose = Dialog.SearchRoles Then
			Dim count As Integer
			' The text is trimmed before parsing. " 25 " is accepted as 25. "-1" fails the count
			' >= 0 test, and "3000000000" overflows Integer, so TryParse returns False; both cases
			' fall to the error branch.
			If Integer.TryParse(Me.txtNoOfRecords.Text.Trim, count) AndAlso count >= 0 Then
				Me.Pattern = Me.txtPattern.Text
				' The text is stored as typed, untrimmed, rather than the parsed count.
				Me.NoOfRecords = Me.txtNoOfRecords.Text
				Me.DialogResult = DialogResult.OK
				Me.Close()
				Return
			Else
				' Returning without setting DialogResult keeps the dialog open so the user can
				' correct the count.
				MessageBox.Show("Please enter a number between 0 and " + Integer.MaxValue.ToString() + ".", "Invalid Maximum Roles", MessageBoxButtons.OK, MessageBoxIcon.Error)
				Return
			End If
		End If
		' Purposes other than SearchRoles close with OK without reading any input fields.
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	'-------------------------------------------------------------------------------
	'   Sub Name:   
	'       btnCancel_Click
	'
	'   Audience:
	'       Private
	'
	'   Purpose:
	'       if the dialog cancel button is pressed, dont update any data
	'
	'   Inputs:
	'       sender
	'       e 
	'
	'   Returns:
	'       none
	'
	' -------------------------------------------------------------------------------
	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		' Pattern and NoOfRecords are left as they were, so the caller keeps its previous search
		' values.
		Me.DialogResult = DialogResult.Cancel
		Me.Close()
	End Sub

	'---------------------------------------------------------------------------
	'   Sub Name:
	'       txtNoOfRecords_KeyDown
	'
	'   Audience:
	'       Private
	'
	'   Purpose:
	'       Handles preventing text area users do not want to show up
	'
	'   Inputs:
	'       sender   :
	'       e        : event args
	'
	'   Returns:
	'       none
	'
	' -------------------------------------------------------------------------------
	Dim nonNumberEntered As Boolean = False
	''' <summary>
	''' KeyDown fires before KeyPress for the same keystroke, so the flag set here decides whether
	''' KeyPress discards the character. For example, the letter A (key code 65) is outside every
	''' allowed range and is blocked. Shift+5 carries a digit key code but is still blocked by the
	''' Shift test. That test compares for exact equality, so it matches only when Shift is the sole
	''' modifier held.
	''' </summary>
	Private Sub txtNoOfRecords_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNoOfRecords.KeyDown
		' Determine whether the keystroke is a number from the top of the keyboard.
		nonNumberEntered = False
		' Codes 48–57 are the top-row digits, 96–105 the keypad digits, 8 backspace and 46 delete.
		If e.KeyCode < 48 OrElse e.KeyCode > 57 Then
			' Determine whether the keystroke is a number from the keypad.
			If e.KeyCode < 96 OrElse e.KeyCode > 105 Then
				' Determine whether the keystroke is a backspace or delete.
				If e.KeyCode <> 8 AndAlso e.KeyCode <> 46 Then
					' A key other than 0-9, backspace or delete was pressed.
					nonNumberEntered = True
				End If
			End If
		End If
		' If the Shift key was pressed, don't allow any input.
		If Control.ModifierKeys = Keys.Shift Then
			nonNumberEntered = True
		End If
	End Sub

	'---------------------------------------------------------------------------
	'   Sub Name:
	'       txtNoOfRecords_KeyPress
	'
	'   Audience:
	'       Private
	'
	'   Purpose:
	'       Handles preventing text area users do not want to show up
	'
	'   Inputs:
	'       sender   :
	'       e        : event args
	'
	'   Returns:
	'       none
	'
	' -------------------------------------------------------------------------------
	Private Sub txtNoOfRecords_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNoOfRecords.KeyPress
		' Setting Handled drops the character before it reaches the box. Keys such as arrows raise
		' no KeyPress, so they stay usable even when the flag is set.
		If nonNumberEntered = True Then
			' Stop the character from being entered into the control.
			e.Handled = True
		End If
	End Sub

	'---------------------------------------------------------------------------
	'   Sub Name:
	'       OkCancelCommonDialog_Shown
	'
	'   Audience:
	'       Private
	'
	'   Purpose:
	'       Moves focus to the first entry field when the screen pops
	'
	'   Inputs:
	'       sender   :
	'       e                : event args
	'
	'   Returns:
	'       none
	'
	' -------------------------------------------------------------------------------
	Private Sub OkCancelCommonDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		' txtPattern is Nothing until SetPanelForFilterRoles creates it, so a dialog shown with
		' only the base layout skips the focus step.
		If Not (Me.txtPattern Is Nothing) Then
			If Me.txtPattern.Visible Then
				Me.txtPattern.Focus()
			End If
		End If
	End Sub


#End Region

End Class
