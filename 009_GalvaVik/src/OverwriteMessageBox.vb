' Builds a modal confirmation dialog whose Yes, No and Cancel buttons are set up from a
' ButtonsForOverwriteMessageBox object. That object stores a caption and a DialogResult for each
' button, and a button counts as shown only when it has a non-blank caption. Each
' OverwriteMessageBox constructor first lays out the text area in one of three modes: text with a
' link, plain text, or text with a file list. It then applies the button settings in the order
' Cancel, No, Yes, because each hidden button moves the buttons to its left one slot to the right.
' The initializing flag stops the do-not-ask checkbox handler from running while a constructor is
' setting up the controls.
Imports System.Windows.Forms

Class ButtonsForOverwriteMessageBox
    ''' <summary>
    ''' Captions are assigned by position: one entry sets Yes, two set Yes and No, and three set all
    ''' three. A null or empty array, or one with more than three entries, leaves every button
    ''' hidden.
    ''' </summary>
    Friend Sub New(Optional ByVal buttonsList() As String = Nothing)
        If Not buttonsList Is Nothing AndAlso buttonsList.Length > 0 Then
            Select Case buttonsList.Length
                Case 1
                    ShowYesButtonAs = buttonsList(0)
                Case 2
                    ShowYesButtonAs = buttonsList(0)
                    ShowNoButtonAs = buttonsList(1)
                Case 3
                    ShowYesButtonAs = buttonsList(0)
                    ShowNoButtonAs = buttonsList(1)
                    ShowCancelButtonAs = buttonsList(2)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Visibility flags that the ShowXxxButtonAs properties read and write; a button is shown only
    ''' when its flag is True.
    ''' </summary>
    Dim _showYesButton As Boolean = False
    Dim _showNoButton As Boolean = False
    Dim _showCancelButton As Boolean = False

    ''' <summary>
    ''' Results that the dialog's constructors copy onto each visible button, so clicking that
    ''' button closes the modal form with this value.
    ''' </summary>
    Dim _actionYesButton As DialogResult = DialogResult.Yes
    Dim _actionNoButton As DialogResult = DialogResult.No
    Dim _actionCancelButton As DialogResult = DialogResult.Cancel

    Dim _textYesButton As String = "Overwrite"
    Dim _textNoButton As String = "No"
    Dim _textCancelButton As String = "Cancel"

    Friend Property ShowYesButtonAs() As String
        Get
            ' Returning Nothing for a hidden button is the signal the dialog constructors test to
            ' hide the matching control.
            If Not _showYesButton Then
                Return Nothing
            End If
            Return _textYesButton
        End Get
        Set(ByVal value As String)
            ' A null or whitespace-only caption hides the button but keeps the previous text, so
            ' it can reappear only by setting a new non-blank caption.
            If (value Is Nothing) OrElse (value.Trim = "") Then
                _showYesButton = False
                Return
            End If
            _showYesButton = True
            _textYesButton = value
        End Set
    End Property

    Friend Property YesButtonResult() As DialogResult
        Get
            Return _actionYesButton
        End Get
        Set(ByVal value As DialogResult)
            _actionYesButton = value
        End Set
    End Property

    Friend Property NoButtonResult() As DialogResult
        Get
            Return _actionNoButton
        End Get
        Set(ByVal value As DialogResult)
            _actionNoButton = value
        End Set
    End Property

    Friend Property CancelButtonResult() As DialogResult
        Get
            Return _actionCancelButton
        End Get
        Set(ByVal value As DialogResult)
            _actionCancelButton = value
        End Set
    End Property
    Friend Property ShowNoButtonAs() As String
        Get
            If Not _showNoButton Then
                Return Nothing
            End If
            Return _textNoButton
        End Get
        Set(ByVal value As String)
            If (value Is Nothing) OrElse (value.Trim = "") Then
                _showNoButton = False
                Return
            End If
            _showNoButton = True
            _textNoButton = value
        End Set
    End Property

    Friend Property ShowCancelButtonAs() As String
        Get
            If Not _showCancelButton Then
                Return Nothing
            End If
            Return _textCancelButton
        End Get
        Set(ByVal value As String)
            If (value Is Nothing) OrElse (value.Trim = "") Then
                _showCancelButton = False
                Return
            End If
            _showCancelButton = True
            _textCancelButton = value
        End Set
    End Property

    ''' <summary>
    ''' Counts the shown buttons, giving a value from 0 to 3.
    ''' </summary>
    Friend ReadOnly Property ActiveButtonsNumber() As Integer
        Get
            ActiveButtonsNumber = 0
            If _showYesButton Then ActiveButtonsNumber += 1
            If _showNoButton Then ActiveButtonsNumber += 1
            If _showCancelButton Then ActiveButtonsNumber += 1
        End Get
    End Property

