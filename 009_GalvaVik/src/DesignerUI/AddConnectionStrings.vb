Imports System.IO
Imports System.Collections.Generic
Imports System.DirectoryServices

Namespace DesignerUI
Partial Friend Class AddConnectionStrings

    ''' <summary>
    ''' Shared, so the accepted string outlives the dialog instance and the opening step reads it
    ''' here afterwards. It is reset to "" whenever the dialog closes without a successful OK.
    ''' </summary>
    Private Shared _connString As String = ""
    Friend Shared Property connString() As String
        Get
            Return _connString
        End Get
        Set(ByVal val As String)
            _connString = val
        End Set
    End Property

    ''' <summary>
    ''' Read by both constructors, so it must be set before the dialog is created. True shows the
    ''' current connString for editing; False starts from "LDAP:".
    ''' </summary>
    Private Shared _isEditMode As Boolean = False
    Friend Shared Property isEditMode() As Boolean
        Get
            Return _isEditMode
        End Get
        Set(ByVal val As Boolean)
            _isEditMode = val
        End Set
    End Property

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        tbxConnectionString.Text = ""
        btnOK.Enabled = False
    End Sub

    ''' <summary>
    ''' Takes a private copy of the caller's list, so later changes to that list do not affect the
    ''' duplicate check.
    ''' </summary>
    Friend Sub New(ByVal stringsADSI As List(Of String))
        isChanged = False

        Me.connStringADSI = New List(Of String)
        For Each connstr As String In stringsADSI
            Me.connStringADSI.Add(connstr)
        Next

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        If _isEditMode Then
            'If Edit button is clicked, then tbxConnectionString should display 
            ' the connection string from the dropdownbox 
            tbxConnectionString.Text = _connString
        Else
            'If Add button is clicked, then tbxConnectionString should display 
            '  "LDAP:" and _connString should be set to "LDAP:" as well.
            _connString = defaultName
            tbxConnectionString.Text = _connString
        End If
        btnOK.Enabled = True

    End Sub

    Friend Sub New()
        isChanged = False   ' detect if btnCancel or x button, ctlbox menu's 
        ' close command is clicked. 

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        If _isEditMode Then
            'If Edit button is clicked, then tbxConnectionString should display 
            ' the connection string from the dropdownbox 
            tbxConnectionString.Text = _connString
        Else
            'If Add button is clicked, then tbxConnectionString should display 
            '  "LDAP:" and _connString should be set to "LDAP:" as well.
            _connString = Me.defaultName
            tbxConnectionString.Text = _connString
        End If
        btnOK.Enabled = True

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        _connString = ""

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' In edit mode, leaving the string unchanged is allowed even though it matches its own
        ' entry in the list.
        If (Not _isEditMode) Then
            ' Make sure the new string is not in the lists before we proceed. 
            If (IsStringInTheLists(tbxConnectionString.Text)) Then
                MessageBox.Show("This connection string is already in your list.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                tbxConnectionString.Undo()  ' This will set the dirty flag to 
                ' false. Otherwise, reopening active directory connection string 
                ' dialog box will select old value again. 
                tbxConnectionString.Focus()
                Exit Sub
            End If

        Else
            ' Make sure the edited string is not already in the lists before we proceed. 
            If ((connString <> tbxConnectionString.Text) And _
                    IsStringInTheLists(tbxConnectionString.Text)) Then
                MessageBox.Show("This connection string is already in your list.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                tbxConnectionString.Undo() ' This will set the dirty flag to 
                ' false
                ' Otherwise, reopening active directory connection string 
                ' dialog box will select old value again. 
                tbxConnectionString.Focus()
                Exit Sub
            End If
        End If

        ' Make sure there are no Newline characters in strings.  
        If (tbxConnectionString.Text.IndexOf(Environment.NewLine) >= 0) Or _
            (tbxConnectionString.Text.IndexOf(ControlChars.Cr) >= 0) Then
            MessageBox.Show("Newline symbol is not allowed in connection string.", "Invalid connection string format", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            tbxConnectionString.Undo()  ' This will set the dirty flag to false. 
            ' Otherwise, reopening active directory connection string dialog box 
            ' will select old value again. 
            tbxConnectionString.Focus()
            Exit Sub
        End If


        ' Validate the connection string. 
        If (Not IsConnectionStringValid(tbxConnectionString.Text)) Then
            ' Yes accepts the malformed string anyway. No keeps the dialog open and leaves
            ' connString as it was.
            If (MessageBox.Show("Your connection string is not properly formatted.  Do you still wish to use this connection string?", "Invalid connection string format", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes) Then
                _connString = tbxConnectionString.Text
            Else
                tbxConnectionString.Focus()
                Exit Sub
            End If
        Else
            _connString = tbxConnectionString.Text
        End If

        'Dialog only closes when the connection is properly formatted; 
        'In all other cases users stay on the dialog. 

        Me.isChanged = True
        ' isChanged is set just before this, so FormClosing and Dispose keep connString instead of
        ' clearing it.
        Me.Close()
    End Sub

    Private Function IsConnectionStringValid(ByVal connString As String) As Boolean
        If connString.IndexOf("""") <> -1 Then
            Return False
        End If

        If (connString.IndexOf("LDAP:") = -1) Then
            Return False
        End If

        If (connString.IndexOf(Environment.NewLine) >= 0) Or _
            (connString.IndexOf(ControlChars.Cr) >= 0) Then
            Return False
        End If

        Return True
    End Function

    Private Function IsStringInTheLists(ByVal newString As String) As Boolean
        Dim ret As Boolean = False
        For Each oldString As String In ADSISetupStep.connectionStrings
            If (oldString.Trim.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = newString.Trim.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                ret = True
            End If
        Next

        For Each oldString As String In Me.connStringADSI
            If (oldString.Trim.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = newString.Trim.ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                ret = True
            End If
        Next
        Return ret
    End Function


    ''' <summary>
    ''' Covers Cancel, the X button and the control-box Close, none of which set isChanged. Dispose
    ''' repeats the same clearing.
    ''' </summary>
    Private Sub AddRolesConnectionStrings_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        'we keep this _isChanged check here, because even when you press the 
        ' x button, the MyBase.Dispose(disposing) will be called first, 
        ' then component.Dispose()
        If (isChanged = False) Then
            _connString = ""
        End If
    End Sub

    Private Sub tbxConnectionString_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxConnectionString.TextChanged
        ' Only an empty box disables OK; text made only of spaces still enables it.
        If (tbxConnectionString.Text = "") Then
            btnOK.Enabled = False
        Else
            btnOK.Enabled = True
        End If
    End Sub

    Private Sub tbxConnectionString_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxConnectionString.KeyDown
        ' Enter goes through the same validation as clicking OK.
        If (e.KeyCode = Keys.Enter) Then
            Dim listBoxEvent As System.EventArgs = New System.EventArgs
            btnOK_Click(sender, listBoxEvent)
        End If
    End Sub

    Dim connStringADSI As List(Of String)
End Class
End Namespace
