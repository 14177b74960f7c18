' A control that wraps a server, database and table picker and adds a field combo box filled from
' the chosen table, with RichListItem as the item type for those combo boxes. Callers start it
' through one of the StartPopulatingDBTblFldGrp overloads, which first attach handlers to the
' picker's three combo boxes and then ask the picker to fill its lists, either from a schema
' manager or from a preselected server and database. A server or database change empties and
' disables the field list before the picker reloads. A table change fills the field list from the
' picker's Fields when the picker reports a table, and any field selection change raises
' FieldHasChanged.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Configuration


Friend Class RichListItem

    ' This class exists for the purpose of filling a combobox
    ' with info and displaying only item.text, while getting item.value
    ' from selections.

    Private _text As String
    Private _value As String
    Private _info As Object

    Friend ReadOnly Property Text() As String
        Get
            Return _text
        End Get
    End Property

    Friend ReadOnly Property Value() As String
        Get
            Return _value
        End Get
    End Property

    ''' <summary>
    ''' The combo box shows ToString, so a table unique name is shown as schema and table text while
    ''' any other Text, such as a field name, is shown as it stands.
    ''' </summary>
    Public Overrides Function ToString() As String
        If TableNamingManager.IsTableUniqueName(Me.Text) Then
            Return TableNamingManager.GetSchemaAndTableDisplayText(Me.Text, True)
        Else
            Return Me.Text
        End If
    End Function

    Friend Sub New(ByVal Text As String, ByVal Value As String, ByVal info As Object)
        _text = Text
        _value = Value
        _info = info
    End Sub

    Friend ReadOnly Property Info() As Object
        Get
            Return _info
        End Get
    End Property

    ''' <summary>
    ''' Uses no instance state; it returns the index of the first item whose Text equals the
    ''' argument, or -1. Every item in cb must be a RichListItem, or the For Each cast throws.
    ''' </summary>
    Friend Function FindByText(ByVal cb As ComboBoxToolTip, ByVal text As String) As Integer
        For Each item As RichListItem In cb.Items
            If item.Text = text Then
                Return cb.Items.IndexOf(item)
            End If
        Next
        Return -1
    End Function

End Class

