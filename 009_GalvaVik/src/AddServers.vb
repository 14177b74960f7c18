' Dialog form that lets the user pick a database server through a hosted DatabaseServerSelection
' control and hands the chosen connections back through ServerList. Each constructor runs
' InitializeComponent, then stores its flags, then builds the selection control. That order
' matters because InitializeDatabaseServerSelection reads _FromSPSecurity and DisableAccessDbList.
' On OK, the form first rejects a server already in _ServersList, which happens only in SPSecurity
' mode, and then validates the selection. Any failure sets DialogResult to None so the dialog
' stays open.
Imports GalvaVik.DesignerUI

Partial Friend Class AddServers
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Stays Nothing until OK passes both checks; callers read it through ServerList after the
    ''' dialog closes.
    ''' </summary>
    Private _serverEnumerator As System.Collections.IEnumerator     'To return server list
    Private _disableAccessDbList As Boolean = False

    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Forms Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

        DisableAccessDbList = False
        InitializeDatabaseServerSelection()
    End Sub
    Dim _FromSPSecurity As Boolean = False
    ''' <summary>
    ''' Names already configured; only consulted in btnOK_Click when _FromSPSecurity is True, and
    ''' may be Nothing.
    ''' </summary>
    Dim _ServersList As List(Of String) 'Check for duplicate entry

    Friend ReadOnly Property ServerList() As System.Collections.IEnumerator
        Get
            Return Me._serverEnumerator
        End Get
    End Property

    Friend Property DisableAccessDbList() As Boolean
        Get
            Return Me._disableAccessDbList
        End Get
        Set(ByVal Value As Boolean)
            ' Only stores the flag; the hosted control receives it once, when
            ' InitializeDatabaseServerSelection runs, so later changes do not reach it.
            Me._disableAccessDbList = Value
        End Set
    End Property

    Private Sub InitializeDatabaseServerSelection()
        Me.userDatabaseServerSelection1 = New DatabaseServerSelection()
        Me.userDatabaseServerSelection1.DisableAccessDBList = Me.DisableAccessDbList
        Me.userDatabaseServerSelection1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.userDatabaseServerSelection1.ConnectionInfoControl = Nothing
        Me.userDatabaseServerSelection1.ConnectionInformationChanged = False
        Me.userDatabaseServerSelection1.CurrentListIndex = -2
        Me.userDatabaseServerSelection1.Location = New System.Drawing.Point(0, 0)
        Me.userDatabaseServerSelection1.Name = "userDatabaseServerSelection1"
        ' SPSecurity mode uses a fixed 536x352 undocked control and later sizes the form around
        ' it; otherwise the control fills its group box.
        If Me._FromSPSecurity = True Then
            Me.userDatabaseServerSelection1.Size = New System.Drawing.Size(536, 352)
            Me.userDatabaseServerSelection1.Dock = System.Windows.Forms.DockStyle.None
        Else
            Me.userDatabaseServerSelection1.Size = New System.Drawing.Size(736, 352)
            Me.userDatabaseServerSelection1.Dock = System.Windows.Forms.DockStyle.Fill
        End If
        Me.userDatabaseServerSelection1.TabIndex = 1
        If Me._FromSPSecurity = True Then
            Me.userDatabaseServerSelection1.InitializeFromSPSecurity()
            ' Form height is the control height plus the button panel plus a 7 pixel gap, e.g. 352
            ' + 40 + 7 = 399 for a 40 pixel panel.
            Me.ClientSize = New System.Drawing.Size(Me.userDatabaseServerSelection1.Size.Width, Me.userDatabaseServerSelection1.Size.Height + Me.pnlButtons.Size.Height + 7)
        Else
            Me.userDatabaseServerSelection1.Initialize(True)
        End If

        Dim yPos As Integer = (Me.grpButtons.Size.Height - Me.btnHelp.Size.Height) \ 2

        Me.btnHelp.Dock = System.Windows.Forms.DockStyle.None
        Me.btnCancel.Dock = System.Windows.Forms.DockStyle.None
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.None
        ' Buttons are placed right to left, 5 pixels apart and stepped by btnHelp's width: a 300
        ' wide group with 75 wide buttons puts Help at 220, Cancel at 140 and OK at 60, all at
        ' Help's current Y.
        Me.btnHelp.Location = New System.Drawing.Point((Me.grpButtons.Size.Width - Me.btnHelp.Width - 5), Me.btnHelp.Location.Y)
        Me.btnCancel.Location = New System.Drawing.Point((Me.btnHelp.Location.X - Me.btnHelp.Width - 5), Me.btnHelp.Location.Y)
        Me.btnOK.Location = New System.Drawing.Point((Me.btnCancel.Location.X - Me.btnHelp.Width - 5), Me.btnHelp.Location.Y)

        Me.grpConnections.Controls.Add(Me.userDatabaseServerSelection1)

    End Sub

    '''<summary> 
    ''' Overload with FromSPSiteSetup
    ''' </summary>
    Friend Sub New(ByVal disableAccessDBlist As Boolean, Optional ByVal fromSPSecurity As Boolean = False, Optional ByVal srvList As List(Of String) = Nothing)
        MyBase.New()
        'This call is required by the Windows Forms Designer.
        InitializeComponent()
        Me._FromSPSecurity = fromSPSecurity
        Me._ServersList = srvList

        'Add any initialization after the InitializeComponent() call
        DisableAccessDbList = disableAccessDBlist
        InitializeDatabaseServerSelection()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Cleared first so a rejected click never leaves an earlier enumerator behind.
        Me._serverEnumerator = Nothing
        If Me._FromSPSecurity = True AndAlso Me._ServersList IsNot Nothing AndAlso Me._ServersList.Count > 0 Then
            For Each srv As String In Me._ServersList
                ' Case-insensitive, culture-invariant match; the list entry is trimmed but
                ' CurrentServer is compared as returned.
                If String.Compare(srv.Trim, Me.userDatabaseServerSelection1.CurrentServer, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                    MessageBox.Show("The database server named " & srv & " is already configured. Please select another.", _
                                         "Duplicate Database Server", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' None keeps the modal dialog open so the user can choose again.
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End If
            Next
        End If

        ' Validation receives the same mode flag the control was initialized with.
        If Me.userDatabaseServerSelection1.ValidateSelection(Me._FromSPSecurity) Then
            'If CurrentServer is different from the one around while connected, get the new list
            Me._serverEnumerator = Me.userDatabaseServerSelection1.DefaultConnections(True).GetEnumerator
        Else
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' The help topic is chosen by this fixed key string.
        HelpMenuHandler.ShowHelp(Me, "PageBuilderDatabaseServerStep")
    End Sub
End Class
