' One row of a table-properties editor for a single column. Initialization puts database values in
' labels and editable UI values in text boxes. For a changed column it also compares against the
' database copy, adding a tooltip and a panel border for each property that differs.
' ValidationTypeChanged shows or hides the visible-width box for a validation type. ValidateRow
' checks that box, and SaveRow writes the trimmed entries back into the ColumnDefinition, storing
' widths and names that equal their derived values as the default marker. _columnAction and
' _validationType, set at initialization, steer the later calls.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI.TableProperties
Friend Class TablePropertiesDisplayRow
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Migration action given at initialization; ValidationTypeChanged reads it so Add and Rename
    ''' rows keep the width box hidden.
    ''' </summary>
    Private _columnAction As ColumnSchemaChanges.MigrationAction
    ''' <summary>
    ''' Validation type in effect: first the column's Type, later whatever ValidationTypeChanged
    ''' receives; ValidateRow passes it to IsVisibleWidthRequired.
    ''' </summary>
    Private _validationType As String
    ''' <summary>
    ''' Owns the ToolTip objects created for difference hints; replaced and disposed on each
    ''' MyInitialize call and disposed again when the control is disposed.
    ''' </summary>
    Private _toolTipContainer As System.ComponentModel.Container

    ''' <summary>
    ''' The designer controls must exist before MyInitialize, since MyInitialize writes straight
    ''' into them.
    ''' </summary>
    Friend Sub New(ByVal tableInfo As TableSchemaManager, _
                   ByVal column As ColumnDefinition, _
                   ByVal columnInDatabase As ColumnDefinition, _
                   ByVal columnAction As ColumnSchemaChanges.MigrationAction)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        MyInitialize(tableInfo, column, columnInDatabase, columnAction)
    End Sub

    ''' <summary>
    ''' Set from the column's UniqueName during initialization; empty until then.
    ''' </summary>
    Private _uniqueName As String = ""

    Friend Property UniqueName() As String
        Get
            Return _uniqueName
        End Get
        Set(ByVal Value As String)
            _uniqueName = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills the row from column; columnInDatabase is read only when columnAction is Change, where
    ''' it is dereferenced for every comparison.
    ''' </summary>
    Friend Sub MyInitialize(ByVal tableInfo As TableSchemaManager, _
                   ByVal column As ColumnDefinition, _
                   ByVal columnInDatabase As ColumnDefinition, _
                   ByVal columnAction As ColumnSchemaChanges.MigrationAction)
        UniqueName = column.UniqueName
        _columnAction = columnAction
        _validationType = column.Type

        lblDBDisplayName.Text = column.UniqueName
        lblDBMaximumWidth.Text = column.LengthSet
        lblDBDefaultValue.Text = column.DBDefaultValue
        tbxDefaultValue.Text = column.DefaultValue
        ' The default value box is hidden for identity or database-computed columns; the
        ' Add/Rename branch below hides it as well.
        tbxDefaultValue.Visible = Not column.Identity And Not column.ComputedInDataBase

        ' set display names.
        If column.DefaultUiName = "%LANRODEX_DEFAULT%" Then
            ' A display name holding the default marker is shown as the name derived from the
            ' unique name, the same rule SaveRow reverses when saving.
            tbxDisplayName.Text = CommonUtils.ConvertDBNameToUIName(column.UniqueName, True)
        Else
            tbxDisplayName.Text = column.DefaultUiName
        End If

        ' Set visible widths.
        ' If no visible width was specified, use the original column length (without decimal places).
        Dim lengthSetWithoutDecimals As String = column.LengthSet
        ' Cut any decimal part, e.g. LengthSet "18.2" gives "18"; a LengthSet without a dot stays
        ' whole.
        If (column.LengthSet.IndexOf(".") >= 0) Then lengthSetWithoutDecimals = column.LengthSet.Substring(0, column.LengthSet.IndexOf("."))

        If (column.VisibleWidth = "%LANRODEX_DEFAULT%") Then
            tbxMaximumWidth.Text = lengthSetWithoutDecimals
        Else
            tbxMaximumWidth.Text = column.VisibleWidth
        End If

        ' If this is a XXXWidth column, add a thousands separator.
        If tbxMaximumWidth.Text <> "" And tbxMaximumWidth.Text.IndexOf(".") < 0 Then
            Dim widthValue As Long
            widthValue = Long.Parse(tbxMaximumWidth.Text)
            tbxMaximumWidth.Text = HTMLBuilder.HTMLEncode(widthValue.ToString("#,#"))
        End If
        ' Same grouping for the read-only database width label, which is display only.
        If lblDBMaximumWidth.Text <> "" And lblDBMaximumWidth.Text.IndexOf(".") < 0 Then
            Dim dbWidthValue As Long
            dbWidthValue = Long.Parse(lblDBMaximumWidth.Text)
            lblDBMaximumWidth.Text = HTMLBuilder.HTMLEncode(dbWidthValue.ToString("#,#"))
        End If

        ' A fresh container for each call, so tooltips from an earlier initialization are disposed
        ' instead of staying attached.
        Dim compMgr As New System.ComponentModel.Container
        If Not _toolTipContainer Is Nothing Then _toolTipContainer.Dispose()
        _toolTipContainer = compMgr
        TabUtils.MarkColumn(columnAction, picRelink)
        ' Only a Change row compares against the database copy; each differing property gets a
        ' tooltip with both values and a border on its panel.
        If (columnAction = ColumnSchemaChanges.MigrationAction.Change) Then

            If column.DisplayName <> columnInDatabase.DisplayName Then
                Dim t As New ToolTip(compMgr)
                t.SetToolTip(lblDBDisplayName, TabUtils.RelinkDescription("Database field name", column.DisplayName, columnInDatabase.DisplayName))

                Me.pnlDisplayName.BorderStyle = BorderStyle.FixedSingle
            End If

            ' Resolve the default marker on both sides before comparing, so a marker and an equal
            ' derived name do not count as a difference.
            Dim uiNameCurrent As String = column.DefaultUiName
            Dim uiNameInDatabase As String = columnInDatabase.DefaultUiName
            If column.DefaultUiName = "%LANRODEX_DEFAULT%" Then
                uiNameCurrent = CommonUtils.ConvertDBNameToUIName(column.UniqueName, True)
            End If
            If columnInDatabase.DefaultUiName = "%LANRODEX_DEFAULT%" Then
                uiNameInDatabase = CommonUtils.ConvertDBNameToUIName(columnInDatabase.UniqueName, True)
            End If

            If uiNameCurrent <> uiNameInDatabase Then
                Dim t As New ToolTip(compMgr)
                t.SetToolTip(tbxDisplayName, TabUtils.RelinkDescription("User interface column name", uiNameCurrent, uiNameInDatabase))

                Me.pnlDisplayName.BorderStyle = BorderStyle.FixedSingle
            End If


            If column.LengthSet <> columnInDatabase.LengthSet Then
                Dim t As New ToolTip(compMgr)
                t.SetToolTip(lblDBMaximumWidth, TabUtils.RelinkDescription("Database field width", column.LengthSet, columnInDatabase.LengthSet))

                Me.pnlWidth.BorderStyle = BorderStyle.FixedSingle
            End If

            ' Widths are compared the same way the text box is filled: a default marker becomes
            ' the length without decimals, so a marker with LengthSet "10.2" equals an explicit
            ' "10".
            Dim columnWidth As String = column.VisibleWidth
            Dim columnWidthInDatabase As String = columnInDatabase.VisibleWidth
            lengthSetWithoutDecimals = column.LengthSet
            If (column.LengthSet.IndexOf(".") >= 0) Then lengthSetWithoutDecimals = column.LengthSet.Substring(0, column.LengthSet.IndexOf("."))
            If (column.VisibleWidth = "%LANRODEX_DEFAULT%") Then
                columnWidth = lengthSetWithoutDecimals
            End If
            lengthSetWithoutDecimals = columnInDatabase.LengthSet
            If (columnInDatabase.LengthSet.IndexOf(".") >= 0) Then lengthSetWithoutDecimals = columnInDatabase.LengthSet.Substring(0, columnInDatabase.LengthSet.IndexOf("."))
            If (columnInDatabase.VisibleWidth = "%LANRODEX_DEFAULT%") Then
                columnWidthInDatabase = lengthSetWithoutDecimals
            End If

            If columnWidth <> columnWidthInDatabase Then
                Dim t As New ToolTip(compMgr)
                t.SetToolTip(tbxMaximumWidth, TabUtils.RelinkDescription("User interface visible width", columnWidth, columnWidthInDatabase))

                Me.pnlWidth.BorderStyle = BorderStyle.FixedSingle
            End If

            If column.DBDefaultValue <> columnInDatabase.DBDefaultValue Then
                Dim t As New ToolTip(compMgr)
                t.SetToolTip(lblDBDefaultValue, TabUtils.RelinkDescription("Database default value", column.DBDefaultValue, columnInDatabase.DBDefaultValue))

                Me.pnlDefaultValue.BorderStyle = BorderStyle.FixedSingle
            End If

            If column.DefaultValue <> columnInDatabase.DefaultValue Then
                Dim t As New ToolTip(compMgr)
                t.SetToolTip(tbxDefaultValue, TabUtils.RelinkDescription("User interface default value", column.DefaultValue, columnInDatabase.DefaultValue))

                Me.pnlDefaultValue.BorderStyle = BorderStyle.FixedSingle
            End If
        End If

        TabUtils.MarkColumn(columnAction, picRelink)

        ' The combo becomes visible only when the Add/Rename branch finds at least one schema
        ' column.
        cmbDisplayName.Visible = False
        Select Case _columnAction
            ' Added or renamed rows hide the editable boxes and instead offer the schema's columns
            ' as a rename source.
            Case ColumnSchemaChanges.MigrationAction.Add, _
                ColumnSchemaChanges.MigrationAction.Rename
                tbxDefaultValue.Visible = False
                tbxDisplayName.Visible = False
                tbxMaximumWidth.Visible = False
                tbxMaximumWidth.Enabled = False
                pnlRelink.BackColor = System.Drawing.SystemColors.ControlDark

                Dim xtd As XmlTableDefinition = tableInfo.TableDefintionAccordingToSchema
                Dim columns As ColumnDefinition() = xtd.GetColumns
                Dim firstColumn As Boolean = True
                cmbDisplayName.SuspendLayout()
                cmbDisplayName.Items.Clear()
                For Each currentColumn As ColumnDefinition In columns
                    ' The placeholder item is added once, ahead of the first column, and selected.
                    If firstColumn Then
                        firstColumn = False
                        cmbDisplayName.Items.Add _
                            (New Web.UI.WebControls.ListItem("<Renamed from>", "<Renamed from>"))
                        cmbDisplayName.Visible = True
                        cmbDisplayName.SelectedIndex = 0
                    End If

                    cmbDisplayName.Items.Add _
                        (New Web.UI.WebControls.ListItem(currentColumn.DisplayName, currentColumn.DisplayName))
                Next
                cmbDisplayName.ResumeLayout(False)
        End Select
        ' Applies the visible-width rule for the column's own types; for Add and Rename rows only
        ' _validationType changes.
        ValidationTypeChanged(column.DatabaseType, column.Type)
    End Sub

    ''' <summary>
    ''' For Add and Rename rows the width box stays hidden and disabled, as MyInitialize left it.
    ''' </summary>
    Friend Sub ValidationTypeChanged(ByVal databaseType As String, ByVal validationType As String)
        _validationType = validationType
        If _columnAction <> ColumnSchemaChanges.MigrationAction.Add And _columnAction <> ColumnSchemaChanges.MigrationAction.Rename Then
            ' Enabled follows visibility, so ValidateRow skips the width check whenever the box is
            ' hidden.
            tbxMaximumWidth.Visible = Designer.Designer.DoesVisibleWidthApply(validationType)
            tbxMaximumWidth.Enabled = tbxMaximumWidth.Visible

        End If
    End Sub

    ''' <summary>
    ''' Writes the row's edited width, UI name and default value into column and returns True.
    ''' </summary>
    Friend Function SaveRow(ByRef scmgr As SchemaManager, _
                  ByRef tableInfo As TableSchemaManager, _
                  ByRef column As ColumnDefinition, _
                  ByRef columnInDatabase As ColumnDefinition, _
                  ByVal columnAction As ColumnSchemaChanges.MigrationAction) As Boolean
        Dim displayName As String = ""
        ' Undoes the display formatting: separators, spaces and plus signs are removed, so "+1,234
        ' " becomes "1234".
        Dim maximumWidthValue As String = tbxMaximumWidth.Text.Replace(",", "").Replace(" ", "").Replace("+", "").Trim

        ' If this is the default visible width (i.e. without decimals), set field to default.
        Dim lengthSetWithoutDecimals As String = column.LengthSet
        If (column.LengthSet.IndexOf(".") >= 0) Then lengthSetWithoutDecimals = column.LengthSet.Substring(0, column.LengthSet.IndexOf("."))
        ' A width equal to the column length without decimals is saved as the default marker, so
        ' LengthSet "18.2" with an entry of "18" stores "%LANRODEX_DEFAULT%". Commas are removed first
        ' so "1,234" can match "1234".
        If (maximumWidthValue = lengthSetWithoutDecimals) Then
            maximumWidthValue = "%LANRODEX_DEFAULT%"
        End If

        column.VisibleWidth = maximumWidthValue
        displayName = tbxDisplayName.Text.Trim

        ' A name equal to the derived UI name is stored as the default marker, matching how
        ' MyInitialize displays a marker.
        If displayName = CommonUtils.ConvertDBNameToUIName(column.UniqueName, True) Then displayName = "%LANRODEX_DEFAULT%"
        column.DefaultUiName = displayName
        column.DefaultValue = tbxDefaultValue.Text.Trim

        Return True
    End Function

    Friend Function ValidateRow(ByRef scmgr As SchemaManager, _
                                ByRef tableInfo As TableSchemaManager, _
                                ByRef column As ColumnDefinition, _
                                ByRef columnInDatabase As ColumnDefinition, _
                                ByVal columnAction As ColumnSchemaChanges.MigrationAction) As Boolean
        ' A disabled width box (Add, Rename or a type without a visible width) passes unchecked.
        If Not Me.tbxMaximumWidth.Enabled Then Return True

        ' Same stripping as SaveRow, so formatted input like "1,200" is checked as "1200".
        Dim VisibleWidth As String = Me.tbxMaximumWidth.Text.Replace(",", "").Replace(" ", "").Replace("+", "")

        ' Validate XXXWidth.
        If VisibleWidth = "" Then
            If Designer.Designer.IsVisibleWidthRequired(column, Me._validationType) Then
                MessageBox.Show("Please specify a visible width for the " + column.DisplayName + " field.", "Missing Field", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.tbxMaximumWidth.Focus()
                Me.tbxMaximumWidth.Select()
                Return False
            End If
        Else
            ' Removing every digit leaves empty text only for pure digit strings; "12a" or "1.5"
            ' fall through to the invalid-width message.
            If VisibleWidth.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "").Replace("4", "").Replace("5", "").Replace("6", "").Replace("7", "").Replace("8", "").Replace("9", "") = "" Then
                Dim numericVisibleWidth As Integer = 0
                ' Digits alone can still overflow Integer, e.g. "99999999999", whose parse
                ' exception message is shown as out of range; "000" parses and reaches the zero
                ' check.
                Try
                    numericVisibleWidth = Integer.Parse(VisibleWidth)
                    If numericVisibleWidth <= 0 Then
                        MessageBox.Show("Please specify a visible width for the " + column.DisplayName + " that is greater than 0.", "Value Too Small", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.tbxMaximumWidth.Focus()
                        Me.tbxMaximumWidth.Select()
                        Return False
                    End If
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Value Out of Range", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.tbxMaximumWidth.Focus()
                    Me.tbxMaximumWidth.Select()
                    Return False
                End Try
            Else
                MessageBox.Show("Please specify a valid visible width for the " + column.DisplayName + " field.", "Missing Field", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.tbxMaximumWidth.Focus()
                Me.tbxMaximumWidth.Select()
                Return False
            End If
        End If

        Return True
    End Function

#Region " Event Handlers "
    ''' <summary>
    ''' Each editable box reports edits through TabUtils.DataWasChanged; this also fires when
    ''' MyInitialize sets the text, because Handles hooks the event once InitializeComponent assigns
    ''' the control.
    ''' </summary>
    Private Sub tbxDisplayName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles tbxDisplayName.TextChanged
        TabUtils.DataWasChanged()
    End Sub

    Private Sub tbxMaximumWidth_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles tbxMaximumWidth.TextChanged
        TabUtils.DataWasChanged()
    End Sub

    Private Sub tbxDefaultValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles tbxDefaultValue.TextChanged
        TabUtils.DataWasChanged()
    End Sub

    ''' <summary>
    ''' Releases the tooltips created in MyInitialize together with the control.
    ''' </summary>
    Private Sub TablePropertiesDisplayRow_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Disposed
        If Not _toolTipContainer Is Nothing Then _toolTipContainer.Dispose()
        _toolTipContainer = Nothing
    End Sub
#End Region
End Class
End Namespace
