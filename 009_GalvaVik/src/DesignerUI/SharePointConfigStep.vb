' Step form that lets the user pick whether SharePoint site and group data comes from web services
' or from a content database, then checks and saves that choice. The constructor restores the last
' choice from DesignerSettings while _locked keeps the radio-button handlers from repopulating
' anything; InitializeOnShow then lays out the controls and fills only the chosen group.
' OnValidateStep checks the chosen source, builds the site-groups Hashtable and publishes it to
' SPSecuritySettings.SitesGroups; SaveSettings stores the choice and its connections. Failed
' checks set e.Cancel and error markers, which the selection-change handlers clear once the group
' control accepts a new selection.
Option Strict Off
Option Explicit On 

Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class SharePointConfigStep

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' _locked stays True while InitializeComponent runs and the restored radio button is checked,
    ''' so both CheckedChanged handlers return early and no group is populated during construction;
    ''' population waits for InitializeOnShow.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        _locked = True
        InitializeComponent()

        ' Overwrites the field's default of True with the stored choice, so the step reopens on
        ' the source used last time.
        Me._webServicesSelected = DesignerSettings.Current.WebServicesForSPSelected
        If _webServicesSelected Then
            rbtnWebServices.Checked = True
        Else
            rbtnDatabase.Checked = True
        End If

        _locked = False
        CustomizeTableDatabaseGroup()
        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    ''' <summary>
    ''' Nothing until OnValidateStep reaches an assignment; it then holds the table from the latest
    ''' attempt, including an empty or Nothing result that made that attempt cancel.
    ''' </summary>
    Public ReadOnly Property SiteGroupsTable() As Hashtable
        Get
            Return _siteGroupsTable
        End Get
    End Property

    Private _siteGroupsTable As Hashtable
    Private _webServicesSelected As Boolean = True

    Friend ReadOnly Property WebServicesSelected() As Boolean
        Get
            Return _webServicesSelected
        End Get
    End Property

    ''' <summary>
    ''' Integer.MaxValue acts as "no limit"; the value is passed to both ValidateSettings and
    ''' PopulateSiteGroupsTable.
    ''' </summary>
    Dim _maxItems As Integer = Integer.MaxValue
    Friend Property MaxItems() As Integer
        Get
            Return _maxItems
        End Get
        Set(ByVal Value As Integer)
            _maxItems = Value
        End Set
    End Property

    Friend Property Filter() As String
        Get
            Return Me._filter
        End Get
        Set(ByVal Value As String)
            Me._filter = Value
        End Set
    End Property

    Dim _filter As String = ""
    Private _locked As Boolean = False

    ''' <summary>
    ''' Maps 0 to Integer.MaxValue, so 0 becomes 2147483647 while 50 stays 50; any other value,
    ''' negative included, is kept as given.
    ''' </summary>
    Friend Sub InitializeOnShow(ByVal maxItemsCount As Integer, ByVal filterText As String)
        Me.MaxItems = maxItemsCount
        ' maxItems = 0 means All
        If (maxItemsCount = 0) Then
            Me.MaxItems = Integer.MaxValue
        End If
        Me.Filter = filterText
        Const offsetFromExistingRadioButton As Integer = 5

        ' Stacks the database radio button 5 pixels under the bottom of wsSPGroup and tblDBGroup 5
        ' pixels under that button; e.g. wsSPGroup at Y=40 with height 100 puts rbtnDatabase at
        ' Y=145, and a 17-pixel-high button puts tblDBGroup at Y=167.
        rbtnDatabase.Location = New System.Drawing.Point(rbtnDatabase.Location.X, wsSPGroup.Location.Y + wsSPGroup.Size.Height + offsetFromExistingRadioButton)
        tblDBGroup.Location = New System.Drawing.Point(tblDBGroup.Location.X, rbtnDatabase.Location.Y + rbtnDatabase.Size.Height + offsetFromExistingRadioButton)
        ' Reads the radio state set in the constructor; only the active source is populated and
        ' enabled, and the other stays disabled.
        If Me.rbtnWebServices.Checked Then
            PopulateWebServicesGroup()
            Me.tblDBGroup.Enabled = False
            Me.wsSPGroup.Enabled = True
        Else
            PopulateTableDatabaseGroup()
            Me.tblDBGroup.Enabled = True
            Me.wsSPGroup.Enabled = False
        End If

    End Sub

    Private Sub PopulateWebServicesGroup()
        Me.wsSPGroup.InitializeWSGroups()
        Return
    End Sub

    Private Sub PopulateTableDatabaseGroup()
        Me.tblDBGroup.InitializeServerList()
        Return
    End Sub

    ''' <summary>
    ''' Called only from the constructor; calling it again would attach each handler a second time.
    ''' </summary>
    Private Sub CustomizeTableDatabaseGroup()
        Dim strInfoTipServer As String = "Select the server hosting Microsoft SharePoint database (Usually ends with '\OfficeServers')."
        Dim strInfoTipDB As String = "Select the database containing your hosting Microsoft SharePoint web application's content."
        Dim strInfoTipWebsTable As String = "Select the table that contains your SharePoint web application's sites (usually 'Webs')."
        Dim strInfoTipGroupsTable As String = "Select the table that contains your SharePoint web application's groups (usually 'Groups')."

        tblDBGroup.InfoTipWebsTable.InfoText = strInfoTipWebsTable
        tblDBGroup.InfoTipGroupsTable.InfoText = strInfoTipGroupsTable

        tblDBGroup.lblDatabase.UseMnemonic = True
        tblDBGroup.lblDatabase.UseMnemonic = True
        tblDBGroup.lblWebsTable.UseMnemonic = True

        'Add handler for selindexchanged of Combobox of Table/Views for both Groups & Webs table combobox, Database Combobox and Server Combobox

        AddHandler tblDBGroup.cmbGroupsTable.SelectedIndexChanged, New EventHandler(AddressOf Me.tblDBGroup_cmbGroupsTable_SelectedIndexChanged)
        AddHandler tblDBGroup.cmbWebsTable.SelectedIndexChanged, New EventHandler(AddressOf Me.tblDBGroup_cmbWebsTable_SelectedIndexChanged)
        AddHandler tblDBGroup.cmbDatabase.SelectedIndexChanged, New EventHandler(AddressOf Me.tblDBGroup_cmbDatabase_SelectedIndexChanged)
        AddHandler tblDBGroup.cmbServers.SelectedIndexChanged, New EventHandler(AddressOf Me.tblDBGroup_cmbServer_SelectedIndexChanged)
        AddHandler wsSPGroup.cbxUrls.SelectedIndexChanged, New EventHandler(AddressOf Me.wsSPGroup_cmbCbxUrls_SelectedIndexChanged)
    End Sub

    ''' <summary>
    ''' Clears the URL error marker on any new selection, with no check of the chosen URL.
    ''' </summary>
    Private Sub wsSPGroup_cmbCbxUrls_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        errProvider.SetError(wsSPGroup.cbxUrls, "")
    End Sub

    ''' <summary>
    ''' Shows the wait cursor while the group control handles the new table; the error marker is
    ''' cleared only when that call returns True.
    ''' </summary>
    Private Sub tblDBGroup_cmbGroupsTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        If tblDBGroup.OnCmbGroupsTable_SelectedIndexChanged(True) Then
            errProvider.SetError(tblDBGroup.cmbGroupsTable, "")
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub tblDBGroup_cmbWebsTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Cursor = Cursors.WaitCursor
        If tblDBGroup.OnCmbWebsTable_SelectedIndexChanged(True) Then
            errProvider.SetError(tblDBGroup.cmbWebsTable, "")
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Unlike the table handlers, no wait cursor is shown while the server change is handled.
    ''' </summary>
    Private Sub tblDBGroup_cmbServer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If tblDBGroup.OnCmbServer_SelectedIndexChanged() Then
            errProvider.SetError(tblDBGroup.cmbServers, "")
        End If
    End Sub

    Private Sub tblDBGroup_cmbDatabase_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If tblDBGroup.On_CmbDatabase_SelectedIndexChanged(True) Then
            errProvider.SetError(tblDBGroup.cmbDatabase, "")
        End If
    End Sub
    ''' <summary>
    ''' Stores the source choice first, then saves connections only for the chosen source; the other
    ''' source's connections are left untouched.
    ''' </summary>
    Public Sub SaveSettings(ByVal e As System.ComponentModel.CancelEventArgs)
        DesignerSettings.Current.WebServicesForSPSelected = WebServicesSelected
        If WebServicesSelected Then
            If wsSPGroup IsNot Nothing Then
                Me.wsSPGroup.SaveSpConnections()
            End If
        Else
            If tblDBGroup IsNot Nothing Then
                tblDBGroup.SaveSPConnections()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each failure sets e.Cancel and returns at once, so SitesGroups is published only at the end
    ''' of a run with no failure.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)

        Dim fieldsNotSelected As Boolean = False
        Dim strErrorMessage As String = ""
        Dim strMessageBoxErrorMessage As String = "Please select values for all fields in Roles step."
        Dim strMessageBoxErrorTitle As String = "Missing Fields"

        If rbtnWebServices.Checked Then
            ' Clears any marker from an earlier attempt before ValidateSettings runs; on failure
            ' this method shows no message box of its own.
            errProvider.SetError(wsSPGroup.cbxUrls, "")

            If Not wsSPGroup.ValidateSettings(MaxItems, Filter) Then
                e.Cancel = True 'On Error just return
                Return
            End If
            wsSPGroup.UpdateSpConnections()
            ' After a successful web-services check, Step3 is told not to force its roles tree to
            ' rebuild.
            If SecurityWizard.isInWizard Then
                Dim secWizard As SecurityWizard = CType(Wizard, SecurityWizard)
                Dim pgSecStep As DesignerUI.PagesSecurityStep = CType(secWizard.GetStep("Step3"), PagesSecurityStep)
                pgSecStep.ForceInitializeOfRolesTree = False
            End If

            Me._siteGroupsTable = wsSPGroup.SiteGroupsTable
        Else
            'Check if database or server is not selected
            If (Not tblDBGroup.cmbDatabase.SelectedItem Is Nothing) Then
                ' A selection whose Value is empty and whose Info is Nothing counts as no
                ' selection and falls through to the error below, as does a missing selection.
                If CType(tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Value = "" AndAlso CType(tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Info Is Nothing Then
                Else
                    'Check if database is not from dtabase name list
                    If CType(tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Value <> "--------------------------------------------web applications--------------------------------------------" AndAlso CType(tblDBGroup.cmbDatabase.SelectedItem, RichListItem).Value <> "--------------------------------------------other databases---------------------------------------------" Then
                        ' Only a real database entry jumps past the error; the two dashed entries
                        ' are list headers and fall through to it.
                        GoTo check_db_selection
                    End If
                End If
            End If
            'set error message
            Me.errProvider.SetError(Me.tblDBGroup.cmbDatabase, "Please select a value.")
            ' Reached when the database combo has no selection, a blank entry or a header entry.
            strErrorMessage = "Please select a valid database."
            strMessageBoxErrorTitle = "Invalid Database"
            'Display error message to alert user
            System.Windows.Forms.MessageBox.Show(strErrorMessage, strMessageBoxErrorTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            e.Cancel = True
            'there is no point in executing further logic
            'going on, so exiting
            Return

' Clears both table markers first so that markers from an earlier attempt don't linger after the
' tables are fixed.
check_db_selection:
            Me.errProvider.SetError(Me.tblDBGroup.cmbGroupsTable, "")
            Me.errProvider.SetError(Me.tblDBGroup.cmbWebsTable, "")
            Dim groupsTable As RichListItem = Me.tblDBGroup.GroupsTable
            Dim groupsTableName As String = ""
            Dim websTable As RichListItem = Me.tblDBGroup.WebsTable
            Dim websTableName As String = ""
            ' A missing selection leaves the name as "", which the checks below treat the same as
            ' the placeholder text.
            If groupsTable IsNot Nothing Then
                groupsTableName = groupsTable.Text
            End If
            If websTable IsNot Nothing Then
                websTableName = websTable.Text
            End If

            ' Both tables are checked before returning so both markers can show at once;
            ' GroupsWebsVisible(True) makes a hidden combo visible so its marker can be seen.
            If groupsTableName = "" OrElse groupsTableName = "<Please select a table>" Then
                If Not Me.tblDBGroup.cmbGroupsTable.Visible Then
                    Me.tblDBGroup.GroupsWebsVisible(True)
                End If
                Me.errProvider.SetError(Me.tblDBGroup.cmbGroupsTable, "Please select a value.")
                fieldsNotSelected = True
            ElseIf Not Me.tblDBGroup.ValidateGroupsTable() Then
                'CheckIfSelectedTableHasSiteIDAndGroupAndUserTitle
                If Not Me.tblDBGroup.cmbGroupsTable.Visible Then
                    Me.tblDBGroup.GroupsWebsVisible(True)
                End If
                strErrorMessage = "Selected Groups table does not have SiteId or Title fields."
                Me.errProvider.SetError(Me.tblDBGroup.cmbGroupsTable, strErrorMessage)
                fieldsNotSelected = True
                ' The groups error replaces the default box message; an empty-selection failure
                ' keeps the default "Please select values..." text.
                strMessageBoxErrorMessage = strErrorMessage
                strMessageBoxErrorTitle = "Invalid Table, View, or Query"
            End If
            If websTableName = "" OrElse websTableName = "<Please select a table>" Then
                If Not Me.tblDBGroup.cmbWebsTable.Visible Then
                    Me.tblDBGroup.GroupsWebsVisible(True)
                End If
                Me.errProvider.SetError(Me.tblDBGroup.cmbWebsTable, "Please select a value.")
                fieldsNotSelected = True
            ElseIf Not Me.tblDBGroup.ValidateWebsTable() Then
                'CheckIfSelectedTableHasSiteIDAndGroupAndUserTitle
                If Not Me.tblDBGroup.cmbWebsTable.Visible Then
                    Me.tblDBGroup.GroupsWebsVisible(True)
                End If
                strErrorMessage = "Selected Webs table does not have SiteId, FullUrl or ParentWebId fields."
                Me.errProvider.SetError(Me.tblDBGroup.cmbWebsTable, strErrorMessage)
                fieldsNotSelected = True
                ' Appends rather than replaces: an empty groups table plus an invalid webs table
                ' gives the default text followed by the webs error, and two invalid tables give
                ' both error texts joined by a space.
                strMessageBoxErrorMessage &= " " & strErrorMessage
                strMessageBoxErrorTitle = "Invalid Table, View, or Query"
            End If

            If fieldsNotSelected Then
                System.Windows.Forms.MessageBox.Show(strMessageBoxErrorMessage, strMessageBoxErrorTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                e.Cancel = True
                Return
            End If

            ' When UpdateSPConnections returns False and the step runs inside the wizard, Step3 is
            ' told to rebuild its roles tree.
            If Not Me.tblDBGroup.UpdateSPConnections() Then
                If SecurityWizard.isInWizard Then
                    Dim secWizard As SecurityWizard = CType(Wizard, SecurityWizard)
                    Dim pgSecStep As DesignerUI.PagesSecurityStep = CType(secWizard.GetStep("Step3"), PagesSecurityStep)
                    pgSecStep.ForceInitializeOfRolesTree = True
                End If
            End If

            ' Nothing or a table with no keys cancels the step and marks both table combos,
            ' because the result can't show which of the two tables lacks the data.
            Me._siteGroupsTable = tblDBGroup.PopulateSiteGroupsTable(MaxItems, Filter)
            If Me._siteGroupsTable Is Nothing OrElse Me._siteGroupsTable.Keys.Count = 0 Then
                strErrorMessage = "Selected Webs or Groups table does not have required groups / sites information."
                If Not Me.tblDBGroup.cmbWebsTable.Visible OrElse Not Me.tblDBGroup.cmbGroupsTable.Visible Then
                    Me.tblDBGroup.GroupsWebsVisible(True)
                End If
                Me.errProvider.SetError(Me.tblDBGroup.cmbWebsTable, strErrorMessage)
                Me.errProvider.SetError(Me.tblDBGroup.cmbGroupsTable, strErrorMessage)
                strMessageBoxErrorTitle = "Invalid Table, View, or Query"
                System.Windows.Forms.MessageBox.Show(strErrorMessage, strMessageBoxErrorTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                e.Cancel = True 'On Error just return
                Return
            End If
        End If
        If Not e.Cancel Then
            ' Publishes the result through the shared SPSecuritySettings.SitesGroups property for
            ' use outside this step.
            SPSecuritySettings.SitesGroups = Me._siteGroupsTable
        End If

    End Sub

    ''' <summary>
    ''' Switches the stored choice and repopulates the database group; the enable states are set by
    ''' the web-services handler, which runs when the assignment below unchecks that button.
    ''' </summary>
    Private Sub rbtnDatabase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnDatabase.CheckedChanged
        If _locked Then
            Return
        End If
        If rbtnDatabase.Checked Then
            _webServicesSelected = False
            PopulateTableDatabaseGroup()
            rbtnWebServices.Checked = False
        End If
    End Sub

    Private Sub rbtnWebServices_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnWebServices.CheckedChanged
        If _locked Then
            Return
        End If
        ' Flips Step3's flag on every state change of this button; each switch of source changes
        ' this button's state once, so the flag flips once per switch.
        If SecurityWizard.isInWizard Then
            Dim secWizard As SecurityWizard = CType(Wizard, SecurityWizard)
            Dim pgSecStep As DesignerUI.PagesSecurityStep = CType(secWizard.GetStep("Step3"), PagesSecurityStep)
            pgSecStep.ForceInitializeOfRolesTree = Not pgSecStep.ForceInitializeOfRolesTree
        End If
        If rbtnWebServices.Checked Then
            _webServicesSelected = True
            PopulateWebServicesGroup()
            Me.wsSPGroup.Enabled = True
            Me.tblDBGroup.Enabled = False
            ' Setting this to False raises the database handler, which does nothing because it
            ' acts only when its button is checked.
            rbtnDatabase.Checked = False
        Else
            Me.wsSPGroup.Enabled = False
            Me.tblDBGroup.Enabled = True
        End If
    End Sub
End Class
End Namespace