Friend Class DatabaseTableFieldGroup

    ''' <summary>
    ''' Always item 0 after PopulateFieldList, and the fallback target of SelectField.
    ''' </summary>
    Friend Const please_select_field As String = "<Please select a field>"
    ''' <summary>
    ''' Read only when a StartPopulatingDBTblFldGrp overload runs, so setting NeedToAddQuery
    ''' afterwards does not change a population already started.
    ''' </summary>
    Private _needtoAddQuery As Boolean = True
    ''' <summary>
    ''' Holds the cursor from StartEdit until EndEdit restores it.
    ''' </summary>
    Private _currentCursor As Cursor

    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(DatabaseTableFieldGroup))
        ' Delays are in milliseconds: half a second before the tip shows and five seconds before
        ' it hides.
        Me.InfoTipField.AutomaticDelay = 500
        Me.InfoTipField.AutoPopDelay = 5000
        Me.InfoTipField.Image = CType(resources.GetObject("InfoTipField.Image"), System.Drawing.Image)

        Me.InfoTipField.InfoText = "You may wish to require users to sign in before accessing certain areas of this application." + Microsoft.VisualBasic.ControlChars.CrLf + "To require sign in, select the table that contains your list of users. "
        Me.InfoTipField.InitialDelay = 500
        Me.tblDBGroup.AddSvrDlg = Nothing
    End Sub

    Private Sub PopulateDBTableGrp(ByVal schemaManager As SchemaManager, ByVal needQuery As Boolean)
        Me.tblDBGroup.InitializeServerList(schemaManager, needQuery, Nothing, Nothing)
    End Sub

    Private Sub PopulateDBTableGrp(ByVal schemaManager As SchemaManager, ByVal needQuery As Boolean, ByVal DatabaseConns() As DatabaseConnection, ByVal serversMap As Hashtable)
        Me.tblDBGroup.InitializeServerList(schemaManager, needQuery, DatabaseConns, serversMap)
    End Sub

    Private Sub PopulateDBTableGrp(ByVal server As RichListItem, ByVal database As RichListItem, ByVal needQuery As Boolean, Optional ByVal aliasList As ArrayList = Nothing, Optional ByVal tableToPreSelect As String = Nothing, Optional ByVal validTablesForLeft As ArrayList = Nothing, Optional ByVal dataSource As String = Nothing, Optional ByVal dataSourceFields As ArrayList = Nothing)
        Me.tblDBGroup.InitializeWithGivenSvrAndDB( _
            server, database, needQuery, aliasList, tableToPreSelect, validTablesForLeft, dataSource, dataSourceFields)
    End Sub

    Friend Property NeedToAddQuery() As Boolean
        Get
            Return _needtoAddQuery
        End Get
        Set(ByVal value As Boolean)
            _needtoAddQuery = value
        End Set
    End Property

    ''' <summary>
    ''' Differs from TableSelectedState only in Enabled; both drop every field item.
    ''' </summary>
    Private Sub NoTableSelectedState()
        Me.cmbField.Items.Clear()
        Me.cmbField.Enabled = False
    End Sub

    Private Sub TableSelectedState()
        Me.cmbField.Items.Clear()
        Me.cmbField.Enabled = True
    End Sub

    ''' <summary>
    ''' Handlers are added on every call and never removed here, so a second
    ''' StartPopulatingDBTblFldGrp call on the same instance makes each selection change run its
    ''' handler twice.
    ''' </summary>
    Private Sub CustomizeDBTableGrp()
        AddHandler Me.tblDBGroup.cmbServers.SelectedIndexChanged, AddressOf On_CmbServer_SelectedIndexChanged
        AddHandler Me.tblDBGroup.cmbDatabase.SelectedIndexChanged, AddressOf On_CmbDatabase_SelectedIndexChanged
        AddHandler Me.tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf On_CmbTable_SelectedIndexChanged
    End Sub

    Private Sub On_CmbServer_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The field list is emptied before the picker reloads, so fields of the previous table
        ' never stay visible.
        NoTableSelectedState()
        Me.tblDBGroup.OnCmbServer_SelectedIndexChanged()
    End Sub

    Private Sub On_CmbDatabase_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        NoTableSelectedState()
        Me.tblDBGroup.On_CmbDatabase_SelectedIndexChanged(True)
    End Sub

    ''' <summary>
    ''' FindStringExact matches displayed text without regard to case. For example, "Email" missing
    ''' from [placeholder, Id] gives index 0. When the list is empty, both lookups give -1, which
    ''' clears the selection.
    ''' </summary>
    Friend Function SelectField(ByVal fieldName As String) As Integer
        Dim index As Integer = Me.cmbField.FindStringExact(fieldName)
        If index < 0 Then
            index = Me.cmbField.FindStringExact(please_select_field)
        End If
        Me.cmbField.SelectedIndex = index
        Return index
    End Function

    ''' <summary>
    ''' The picker's result tells whether a table is now selected. Any exception is swallowed, and
    ''' the Finally block still restores the cursor and layout and ends the update.
    ''' </summary>
    Private Sub On_CmbTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.StartEdit()
            Me.cmbField.BeginUpdate()
            If Me.tblDBGroup.OnCmbTable_SelectedIndexChanged(True) Then
                Me.TableSelectedState()
                Me.PopulateFieldList(Me.tblDBGroup.Fields, Me.cmbField)
            Else
                Me.NoTableSelectedState()
            End If

        Catch ex As Exception
            ' Ignore
        Finally
            Me.cmbField.EndUpdate()
            Me.EndEdit()
        End Try
    End Sub

    ''' <summary>
    ''' Works on the passed instance, not Me. Each hidden label's combo box moves to the label's old
    ''' position to take its space.
    ''' </summary>
    Friend Sub HideLabelsInDBTblFieldGrp(ByVal DBTableFieldGrp As DatabaseTableFieldGroup, ByVal hideLabels As Boolean, ByVal hideMoreButton As Boolean, ByVal hideInfoTips As Boolean)
        If hideLabels Then
            Dim ptServers As Point = DBTableFieldGrp.tblDBGroup.lblServers.Location
            Dim ptDatabase As Point = DBTableFieldGrp.tblDBGroup.lblDatabase.Location
            Dim ptTable As Point = DBTableFieldGrp.tblDBGroup.lblTable.Location
            Dim ptField As Point = DBTableFieldGrp.lblField.Location
            DBTableFieldGrp.tblDBGroup.lblServers.Visible = False
            DBTableFieldGrp.tblDBGroup.lblDatabase.Visible = False
            DBTableFieldGrp.tblDBGroup.lblTable.Visible = False
            DBTableFieldGrp.lblField.Visible = False
            DBTableFieldGrp.tblDBGroup.cmbServers.Location = ptServers
            DBTableFieldGrp.tblDBGroup.cmbDatabase.Location = ptDatabase
            DBTableFieldGrp.tblDBGroup.cmbTable.Location = ptTable
            DBTableFieldGrp.cmbField.Location = ptField
        End If
        If hideMoreButton Then
            DBTableFieldGrp.tblDBGroup.btnMore.Visible = False
        End If
        If hideInfoTips Then
            DBTableFieldGrp.tblDBGroup.InfoTipTable.Visible = False
            DBTableFieldGrp.InfoTipField.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Must be paired with EndEdit. A nested call would overwrite the saved cursor with the wait
    ''' cursor.
    ''' </summary>
    Private Sub StartEdit()
        _currentCursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Me.SuspendLayout()
    End Sub

    Private Sub EndEdit()
        Me.Cursor = _currentCursor
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' fieldNames must hold OptionValuePair items. The placeholder is added first, so Add returns 0
    ''' and that is the default selection.
    ''' </summary>
    Private Sub PopulateFieldList(ByVal fieldNames As ArrayList, ByVal fieldListCtl As Designer.ComboBoxToolTip, Optional ByVal ExcludeInvalidDataTypes As Boolean = False)
        fieldListCtl.Items.Clear()
        Dim pleaseSelectItem As New RichListItem(please_select_field, please_select_field, Nothing)
        Dim selectedIndex As Integer = fieldListCtl.Items.Add(pleaseSelectItem)
        If (fieldNames.Count > 0) Then
            ' Sorting follows the main form's alphabetize menu check and is done with
            ' ArrayList.Sort before any item is added.
            If DirectCast( _
                            DirectCast( _
                                    GalvaVik.DesignerUI.Main.MainForm.Instance, _
                                    GalvaVik.DesignerUI.Main.MainForm).miView_DisplayAlphabetized, _
                            System.Windows.Forms.MenuItem).Checked Then
                'Sort it
                fieldNames.Sort()
            End If
            For Each ov As OptionValuePair In fieldNames
                ' The flag defaults to False and the shown caller does not pass it, so normally
                ' every name is added.
                If Not ExcludeInvalidDataTypes OrElse TableSchemaManager.IsValidColumnName(ov.display) Then
                    fieldListCtl.Items.Add(New RichListItem(ov.display, ov.display, Nothing))
                End If
            Next
        End If
        ' Auto-selects only when exactly one name came in and it survived filtering. [Id] gives
        ' [placeholder, Id] and index 1, while two names stay on the placeholder. The test counts
        ' input names, so three names filtered down to one are not auto-selected.
        If (fieldNames.Count = 1 AndAlso fieldListCtl.Items.Count > 1) Then
            selectedIndex = 1
        End If
        ' Setting the index raises SelectedIndexChanged, so filling the list also raises
        ' FieldHasChanged.
        fieldListCtl.SelectedIndex = selectedIndex
    End Sub

    Friend Sub StartPopulatingDBTblFldGrp(ByVal schemaManager As SchemaManager)
        CustomizeDBTableGrp()
        PopulateDBTableGrp(schemaManager, Me._needtoAddQuery)
    End Sub

    Friend Sub StartPopulatingDBTblFldGrp(ByVal schemaManager As SchemaManager, ByVal DatabaseConns() As DatabaseConnection, ByVal DBServersMap As Hashtable)
        CustomizeDBTableGrp()
        PopulateDBTableGrp(schemaManager, Me._needtoAddQuery, DatabaseConns, DBServersMap)
    End Sub

    ''' <summary>
    ''' Carries no arguments; listeners read the field combo box themselves.
    ''' </summary>
    Friend Delegate Sub FieldHasChangedEventHandler()
    Friend Event FieldHasChanged As FieldHasChangedEventHandler

    Friend Sub StartPopulatingDBTblFldGrp(ByVal serverToPreSelect As RichListItem, ByVal databaseToPreSelect As RichListItem)
        CustomizeDBTableGrp()
        PopulateDBTableGrp(serverToPreSelect, databaseToPreSelect, Me._needtoAddQuery)
    End Sub

    ''' <summary>
    ''' Passes the preselected server and database plus the alias, preselected table, left-table,
    ''' data source and data source field inputs through to the picker unchanged.
    ''' </summary>
    Friend Sub StartPopulatingDBTblFldGrp(
        ByVal serverToPreSelect As RichListItem,
        ByVal databaseToPreSelect As RichListItem,
        ByVal aliasList As ArrayList,
        ByVal tableToPreSelect As String,
        ByVal validTablesForLeft As ArrayList,
        ByVal dataSource As String,
        ByVal dataSourceFields As ArrayList)
        CustomizeDBTableGrp()
        PopulateDBTableGrp(
            serverToPreSelect,
            databaseToPreSelect,
            Me._needtoAddQuery,
            aliasList,
            tableToPreSelect,
            validTablesForLeft,
            dataSource,
            dataSourceFields)
    End Sub

    ''' <summary>
    ''' Fires for user picks, for SelectField and for programmatic refills alike.
    ''' </summary>
    Private Sub cmbField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbField.SelectedIndexChanged
        RaiseEvent FieldHasChanged()
    End Sub

End Class
