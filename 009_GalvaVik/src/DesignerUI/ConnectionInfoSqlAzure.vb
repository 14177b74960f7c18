' Lets a user enter, check and store SQL Azure connection settings (server name, user name,
' password) for the connection currently selected in the owning DatabaseCtl. ValidateCurrentServer
' normalizes the server name, rejects empty, URL-style and duplicate names, and then opens a trial
' connection. SaveCurrentServer writes the fields into DatabaseCtl.CurrentConnection, and
' DisplayCurrentServer loads them back into the controls. Programmatic edits are wrapped in
' SuspendChangeNotification/ResumeChangeNotification inside Try/Finally, so the text and key
' handlers can tell them apart from user edits. Long checks post progress text to the main form's
' status bar and clear it afterwards.
#Region "Imports statements"

Imports System
Imports System.Configuration
Imports System.Data
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging

#End Region

Namespace DesignerUI
Partial Friend Class ConnectionInfoSqlAzure
    Inherits BaseConnectionInfoControl

    ''' <summary>
    ''' The base control receives the selection control that owns the server list and the current
    ''' connection.
    ''' </summary>
    Friend Sub New(ByVal dbCtl As DatabaseServerSelection)
        MyBase.New(dbCtl)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because it assigns properties on controls that
        ' InitializeComponent creates.
        Me.InitializeUI()
        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Location tag passed to every Tracking.SaveTrack call in this class.
    ''' </summary>
    Private Shared myLocation As String = "ConnectionInfoSqlAzure"

    '+----------------------------------------------------------------------------
    ' |
    ' |  FUNCTION:    InitializeUI
    ' |
    ' |
    ' |  PARAMETERS:  <None>
    ' |
    ' |  RETURNS:     Void
    ' |
    ' |  This function sets up label Captions and tooltips.
    ' +----------------------------------------------------------------------------
    Private Sub InitializeUI()
        ' The resource manager is bound to this class's type, so the info text comes from this
        ' control's own resources.
        Dim resources As System.ComponentModel.ComponentResourceManager
        resources = New System.ComponentModel.ComponentResourceManager(GetType(ConnectionInfoSqlAzure))

        Me.InfoTip1.InfoText = resources.GetString("InfoTip1.InfoText")

        'Set Tool Tips
        Me.userDescriptionTip.AutomaticDelay = 100
        ' Delays are in milliseconds: the tip appears after 100 ms and stays for 30 seconds.
        Me.userDescriptionTip.AutoPopDelay = 30000
        Me.userDescriptionTip.InfoText = BaseConnectionInfoControl.UserInfoTipText
        Me.userDescriptionTip.InitialDelay = 100
    End Sub 'InitializeUI

    '******************************************************************************
    ' Most of the subs/functions in this region assume a fair amount of knowledge
    ' about the contents of the lstConnectedServers in DatabaseSelection.vb.  You
    ' might want to understand that class before changing the code below.
    '******************************************************************************
#Region " Connection Screen "

    ''' <summary>
    ''' The text box and its label are toggled together, so the label's look always matches whether
    ''' the box can be edited.
    ''' </summary>
    Friend Overrides Sub EnableServerSelection(ByVal enabled As Boolean)
        tbxServer.Enabled = enabled
        lblServer.Enabled = enabled
    End Sub

    Friend Overrides Function GetCurrentServerName() As String
        Return tbxServer.Text.Trim()
    End Function

    ''' <summary>
    ''' Returns False after showing an error and flagging the offending control; returns True only
    ''' when the trial connection succeeds.
    ''' </summary>
    Friend Overrides Function ValidateCurrentServer() As Boolean
        Dim serverName As String = GetCurrentServerName()
        ' "(local)" keeps its case; any other name is upper-cased, e.g. " myhost " becomes
        ' "MYHOST" after the trim.
        If serverName <> "(local)" Then
            serverName = StringUtils.InvariantUCase(serverName)
        End If

        ' Do some basic checks for the server name.
        If serverName = "" Then
            DatabaseCtl.ValidationFailed(tbxServer)
            Dim error1 As String = "Missing Server Name"
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, error1)
            WizardUtils.ShowError(Parent, error1, _
                                  "Please enter a database server name.")
            Return False
        ElseIf (StringUtils.InvariantUCase(serverName).StartsWith("HTTP:")) _
        Or (StringUtils.InvariantUCase(serverName).StartsWith("HTTPS:")) Then
            ' Names starting with HTTP: or HTTPS: are refused because a machine name, not a URL,
            ' is expected.
            DatabaseCtl.ValidationFailed(tbxServer, True)
            Dim error2 As String = _
              "Please enter a valid machine name.  " & _
              "A valid machine name may be any of the following: an IP address, e.g. 203.0.113.17; " & _
              "a computer on your intranet, e.g. mymachine; or a machine on the Internet, e.g." & _
              " mymachine.mycompany.com.  Do not include a protocol such as http in your machine name."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, _
                                  "Invalid Server Name: " & error2)
            WizardUtils.ShowError(Parent, "Invalid Server Name", _
                                  error2)
            Return False
        End If

        ' If the server name needed to be cleaned up, do that now.
        If tbxServer.Text <> serverName Then
            ' Writes the normalized name back while notification is suspended, so
            ' tbxServer_TextChanged returns early instead of reporting a user change. Finally
            ' guarantees notification resumes even if the assignment throws.
            Try
                DatabaseCtl.SuspendChangeNotification()
                tbxServer.Text = serverName
            Finally
                DatabaseCtl.ResumeChangeNotification()
            End Try
        End If

        ' Create a temporary DatabaseConnection to verify.
        Dim conn As New BaseClasses.Configuration.DatabaseConnection()
        ' The trial connection always uses SQL authentication with the typed credentials, matching
        ' what SaveCurrentServer stores.
        conn.TypeOfServer = BaseClasses.Configuration.DatabaseConnection.ServerType.MS_SQL_AZURE
        conn.DatabaseServer = serverName
        conn.IntegratedSecurity = False
        conn.UserName = Me.tbxUserName.Text
        conn.Password = Me.txtPassword.Text

        ' Don't allow to duplicate the server.
        Dim serverIndex As Integer = _
          Me.DatabaseCtl.lstConnectedServers.FindStringExact(conn.DatabaseServerDisplayName)
        ' A match at CurrentListIndex is the entry being edited, so keeping its own name is
        ' allowed; any other match is a duplicate.
        If serverIndex >= 0 And serverIndex <> DatabaseCtl.CurrentListIndex Then
            DatabaseCtl.ValidationFailed(tbxServer, True)
            Dim error3 As String = "The database server named " & serverName & _
                                   " is already configured.  Please select another."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, _
                               "Duplicate Database Server: " & error3)
            WizardUtils.ShowError(Parent, "Duplicate Database Server", error3)
            Return False
        End If

        ' Show what's going on in the status bar.
        Dim mainForm As Main.MainForm = Main.MainForm.Instance
        mainForm.objMainStatusBar.Text = "Connecting to " & serverName & " database server..."

        ' Verify the connection.
        Dim outError As String = ""
        ' The status bar is set before this call and cleared after it, so progress text shows only
        ' while the connection is being verified.
        Dim result As Boolean = _
            GalvaVik.Designer.SchemaLookup.VerifyConnection(conn, outError, True, False)

        ' Show that we're complete.
        mainForm.objMainStatusBar.Text = ""

        Dim error4 As String
        ' Was there an error?
        If result = False Then
            ' Flags the first control the user can still change: user name, then server name, then
            ' the server list itself.
            If tbxUserName.Enabled Then
                ' Give the user name info to the user and allow the user to fix it.
                DatabaseCtl.ValidationFailed(tbxUserName, True)
            ElseIf tbxServer.Enabled Then
                DatabaseCtl.ValidationFailed(tbxServer, True)
            Else
                DatabaseCtl.ValidationFailed(DatabaseCtl.lstConnectedServers, True)
            End If
            error4 = "Error Connecting To Database"
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, _
                               error4 & ": " & outError)
            WizardUtils.ShowError(Parent, error4, outError)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Assigns the fields directly into the object returned by CurrentConnection and always returns
    ''' True. No validation runs here and TypeOfServer is left unchanged.
    ''' </summary>
    Friend Overrides Function SaveCurrentServer() As Boolean
        Dim conn As BaseClasses.Configuration.DatabaseConnection

        ' Save out the server name.
        Dim serverName As String = GetCurrentServerName()

        ' Save the information back into the xml file.
        conn = Me.DatabaseCtl.CurrentConnection
        conn.DatabaseServer = serverName
        conn.IntegratedSecurity = False
        conn.UserName = Me.tbxUserName.Text
        conn.Password = Me.txtPassword.Text

        Return True
    End Function

    Friend Overrides Sub DisplayCurrentServer()
        Dim conn As BaseClasses.Configuration.DatabaseConnection = _
          Me.DatabaseCtl.CurrentConnection

        ' Display the server information.
        If Not conn Is Nothing Then

            ' The group box caption names the server type taken from the connection being shown.
            Me.gbServerInformation.Text = "Database Connection Information - " + BaseClasses.Configuration.DatabaseConnection.ServerTypeToString(conn.TypeOfServer)

            Me.tbxUserName.Text = conn.UserName
            Me.txtPassword.Text = conn.Password
            Me.tbxServer.Enabled = True
            ' De-select the text in the text box that was set by the reset.
            Me.tbxServer.Select(0, 0)
            Me.tbxServer.SelectionLength = 0
            ' The "<New Server>" placeholder shows as an empty box, which also disables Test
            ' Connection through the TextChanged handler.
            If DatabaseCtl.CurrentServer = "<New Server>" Then
                Me.tbxServer.Text = ""
            Else
                ' Assigning Text raises tbxServer_TextChanged. Unless the caller has suspended
                ' notification, that handler reports a change and renames the list entry.
                Me.tbxServer.Text = DatabaseCtl.CurrentServer
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same normalization as ValidateCurrentServer, so the list entry shows the name in
    ''' the form that will be validated.
    ''' </summary>
    Private Sub tbxServer_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbxServer.TextChanged
        Dim serverName As String = GetCurrentServerName()
        If serverName <> "(local)" Then
            serverName = StringUtils.InvariantUCase(serverName)
        End If

        ' Set whether the Test Connection button is enabled.
        Me.btnTestConnection.Enabled = serverName.Length > 0

        ' The button state is updated before this check, so it stays in step even with
        ' programmatic edits, which skip the rest of the handler.
        If DatabaseCtl.IsChangeNotificationSuspended() Then
            Return
        End If

        ' Server list name comes up empty if current text is empty.
        DatabaseCtl.ProcessChangeHappened()

        ' Suspends notification while the list entry is renamed, so any TextChanged raised during
        ' the rename returns early instead of recursing.
        Try
            DatabaseCtl.SuspendChangeNotification()
            DatabaseCtl.UpdateDbServerListName(serverName)
        Finally
            DatabaseCtl.ResumeChangeNotification()
        End Try
    End Sub

    ''' <summary>
    ''' Start and end processing are always paired: the Finally block raises the end event after
    ''' success, failure, early returns and exceptions.
    ''' </summary>
    Private Sub btnTestConnection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTestConnection.Click
        Dim connectInfo As System.Text.StringBuilder = GetConnectInfo()
        Tracking.SaveTrack(myLocation, "TestConnection", connectInfo.ToString())

        Try
            DatabaseCtl.RaiseStartProcessing(Me, New EventArgs())
            If Not DatabaseCtl.ValidateCurrentServer() Then
                Return
            End If

            Dim currentConn As BaseClasses.Configuration.DatabaseConnection = _
                DatabaseCtl.CurrentConnection
            If currentConn Is Nothing Then
                Return
            End If
            ' The trial connection is a new object built from the current one. Unsaved edits are
            ' layered onto it only when ConnectionInformationChanged is set, and no field of the
            ' stored connection is assigned here.
            Dim conn As New BaseClasses.Configuration.DatabaseConnection(currentConn)
            If (DatabaseCtl.ConnectionInformationChanged) Then
                conn.DatabaseServer = GetCurrentServerName()
                ' Credentials are copied only for SQL authentication; with integrated security the
                ' typed user name and password are ignored.
                If Not conn.IntegratedSecurity Then
                    conn.UserName = Me.tbxUserName.Text
                    conn.Password = Me.txtPassword.Text
                End If
            End If

            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            mainForm.objMainStatusBar.Text = "Testing " & conn.DatabaseServer & " database server..."

            Dim connectSucceeded As Boolean
            Dim outError As String = ""

            connectSucceeded = _
                GalvaVik.Designer.SchemaLookup.VerifyConnection(conn, outError, True, False)

            mainForm.objMainStatusBar.Text = ""

            If Not connectSucceeded Then
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, outError)
                WizardUtils.ShowError(Parent, "Error Connecting To Database", outError)
                Return
            End If
            Tracking.SaveTrack(myLocation, "TestConnection", "OK")
            WizardUtils.ShowInfo(Parent, "Test Results", _
                              "The database connection was verified successfully.")
        Catch ex As Exception
            ' Clears the status bar here too, because an exception can skip the clearing line in
            ' the Try block.
            Main.MainForm.Instance.objMainStatusBar.Text = ""
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
            WizardUtils.ShowError(Parent, "Error Connecting To Database", ex.Message)
        Finally
            DatabaseCtl.RaiseEndProcessing(Me, New EventArgs())
        End Try
    End Sub

    ''' <summary>
    ''' Returns early while notification is suspended. Otherwise it suspends notification itself,
    ''' briefly disables the server box, then re-enables and focuses it.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs)
        If DatabaseCtl.IsChangeNotificationSuspended() Then
            Return
        End If

        Try
            DatabaseCtl.SuspendChangeNotification()
            DatabaseCtl.RaiseStartProcessing(Me, New EventArgs())
            Dim mainForm As Main.MainForm = Main.MainForm.Instance
            mainForm.objMainStatusBar.Text = "Refreshing list of servers..."

            Me.tbxServer.Enabled = False
            Me.tbxServer.Select(0, 0)

            mainForm.objMainStatusBar.Text = ""
            Me.tbxServer.Enabled = True
            Me.tbxServer.Focus()
            Me.tbxServer.Select()
        Catch ex As Exception
            ' Do nothing on error.
        Finally
            DatabaseCtl.RaiseEndProcessing(Me, New EventArgs())
            ' Notification resumes after the end event, so handlers of that event still see it
            ' suspended.
            DatabaseCtl.ResumeChangeNotification()
        End Try
    End Sub

    ''' <summary>
    ''' Any key pressed in either credential box counts as a change unless notification is
    ''' suspended; the key itself is not inspected.
    ''' </summary>
    Private Sub txtPassword_tbxUserName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyDown, tbxUserName.KeyDown
        If DatabaseCtl.IsChangeNotificationSuspended() Then
            Return
        End If
        DatabaseCtl.ProcessChangeHappened()
    End Sub

#End Region

    ''' <summary>
    ''' Forwards to the info tip's icon-click handler with Nothing arguments, opening the same info
    ''' as clicking the icon.
    ''' </summary>
    Private Sub lnkDBNotShown_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Me.InfoTip1.pbxInfoIcon_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Builds the text logged by Test Connection, e.g. "SqlServer, myhost, DBAuth". The server name
    ''' is trimmed but not upper-cased, and no credentials are included.
    ''' </summary>
    Friend Function GetConnectInfo() As System.Text.StringBuilder
        Dim infoBuilder As New System.Text.StringBuilder("SqlServer, ")
        infoBuilder.Append(GetCurrentServerName())
        infoBuilder.Append(", ")
        infoBuilder.Append("DBAuth")
        Return infoBuilder
    End Function
End Class
End Namespace