End Class
Partial Friend Class OverwriteMessageBox

    Private Const MAXIMUM_FORM_SIZE As Integer = 800

    Dim initializing As Boolean = False
    ''' <summary>
    ''' Link mode: the link is placed 10 px below the warning text, the text panel ends 10 px below
    ''' the link, and the button group sits 7 px below the panel.
    ''' </summary>
    Friend Sub New(ByVal warningText As String, ByVal urlLabel As String, ByVal url As String, _
                    ByVal CaptionText As String, ByVal buttons As ButtonsForOverwriteMessageBox)
        ' Kept True until the end of the constructor so that setting cbxDoNotAsk.Checked does not
        ' run the Abort swap in cbxDoNotAsk_CheckedChanged.
        initializing = True
        InitializeComponent()
        Me.cbxDoNotAsk.Checked = False
        MyClass.Text = CaptionText
        lblWarningText.Text = warningText

        lnkURL.Text = urlLabel
        _URL = url
        lnkURL.Location = New Point(lnkURL.Location.X, lblWarningText.Location.Y + lblWarningText.Height + 10)

        lblToDo.Visible = False
        tbxFiles.Visible = False

        textPanel.Height = lnkURL.Location.Y + lnkURL.Height + 10
        gbxButtons.Location = New Point(gbxButtons.Location.X, textPanel.Location.Y + textPanel.Height + 7)


        ' Hiding Cancel moves Yes into No's slot and No into Cancel's slot, so the remaining
        ' buttons stay right-aligned. This has to run before the No check, which reads
        ' btnNo.Location after it may have moved.
        If (buttons.ShowCancelButtonAs Is Nothing) OrElse (buttons.ShowCancelButtonAs.Trim = "") Then
            btnCancel.Text = ""
            btnCancel.Visible = False
            btnCancel.Enabled = False
            ' DialogResult.None keeps a hidden button from closing the form even if it is
            ' triggered.
            btnCancel.DialogResult = DialogResult.None
            btnOverwrite_Yes.Location = btnNo.Location
            btnNo.Location = btnCancel.Location
        Else
            btnCancel.Text = buttons.ShowCancelButtonAs
            btnCancel.Visible = True
            btnCancel.Enabled = True
            btnCancel.DialogResult = buttons.CancelButtonResult
        End If

        If (buttons.ShowNoButtonAs Is Nothing) OrElse (buttons.ShowNoButtonAs.Trim = "") Then
            btnNo.Text = ""
            btnNo.Visible = False
            btnNo.Enabled = False
            btnNo.DialogResult = DialogResult.None
            ' Yes takes No's current slot. If Cancel was also hidden, that slot is already the
            ' rightmost one, so a lone Yes ends up on the right; with slots A, B and C, Yes moves
            ' A to B to C.
            btnOverwrite_Yes.Location = btnNo.Location
        Else
            btnNo.Text = buttons.ShowNoButtonAs
            btnNo.Visible = True
            btnNo.Enabled = True
            btnNo.DialogResult = buttons.NoButtonResult
        End If

        If (buttons.ShowYesButtonAs Is Nothing) OrElse (buttons.ShowYesButtonAs.Trim = "") Then
            btnOverwrite_Yes.Text = ""
            btnOverwrite_Yes.Visible = False
            btnOverwrite_Yes.Enabled = False
            btnOverwrite_Yes.DialogResult = DialogResult.None
        Else
            btnOverwrite_Yes.Text = buttons.ShowYesButtonAs
            btnOverwrite_Yes.Visible = True
            btnOverwrite_Yes.Enabled = True
            btnOverwrite_Yes.DialogResult = buttons.YesButtonResult
        End If
        initializing = False

    End Sub


    ''' <summary>
    ''' Plain mode: the link, the lower label and the file list are hidden, and the text panel ends
    ''' 10 px below the warning text.
    ''' </summary>
    Friend Sub New(ByVal warningText As String, ByVal CaptionText As String, ByVal buttons As ButtonsForOverwriteMessageBox)
        initializing = True
        InitializeComponent()
        Me.cbxDoNotAsk.Checked = False
        MyClass.Text = CaptionText
        lblWarningText.Text = warningText
        lblToDo.Visible = False
        lnkURL.Visible = False
        tbxFiles.Visible = False

        textPanel.Height = lblWarningText.Location.Y + lblWarningText.Height + 10
        gbxButtons.Location = New Point(gbxButtons.Location.X, textPanel.Location.Y + textPanel.Height + 7)


        If (buttons.ShowCancelButtonAs Is Nothing) OrElse (buttons.ShowCancelButtonAs.Trim = "") Then
            btnCancel.Text = ""
            btnCancel.Visible = False
            btnCancel.Enabled = False
            btnCancel.DialogResult = DialogResult.None
            btnOverwrite_Yes.Location = btnNo.Location
            btnNo.Location = btnCancel.Location
        Else
            btnCancel.Text = buttons.ShowCancelButtonAs
            btnCancel.Visible = True
            btnCancel.Enabled = True
            btnCancel.DialogResult = buttons.CancelButtonResult
        End If

        If (buttons.ShowNoButtonAs Is Nothing) OrElse (buttons.ShowNoButtonAs.Trim = "") Then
            btnNo.Text = ""
            btnNo.Visible = False
            btnNo.Enabled = False
            btnNo.DialogResult = DialogResult.None
            btnOverwrite_Yes.Location = btnNo.Location
        Else
            btnNo.Text = buttons.ShowNoButtonAs
            btnNo.Visible = True
            btnNo.Enabled = True
            btnNo.DialogResult = buttons.NoButtonResult
        End If

        If (buttons.ShowYesButtonAs Is Nothing) OrElse (buttons.ShowYesButtonAs.Trim = "") Then
            btnOverwrite_Yes.Text = ""
            btnOverwrite_Yes.Visible = False
            btnOverwrite_Yes.Enabled = False
            btnOverwrite_Yes.DialogResult = DialogResult.None
        Else
            btnOverwrite_Yes.Text = buttons.ShowYesButtonAs
            ' Captions longer than 10 characters widen Yes to 96 px and shift it 21 px left so the
            ' wider button stays in its slot. Only this constructor does this.
            If btnOverwrite_Yes.Text.Length > 10 Then
                btnOverwrite_Yes.Size = New System.Drawing.Size(96, btnOverwrite_Yes.Height)
                btnOverwrite_Yes.Location = New System.Drawing.Point(btnOverwrite_Yes.Location.X - 21, btnOverwrite_Yes.Location.Y)
            End If
            btnOverwrite_Yes.Visible = True
            btnOverwrite_Yes.Enabled = True
            btnOverwrite_Yes.DialogResult = buttons.YesButtonResult
        End If
        initializing = False
    End Sub

    ''' <summary>
    ''' File-list mode: the order from top to bottom is warning text, file box, then lowerText. Each
    ''' element is placed 10 px below the one above it, and the panel height follows the last
    ''' element.
    ''' </summary>
    Friend Sub New(ByVal warningText As String, ByVal lowerText As String, ByVal filesList As List(Of String), _
                    ByVal CaptionText As String, ByVal buttons As ButtonsForOverwriteMessageBox)

        initializing = True
        InitializeComponent()
        Me.cbxDoNotAsk.Checked = False
        MyClass.Text = CaptionText
        lblWarningText.Text = warningText
        lblToDo.Text = lowerText
        lnkURL.Visible = False


        ' With no files, the box is left empty at a fixed 25 px height.
        If filesList Is Nothing OrElse filesList.Count = 0 Then
            tbxFiles.Text = ""
            tbxFiles.Height = 25
        Else
            ' The count used for sizing below is taken after this call, so it reflects whatever
            ' the list holds once the call returns.
            GalvaVik.DesignerUI.PageBuilder.PageUtils.EliminateDuplicatesAndSort(filesList)
            ' Each file ends with a CRLF, so the last line also has a trailing line break.
            Dim files As String = ""
            For Each aFile As String In filesList
                files &= aFile & vbCrLf
            Next
            tbxFiles.Text = files
            ' The height is about 18 px per file, clamped between 50 and 180. For example, 3 files
            ' give 50, 5 files give 90, 10 files give 180 and 25 files give 180.
            If filesList.Count > 10 Then
                tbxFiles.Height = 180
            ElseIf filesList.Count < 4 Then
                tbxFiles.Height = 50
            Else
                tbxFiles.Height = filesList.Count * 18
            End If
        End If
        tbxFiles.Location = New Point(tbxFiles.Location.X, lblWarningText.Location.Y + lblWarningText.Height + 10)
        lblToDo.Location = New Point(lblToDo.Location.X, tbxFiles.Location.Y + tbxFiles.Height + 10)

        textPanel.Height = lblToDo.Location.Y + lblToDo.Height + 10
        gbxButtons.Location = New Point(gbxButtons.Location.X, textPanel.Location.Y + textPanel.Height + 7)


        If (buttons.ShowCancelButtonAs Is Nothing) OrElse (buttons.ShowCancelButtonAs.Trim = "") Then
            btnCancel.Text = ""
            btnCancel.Visible = False
            btnCancel.Enabled = False
            btnCancel.DialogResult = DialogResult.None
            btnOverwrite_Yes.Location = btnNo.Location
            btnNo.Location = btnCancel.Location
        Else
            btnCancel.Text = buttons.ShowCancelButtonAs
            btnCancel.Visible = True
            btnCancel.Enabled = True
            btnCancel.DialogResult = buttons.CancelButtonResult
        End If

        If (buttons.ShowNoButtonAs Is Nothing) OrElse (buttons.ShowNoButtonAs.Trim = "") Then
            btnNo.Text = ""
            btnNo.Visible = False
            btnNo.Enabled = False
            btnNo.DialogResult = DialogResult.None
            btnOverwrite_Yes.Location = btnNo.Location
        Else
            btnNo.Text = buttons.ShowNoButtonAs
            btnNo.Visible = True
            btnNo.Enabled = True
            btnNo.DialogResult = buttons.NoButtonResult
        End If

        If (buttons.ShowYesButtonAs Is Nothing) OrElse (buttons.ShowYesButtonAs.Trim = "") Then
            btnOverwrite_Yes.Text = ""
            btnOverwrite_Yes.Visible = False
            btnOverwrite_Yes.Enabled = False
            btnOverwrite_Yes.DialogResult = DialogResult.None
        Else
            btnOverwrite_Yes.Text = buttons.ShowYesButtonAs
            btnOverwrite_Yes.Visible = True
            btnOverwrite_Yes.Enabled = True
            btnOverwrite_Yes.DialogResult = buttons.YesButtonResult
        End If
        ' Focus is requested even when Yes was hidden above.
        btnOverwrite_Yes.Focus()
        initializing = False
    End Sub

    ''' <summary>
    ''' Shows and enables the do-not-ask checkbox together, so a hidden checkbox cannot change the
    ''' Yes result.
    ''' </summary>
    Friend Property ShowCheckBox() As Boolean
        Get
            Return Me.cbxDoNotAsk.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.cbxDoNotAsk.Visible = value
            cbxDoNotAsk.Enabled = value
        End Set
    End Property
    Private _URL As String = ""
    ''' <summary>
    ''' Holds the Yes button's result while the checkbox has it replaced with Abort;
    ''' cbxDoNotAsk_CheckedChanged restores it from here.
    ''' </summary>
    Private _yesResult As DialogResult = DialogResult.Yes

    Private Sub lnkURL_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkURL.LinkClicked
        If String.IsNullOrEmpty(_URL) Then
            Return
        End If
        If Not (_URL.ToLowerInvariant.StartsWith("http:") OrElse _URL.ToLowerInvariant.StartsWith("https:")) Then _URL = "http://" & _URL
        lnkURL.LinkVisited = True
        ' Opens the URL through the shell, which uses the system's default handler for that
        ' address.
        System.Diagnostics.Process.Start(_URL)
    End Sub

    Private Sub cbxDoNotAsk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxDoNotAsk.CheckedChanged
        If initializing Then Return
        ' When Yes is hidden, checking the box has no effect on any result.
        If btnOverwrite_Yes.Visible Then
            ' While the box is checked, the Yes button returns Abort instead of its own result. Unchecking
            ' restores the earlier result. This runs only when Yes is visible.
            If cbxDoNotAsk.Checked Then _yesResult = btnOverwrite_Yes.DialogResult : btnOverwrite_Yes.DialogResult = DialogResult.Abort Else btnOverwrite_Yes.DialogResult = _yesResult
        End If
    End Sub

End Class
