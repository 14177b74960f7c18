' Edits and checks the MySQL server name, port, user name and password for the connection selected
' in the owning DatabaseServerSelection. DisplayCurrentServer loads the current connection into
' the boxes. ValidateCurrentServer checks the typed values and tries a live connection, and
' SaveCurrentServer copies them back into the current connection object. Code that sets text
' itself does so between SuspendChangeNotification and ResumeChangeNotification, so the
' TextChanged and KeyDown handlers report only user edits through ProcessChangeHappened. The test
' button verifies a copy of the connection, so a test leaves the stored settings untouched.
Imports System
Imports System.Collections
Imports System.Windows.Forms

Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Configuration
Imports BaseClasses.Data.AccessProvider

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI

Friend Class ConnectionInfoMySQL
    Inherits BaseConnectionInfoControl

    Private Shared myLocation As String = "ConnectionInfoMySQL"

    ''' <summary>
    ''' The controls must exist before InitializeUI configures the tooltip, so InitializeComponent
    ''' runs first.
    ''' </summary>
    Friend Sub New(ByVal dbCtl As DatabaseServerSelection)
        MyBase.New(dbCtl)
        InitializeComponent()
        InitializeUI()
    End Sub

    Private Sub InitializeUI()
        userDescriptionTip.AutomaticDelay = 100
        userDescriptionTip.AutoPopDelay = 30000
        userDescriptionTip.InfoText = BaseConnectionInfoControl.UserInfoTipText
        userDescriptionTip.InitialDelay = 100
    End Sub

    ''' <summary>
    ''' Only the server name box and its label are toggled; the port, user name and password boxes
    ''' stay editable.
    ''' </summary>
    Friend Overloads Overrides Sub EnableServerSelection(ByVal enabled As Boolean)
        tbxServer.Enabled = enabled
        lblServerList.Enabled = enabled
    End Sub

    Friend Overrides Function GetCurrentServerName() As String
        ' The name is trimmed, so a name typed as " db1 " is checked, compared and saved as "db1".
        Return tbxServer.Text.Trim
    End Function

    ''' <summary>
    ''' The checks run in a fixed order and stop at the first failure: empty name, protocol-style
    ''' name, missing or unparsable port, duplicate server, then a live connection. Each failure
    ''' flags the offending control through ValidationFailed, records a track entry and shows an
    ''' error. The "&lt;New Server&gt;" placeholder returns True before any connection is made.
    ''' </summary>
    Friend Overloads Overrides Function ValidateCurrentServer() As Boolean
        Dim ServerName As String = GetCurrentServerName()
        If ServerName = "" Then
            DatabaseCtl.ValidationFailed(tbxServer, False)
            Dim errString As String = "Missing Server Name"
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errString)

            WizardUtils.ShowError(Me.Parent, "Missing Server Name", "Please enter a database server name.")
            Return False
        End If

        If (StringUtils.InvariantUCase(ServerName).StartsWith("HTTP:")) Or _
            (StringUtils.InvariantUCase(ServerName).StartsWith("HTTPS:")) Then
            DatabaseCtl.ValidationFailed(tbxServer, True)
            Dim errString As String = "Please enter a valid machine name.  A valid machine name " & _
                                "may be any of the following: an IP address, e.g. 203.0.113.17; a computer " & _
                                "on your intranet, e.g. mymachine; or a machine on the Internet, e.g. " & _
                                "mymachine.mycompany.com.  Do not include a protocol such as " & _
                                "http in your machine name."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "Invalid Server Name: " & errString)
            WizardUtils.ShowError(Me.Parent, "Invalid Server Name", errString)
            Return False
        End If

        If tbxPort.Text = "" Then
            DatabaseCtl.ValidationFailed(tbxPort, False)
            Dim errString As String = "Missing Port Number"
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errString)

            WizardUtils.ShowError(Me.Parent, errString, "Please enter a port number.")
            Return False
        Else
            Try
                ' Only parsing matters here. Int32.Parse accepts surrounding spaces and a sign, so
                ' " 3306 " passes, while "33a6" throws and is reported as invalid.
                Dim portNumber As Int32 = Int32.Parse(tbxPort.Text)
            Catch ex As Exception
                DatabaseCtl.ValidationFailed(tbxPort, False)
                Dim errString As String = "Invalid Port Number"
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, tbxPort.Text & " " & errString)
                WizardUtils.ShowError(Me.Parent, errString, "Please enter a valid port number.")
                Return False
            End Try
        End If

        ' This parses as (Text = ServerName) = False, which is true only when the box held
        ' untrimmed text. The trimmed value is written back with notifications suspended, so
        ' TextChanged does not mark an edit.
        If tbxServer.Text = ServerName = False Then
            Try
                DatabaseCtl.SuspendChangeNotification()
                tbxServer.Text = ServerName
            Finally
                DatabaseCtl.ResumeChangeNotification()
            End Try
        End If

        'User want to create a new server
        If StringUtils.InvariantUCase(ServerName).Equals(StringUtils.InvariantUCase("<New Server>")) Then
            Return True
        End If

        ' A temporary connection holds the typed values for the checks below; the current
        ' connection is not modified here.
        Dim newConn As New DatabaseConnection
        newConn.TypeOfServer = DatabaseConnection.ServerType.MySQL
        newConn.DatabaseServer = ServerName
        newConn.Port = tbxPort.Text
        newConn.UserName = tbxUserName.Text
        newConn.Password = txtPassword.Text

        ' Check if this connection has already been configured for this project
        ' or for the current server.
        Dim i As Integer = DatabaseCtl.lstConnectedServers.FindStringExact(newConn.DatabaseServerDisplayName)
        ' A match at another index means a different entry already uses this name, for example a
        ' match at 2 while editing entry 0. A match on the entry being edited is allowed.
        If i >= 0 And i <> DatabaseCtl.CurrentListIndex Then
            DatabaseCtl.ValidationFailed(tbxServer, True)
            Dim errString As String = "The database server named " + ServerName + " is already configured.  " + _
                    "Please select another."
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "Duplicate Database Server: " & errString)
            WizardUtils.ShowError(Me.Parent, "Duplicate Database Server", errString)
            Return False
        End If

        'Display status  message on the bottom left within the status bar in the Main Form
        Dim mf As GalvaVik.DesignerUI.Main.MainForm = MainForm.Instance
        mf.objMainStatusBar.Text = "Connecting to " + ServerName + " database server..."

        Dim errString2 As String = ""
        ' The status bar text is set before and cleared after this call. errString2 receives the
        ' message shown to the user on failure.
        Dim result As Boolean = SchemaLookup.VerifyConnection(newConn, errString2, True, False)
        'Clear the status bar
        mf.objMainStatusBar.Text = ""
        If result = False Then
            ' The failure is flagged on the user name box if it is enabled, else on the server
            ' box, else on the connection list.
            If tbxUserName.Enabled = True Then
                DatabaseCtl.ValidationFailed(tbxUserName, True)
            ElseIf tbxServer.Enabled = True Then
                DatabaseCtl.ValidationFailed(tbxServer, True)
            Else
                DatabaseCtl.ValidationFailed(DatabaseCtl.lstConnectedServers, True)
            End If
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, "Error Connecting To Database: " & errString2)
            WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", errString2)
            Return False
        End If
        Return True
    End Function


    'This function modifies the current connection with the settings in this control
    Friend Overrides Function SaveCurrentServer() As Boolean
        Dim serverName As String = Me.GetCurrentServerName
        Dim conn As DatabaseConnection = DatabaseCtl.CurrentConnection

        conn.DatabaseServer = serverName
        conn.Port = tbxPort.Text
        conn.UserName = tbxUserName.Text
        conn.Password = txtPassword.Text

        Return True
    End Function


    Friend Overrides Sub DisplayCurrentServer()
        Dim conn As DatabaseConnection = DatabaseCtl.CurrentConnection

        ' When no connection is selected, the method returns and the boxes keep their previous
        ' values.
        If conn Is Nothing Then
            Exit Sub
        End If

        gbServerInformation.Text = "Database Connection Information - " & _
                                    DatabaseConnection.ServerTypeToString(conn.TypeOfServer)

        tbxPort.Text = conn.Port
        tbxUserName.Text = conn.UserName
        txtPassword.Text = conn.Password

        ' Collapsing the selection to the start keeps the box from showing highlighted text after
        ' loading.
        tbxServer.Enabled = True
        tbxServer.Select(0, 0)
        tbxServer.SelectionLength = 0
        ' The server name is filled last, under suspended notifications, so loading does not count
        ' as a user change.
        DisplayPossibleServers()
    End Sub

    Friend Overrides Sub TriggerServerChanged()
    End Sub

    Private Sub DisplayPossibleServers()
        ' Get a hashtable of servers so we can quickly
        ' determine which servers are used.

        Dim uniqueServerTable As New Hashtable
        For Each conn As DatabaseConnection In DatabaseCtl.lstConnectedServers.Items
            If Not uniqueServerTable.ContainsKey(StringUtils.InvariantUCase(conn.DatabaseServer)) Then
                uniqueServerTable.Add(StringUtils.InvariantUCase(conn.DatabaseServer), "")
            End If
        Next conn

        tbxServer.Text = ""

        Try
            DatabaseCtl.SuspendChangeNotification()
            ' The "<New Server>" placeholder is shown as an empty box, so the user types a real
            ' name.
            If (StringUtils.InvariantUCase(DatabaseCtl.CurrentServer()) = StringUtils.InvariantUCase("<New Server>")) Then
                tbxServer.Text = ""
            Else
                tbxServer.Text = DatabaseCtl.CurrentServer()
            End If
        Finally
            DatabaseCtl.ResumeChangeNotification()
        End Try

        tbxServer.ResumeLayout(True)
    End Sub

    'server name has been changed so update combo list
    Private Sub tbxServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxServer.TextChanged
        Dim ServerName As String = GetCurrentServerName()

        ' The test button follows the trimmed name, so a box holding only spaces leaves the button
        ' disabled.
        btnTestConnection.Enabled = ServerName.Length > 0

        ' Text set by code while notifications are suspended stops here. This also keeps the list
        ' update below from re-entering this handler.
        If DatabaseCtl.IsChangeNotificationSuspended Then Exit Sub

        DatabaseCtl.ProcessChangeHappened()
        Try
            DatabaseCtl.SuspendChangeNotification()
            DatabaseCtl.UpdateDbServerListName(ServerName)
        Finally
            DatabaseCtl.ResumeChangeNotification()
        End Try
    End Sub

    Private Sub btnTestConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
        Dim connInfo As System.Text.StringBuilder = GetConnectInfo()
        Tracking.SaveTrack(myLocation, "TestConnection", connInfo.ToString)
        Try

            ' This is paired with RaiseEndProcessing in the Finally block, which runs even after
            ' the early returns and after exceptions.
            DatabaseCtl.RaiseStartProcessing(Me, New EventArgs)

            If Not DatabaseCtl.ValidateCurrentServer() Then
                Return
            End If

            Dim currentConnection As DatabaseConnection = DatabaseCtl.CurrentConnection
            If currentConnection Is Nothing Then
                Return
            End If
            ' The test runs on a copy, so the typed values can be tried without saving them into
            ' the current connection.
            Dim conn As New DatabaseConnection(currentConnection)
            ' Allow "test" without changing the data
            ' at this time
            If DatabaseCtl.ConnectionInformationChanged Then
                conn.DatabaseServer = GetCurrentServerName()
                conn.Port = tbxPort.Text
                conn.UserName = tbxUserName.Text
                conn.Password = txtPassword.Text
            End If

            Dim mf As GalvaVik.DesignerUI.Main.MainForm = MainForm.Instance
            mf.objMainStatusBar.Text = "Testing " + conn.DatabaseServer + " database server..."

            Dim errString As String = ""
            Dim result As Boolean = SchemaLookup.VerifyConnection(conn, errString, True, False)
            mf.objMainStatusBar.Text = ""

            If result = False Then
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errString)
                WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", errString)
            Else
                Tracking.SaveTrack(myLocation, "TestConnection", "OK")
                WizardUtils.ShowInfo(Me.Parent, "Test Results", "The database connection was verified successfully.")
            End If
        Catch ex As Exception
            ' The status bar is cleared here because an exception can skip the normal clearing
            ' line.
            MainForm.Instance.objMainStatusBar.Text = ""
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
            WizardUtils.ShowError(Me.Parent, "Error Connecting To Database", ex.Message)
        Finally
            DatabaseCtl.RaiseEndProcessing(Me, New EventArgs)
        End Try
    End Sub

    Private Sub txtPassword_tbxUserName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxUserName.KeyDown, txtPassword.KeyDown
        ' Any key press in the user name or password box, including navigation keys, marks the
        ' connection as changed unless notifications are suspended.
        If DatabaseCtl.IsChangeNotificationSuspended Then Exit Sub
        DatabaseCtl.ProcessChangeHappened()
    End Sub

    Private Sub lnkDBNotShown_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        InfoTip1.pbxInfoIcon_Click(Nothing, Nothing)
    End Sub

    Friend Function GetConnectInfo() As System.Text.StringBuilder
        ' This builds a track summary such as "MySQL, db1, 3306"; the user name and password are
        ' left out.
        Dim msg As New System.Text.StringBuilder("MySQL, ")
        msg.Append(GetCurrentServerName)
        msg.Append(", ")
        msg.Append(tbxPort.Text)
        Return msg
    End Function
End Class
End Namespace
