' Implements a wizard step where the user picks an aggregate (count, sum or average), the table
' and field it applies to, and a grouping table and field reached through joins from that target,
' while a preview chart is rebuilt after each change. Initialize fills the two pairs of combo
' boxes from the linked schema and the wizard's payload. The selection handlers write back into
' the shared payload, recompute select items, cluster and joins, and signal the wizard through the
' two delegates passed to the constructor. IsInitialized also serves as a re-entry guard: handlers
' clear it while they refill lists, so the change events those refills raise are ignored by the
' guarded handlers. Validation runs the same checks, cancels the step with a message on failure,
' and saves the chart title and control names on success.
Imports System.ComponentModel
Imports System.Windows.Forms.DataVisualization.Charting

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Definition


Namespace DesignerUI
Partial Public Class SelectIndexFieldsStep


    ''' <summary>
    ''' Result of the latest check chain, read through Valid. The handlers set it True before
    ''' re-running their checks, and Validate sets it back to True after reporting a failure.
    ''' </summary>
    Private _Valid As Boolean
    ''' <summary>
    ''' Collects error lines, each appended with a leading line break by GetSelectItems or Validate.
    ''' Validate clears it before each run, so the message box shows only that run's problems.
    ''' </summary>
    Private _errorMsg As String
    ''' <summary>
    ''' Placeholder used as both Text and Value of the first combo entry. Code compares against it
    ''' to tell "nothing chosen" apart from a real table or field.
    ''' </summary>
    Friend Const please_select_table As String = "<Please select a table>"
    Friend Const please_select_field As String = "<Please select a field>"

    Private _ToTable As Designer.SchemaManagement.XmlTableDefinition
    Private _FromTable As Designer.SchemaManagement.XmlTableDefinition
    ''' <summary>
    ''' Delegates from the wizard: the completed one is called with this step after a valid
    ''' selection, the started one after an invalid or incomplete one.
    ''' </summary>
    Private _RaiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate
    Private _RaiseSelectionStarted As SumsCountsWizard.RaiseSelectionStartedDelegate


    ''' <summary>The chart's join path starts from the target table; the wizard hands on its selection events.</summary>
    Friend Sub New(ByVal targetTable As Designer.SchemaManagement.XmlTableDefinition, _
                   ByVal raiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate, _
                   ByVal raiseSelectionStarted As SumsCountsWizard.RaiseSelectionStartedDelegate)
        _FromTable = targetTable
        _RaiseSelectionCompleted = raiseSelectionCompleted
        _RaiseSelectionStarted = raiseSelectionStarted
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Display text of the last grouping table accepted by cbxField_SelectedIndexChanged.
    ''' _LastTable2 holds the same for cbxTable2 when a value field or the Count action is accepted.
    ''' </summary>
    Private _LastTable1 As String
    Private _LastTable2 As String
    ''' <summary>
    ''' Preview chart currently hosted in pnlChart; PopulateChart disposes it before creating the
    ''' next one.
    ''' </summary>
    Private _CurrentChart As System.Windows.Forms.DataVisualization.Charting.Chart


    ''' <summary>
    ''' Computed by SetBarThickness before each chart build and passed straight to
    ''' CommonUtils.CreateChartControl; never below 3.
    ''' </summary>
    Private _BarThickness As Integer
    Private _LeftPosition As Point
    Private _BottomPosition As Point
    Private _TopPosition As Point

    Private _ControlName As String
    ''' <summary>
    ''' Backing value for the NumberOfBar setter, returned only when the wizard supplies neither
    ''' cluster periods nor a Top of 0 or more.
    ''' </summary>
    Private _Top As Integer

    Friend Property ChartsTitle As String

    ''' <summary>
    ''' Filled by SaveSettings from the table code name for Count, or from the target field
    ''' otherwise, combined with the action.
    ''' </summary>
    Friend ReadOnly Property ControlName As String
        Get
            Return _ControlName
        End Get
    End Property

    ''' <summary>
    ''' Selection to restore in cbxField. cbxTable_SelectedIndexChanged reselects the column with
    ''' the same UniqueName and clears this when none matches.
    ''' </summary>
    Friend Property SelectedField As ColumnDefinition

    ''' <summary>
    ''' Value (table name) of the accepted grouping table. InitializeDB uses it to reselect that
    ''' entry after the list is rebuilt.
    ''' </summary>
    Friend Property SelectedTable As String

    ''' <summary>
    ''' Join path for the chosen grouping table, taken by GetJoins from the list item's Info. It is
    ''' an empty list when the item carries none.
    ''' </summary>
    Friend Property SelectedJoins As List(Of List(Of BlockEditor.Join))

    ReadOnly Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
    End Property

    Protected Friend Property ShouldValidate() As Boolean

    Protected Friend Property IsValidated() As Boolean


    ReadOnly Property Valid() As Boolean
        Get
            Return _Valid
        End Get
    End Property


    ''' <summary>
    ''' Rebuilt by GetSelectItems on every call. It holds the grouping column at position 0 and, for
    ''' a single-column primary key, the other plain columns after it.
    ''' </summary>
    Friend Property SelectItems As List(Of SelectType)
    ''' <summary>
    ''' Set by GetSelectItems only while the time interval panel is enabled, otherwise reset to
    ''' Nothing. The grouping column therefore goes either into Cluster or into SelectItems, not
    ''' both.
    ''' </summary>
    Friend Property Cluster As ClusterType


    ''' <summary>
    ''' In the shown code only SetBarThickness reads this; a result below 1 makes it assume 20 bars.
    ''' </summary>
    Friend Property NumberOfBar() As Integer
        Get
            ' Priority is the cluster's periods shown when the wizard and this step both have a cluster, then the
            ' wizard's Top when 0 or more, then the value stored through the setter. TryParse
            ' yields 0 for text that is not an integer.
            If _CurrentWizard IsNot Nothing AndAlso _CurrentWizard.Cluster IsNot Nothing AndAlso _Cluster IsNot Nothing Then
                Dim value As Integer
                Integer.TryParse(_Cluster.PeriodsShown, value)
                Return value
            End If

            If _CurrentWizard IsNot Nothing AndAlso _CurrentWizard.Top >= 0 Then
                Return _CurrentWizard.Top
            End If

            Return _Top
        End Get
        Set(value As Integer)
            _Top = value
        End Set
    End Property

    ''' <summary>
    ''' Callers run this only while IsInitialized is False, and it binds the step to the dialog's
    ''' current wizard, which every later handler relies on. When no linked table offers fields for
    ''' Sum or Average, Count is forced and written back to the payload so the lists and titles
    ''' agree. The aggregate lists are filled before InitializeDB because InitializeDB builds the
    ''' join list from the payload's TargetTable, which InitializeAggregateDB may set.
    ''' </summary>
    Private Sub Initialize()
        _CurrentWizard = ChartsWizardDialog.Instance.CurrentWizard
        If Not IsSumEnabled() Then
            ' Checking rbtnCount raises rbtnCount_CheckedChanged, which does nothing while
            ' IsInitialized is False.
            rbtnCount.Checked = True
            rbtnSum.Enabled = False
            rbtnAvg.Enabled = False

            If _CurrentWizard.Payload.Action <> BlockEditor.SumsAndCountsPayload.Actions.Count Then
                _CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count
            End If
        Else
            rbtnAvg.Enabled = True
            rbtnSum.Enabled = True

            Select Case _CurrentWizard.Payload.Action
                Case BlockEditor.SumsAndCountsPayload.Actions.Count
                    rbtnCount.Checked = True
                Case BlockEditor.SumsAndCountsPayload.Actions.Sum
                    rbtnSum.Checked = True
                Case BlockEditor.SumsAndCountsPayload.Actions.Average
                    rbtnAvg.Checked = True
            End Select
        End If

        InitializeAggregateDB()
        InitializeDB()

        ' Both cbxInterval_SelectedIndexChanged and cbxField_SelectedIndexChanged handle this
        ' selection change.
        cbxInterval.SelectedIndex = 0

        PopulateChart()
    End Sub
    ''' <summary>
    ''' Taken from ChartsWizardDialog.Instance in Initialize. Most members dereference it without a
    ''' null check, so they assume Initialize has run.
    ''' </summary>
    Private _CurrentWizard As ChartsWizard
    ''' <summary>
    ''' Bar charts divide the height, and Column charts the width, by three times the bar count;
    ''' e.g. a 298-pixel-high Bar chart with 10 bars gets 298 \ 10 \ 3 = 9. Line uses a tenth of the
    ''' height. Pie sets -1, which the final clamp turns into 3, as it does any result under 3. An
    ''' unlisted chart type keeps the previous thickness.
    ''' </summary>
    Private Sub SetBarThickness(ByVal height As Integer, ByVal width As Integer)
        Dim noOfBar As Integer = NumberOfBar
        ' NumberOfBar yields 0 from an unparsable cluster period, so anything under 1 falls back
        ' to 20 bars.
        If noOfBar < 1 Then noOfBar = 20

        Select Case _CurrentWizard.ChartType
            Case "Bar"
                _BarThickness = height \ noOfBar \ 3
            Case "Column"
                _BarThickness = width \ noOfBar \ 3
            Case "Line"
                _BarThickness = height \ 10
            Case "Pie"
                _BarThickness = -1
        End Select

        If _BarThickness < 3 Then _BarThickness = 3
    End Sub

    ''' <summary>
    ''' Uses IsInitialized as a re-entry lock: it exits when the flag is already cleared and clears
    ''' it during the rebuild. Guarded control events raised while the panel is emptied and refilled
    ''' therefore do not rebuild the chart again. Layout is suspended so the swap repaints once.
    ''' </summary>
    Private Sub PopulateChart()
        If Not IsInitialized Then Exit Sub
        IsInitialized = False

        Me.SuspendLayout()

        ' The old chart is disposed before Controls.Clear removes it, so each rebuild releases the
        ' previous chart's resources.
        If _CurrentChart IsNot Nothing Then Me._CurrentChart.Dispose()

        pnlChart.Controls.Clear()

        ' Built 2 pixels smaller than the panel, then placed at (2,2) and sized 4 smaller; e.g. a
        ' 400x300 panel gets a 396x296 chart with a 2-pixel border. The size passed here only
        ' feeds the bar thickness.
        _CurrentChart = CreateChartControl(pnlChart.Height - 2, pnlChart.Width - 2)

        If _CurrentChart IsNot Nothing Then

            _CurrentChart.Location = New Point(2, 2)
            _CurrentChart.Size = New Size(pnlChart.Width - 4, pnlChart.Height - 4)

            If Not pnlChart.Controls.Contains(_CurrentChart) Then
                pnlChart.Controls.Add(_CurrentChart)
                pnlChart.BackColor = SystemColors.Window
            End If

        End If

        Me.ResumeLayout()
        Me.Refresh()
        IsInitialized = True

    End Sub

    ''' <summary>
    ''' Gathers everything CommonUtils.CreateChartControl needs: bar thickness, axis titles and
    ''' their hide flags, label position flags, title, colours from the application settings, value
    ''' format, and the wizard's labels and values. A wait cursor is shown for the duration, and the
    ''' previous cursor is restored afterwards.
    ''' </summary>
    Private Function CreateChartControl(ByVal Height As Integer, ByVal Width As Integer) As Chart
        Dim noOfBar As Integer
        Dim generatePercentage As Boolean
        Dim backgroundColor As Drawing.Color
        Dim returnChart As Windows.Forms.DataVisualization.Charting.Chart
        Dim boolShowInsideBar As Boolean
        Dim boolShowAtEnd As Boolean

        ' The page's device size is used only for the CustomProperties lookup; fonts and colours
        ' are read with the Large device size.
        Dim currentDeviceSize As Designer.Cdf.Constants.DeviceSizeEnum = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()
        Dim wizardCursor As System.Windows.Forms.Cursor = Cursor

        Me.Cursor = Cursors.WaitCursor
        SetBarThickness(Height, Width)

        generatePercentage = _CurrentWizard.GeneratePercentage

        Dim labelColor As Drawing.Color
        Dim chartFont As String
        Dim fontColor As String
        Dim gridColor As Drawing.Color
        Dim showLargest As Boolean = _CurrentWizard.ShowLargestFirst
        ' noOfBar here carries the wizard's LabelAngle into CommonUtils.CreateChartControl; it is
        ' not the NumberOfBar used for bar thickness.
        noOfBar = _CurrentWizard.LabelAngle

        Dim formatString As String
        Dim palette As System.Windows.Forms.DataVisualization.Charting.ChartColorPalette
        palette = _CurrentWizard.Palette
        Dim colorInPalette As Drawing.Color
        colorInPalette = _CurrentWizard.Color

        Dim xAxisTitle As String = ""
        Dim yAxisTitle As String = ""
        Dim WriteXAxisTitle As Boolean = True
        Dim WriteYAxisTitle As Boolean = True

        Dim EmptySamples As String = "empty"

        ' Without a chosen grouping field, the title becomes the "SELECT!" marker and the hide
        ' flag passed later is set. Bar charts swap the horizontal and vertical titles because
        ' their axes are turned.
        If cbxField.SelectedItem IsNot Nothing AndAlso DirectCast(cbxField.SelectedItem, RichListItem).Text <> please_select_field Then
            xAxisTitle = _CurrentWizard.WizardHorizontalTitle
            If _CurrentWizard.ChartType = "Bar" Then
                xAxisTitle = _CurrentWizard.WizardVerticalTitle
            End If
        Else
            xAxisTitle = "SELECT!"
            WriteXAxisTitle = False
        End If


        ' For Sum and Average, the value axis title also waits for a value field in cbxField2.
        ' Count needs no value field, so its title is always written.
        If rbtnCount.Checked = False Then

            If cbxField2.SelectedItem IsNot Nothing AndAlso DirectCast(cbxField2.SelectedItem, RichListItem).Text <> please_select_field Then
                yAxisTitle = _CurrentWizard.WizardVerticalTitle
                If _CurrentWizard.ChartType = "Bar" Then
                    yAxisTitle = _CurrentWizard.WizardHorizontalTitle
                End If
            Else
                yAxisTitle = "SELECT!"
                WriteYAxisTitle = False
            End If
        Else
            yAxisTitle = _CurrentWizard.WizardVerticalTitle
            If _CurrentWizard.ChartType = "Bar" Then
                yAxisTitle = _CurrentWizard.WizardHorizontalTitle
            End If

        End If

        If WriteXAxisTitle AndAlso WriteYAxisTitle = True Then
            EmptySamples = "samples"
        Else
            EmptySamples = "empty"
        End If

        boolShowInsideBar = False
        boolShowAtEnd = False
        ' Any other ShowInside text leaves both label flags False.
        Select Case _CurrentWizard.ShowInside
            Case "Label inside bar"
                boolShowAtEnd = False
                boolShowInsideBar = True
            Case "Value at bar end"
                boolShowAtEnd = True
                boolShowInsideBar = False
        End Select

        Dim title As String
        title = GetTitleLabel(False)

        Dim disableAnimation As Boolean = False

        If _CurrentWizard.ChartType = "Pie" Then
            disableAnimation = True
        End If

        chartFont = AppInfoSettings.Current.GetOptionString("FontType", "GeneralAppOptions/ChartsConfiguration/Fonts", "Arial", Designer.Cdf.Constants.DeviceSizeEnum.Large)
        fontColor = AppInfoSettings.Current.GetOptionString("FontColor", "GeneralAppOptions/ChartsConfiguration/Fonts", "Black", Designer.Cdf.Constants.DeviceSizeEnum.Large)
        labelColor = System.Drawing.Color.FromName(fontColor)
        Dim customProperty As String
        customProperty = AppInfoSettings.Current.GetOptionString("CustomProperties", "NewPageOptions/WebPageOptions/ChartsConfiguration", "", currentDeviceSize)

        backgroundColor = System.Drawing.Color.FromName(AppInfoSettings.Current.GetOptionString("BackgroundColor", "GeneralAppOptions/ChartsConfiguration", "White", Designer.Cdf.Constants.DeviceSizeEnum.Large))
        gridColor = System.Drawing.Color.FromName(AppInfoSettings.Current.GetOptionString("GridColor", "GeneralAppOptions/ChartsConfiguration", "DarkGray", Designer.Cdf.Constants.DeviceSizeEnum.Large))
        formatString = _CurrentWizard.Format
        ' Percentage output takes priority over the Count format, and both override the wizard's
        ' own Format; e.g. a Count with GeneratePercentage set formats as "0.00%".
        If _CurrentWizard.GeneratePercentage Then
            formatString = "0.00%"
        ElseIf _CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count Then
            formatString = "0"
        End If

        returnChart = CommonUtils.CreateChartControl(_BarThickness, _CurrentWizard.ChartType, _CurrentWizard.UsePalette, palette, colorInPalette, chartFont, labelColor, backgroundColor, gridColor, title, xAxisTitle, yAxisTitle, _CurrentWizard.GetLabelsArray(), _CurrentWizard.GetValuesArray(), noOfBar, boolShowAtEnd, boolShowInsideBar, Not WriteXAxisTitle, Not WriteYAxisTitle, False, formatString, customProperty)

        ' The custom properties are stored on the wizard only when a chart was actually created.
        If returnChart IsNot Nothing Then

            _CurrentWizard.CustomProperty = customProperty

        End If
        Me.Cursor = wizardCursor

        Return returnChart

    End Function

    ''' <summary>
    ''' Names what is being aggregated: the target table for Count, or the target field for Sum and
    ''' Average, combined by CommonUtils with the action text. Returns "" when there is no wizard or
    ''' payload.
    ''' </summary>
    Private Function GetValueLabel() As String
        If _CurrentWizard Is Nothing Then Return ""
        Dim payload As BlockEditor.ChartsPayload = _CurrentWizard.Payload
        If payload Is Nothing Then Return ""

        Dim valueLabel As String = ""

        If _CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count Then
            valueLabel = CommonUtils.GetValueTitle(_CurrentWizard.Payload.TargetTable.TableName, CommonUtils.GetAction(_CurrentWizard.Payload))
        Else
            valueLabel = CommonUtils.GetValueTitle(_CurrentWizard.Payload.TargetField, CommonUtils.GetAction(_CurrentWizard.Payload))
        End If

        Return valueLabel
    End Function

    ''' <summary>
    ''' Builds the chart title from the aggregated item (the table for Count, the target field
    ''' otherwise), the action, and the grouping field from cbxField. With forRunTime set, it uses
    ''' the column's UI name from its definition and wraps the table name in double quotes. At
    ''' design time it converts the stored DB names instead. Missing pieces show as "..."; e.g. a
    ''' Count with no grouping field passes the table, the action and "...".
    ''' </summary>
    Friend Function GetTitleLabel(ByVal forRunTime As Boolean) As String

        If _CurrentWizard Is Nothing Then Return ""

        If _CurrentWizard.Payload Is Nothing Then Return ""


        Dim titleLabel As String = ""

        Dim showColumname As String

        showColumname = _CurrentWizard.Payload.TargetField

        If String.IsNullOrEmpty(showColumname) Then
            showColumname = "..."
        Else
            If forRunTime Then
                showColumname = CommonUtils.GetColumnUIName(showColumname, _CurrentWizard.Payload.TargetTable)
            Else
                showColumname = CommonUtils.ConvertDBNameToUIName(showColumname, True)
            End If
        End If

        Dim showTable As String = ""
        If _CurrentWizard.Payload.TargetTable IsNot Nothing Then
            showTable = CommonUtils.ConvertDBNameToUIName(_CurrentWizard.Payload.TargetTable.TableName, True)
        End If
        If String.IsNullOrEmpty(showTable) Then
            showTable = "..."
        Else
            If forRunTime Then
                showTable = """" & showTable & """"
            End If
        End If

        ' Placeholder or empty Text counts as no grouping field.
        If cbxField.SelectedItem IsNot Nothing AndAlso (Not String.IsNullOrEmpty(DirectCast(cbxField.SelectedItem, RichListItem).Text)) AndAlso Not String.Equals(DirectCast(cbxField.SelectedItem, RichListItem).Text, please_select_field, StringComparison.InvariantCulture) Then

            Dim showByColumname As String = DirectCast(cbxField.SelectedItem, RichListItem).Text
            If forRunTime Then
                showByColumname = CommonUtils.GetColumnUIName(DirectCast(DirectCast(cbxField.SelectedItem, RichListItem).Info, ColumnDefinition))
            Else
                showByColumname = CommonUtils.ConvertDBNameToUIName(showByColumname, True)
            End If

            Dim titleSuffix As String = CommonUtils.GetAction(_CurrentWizard.Payload)
            If (_CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count) Then
                titleLabel = CommonUtils.GetChartTitleName(showTable, titleSuffix, showByColumname, forRunTime)
            Else
                titleLabel = CommonUtils.GetChartTitleName(showColumname, titleSuffix, showByColumname, forRunTime)
            End If
        Else
            If _CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count Then
                Dim titleSuffix As String = CommonUtils.GetAction(_CurrentWizard.Payload)
                ' Without a grouping field, the title is built in design-time form even when
                ' forRunTime is True.
                titleLabel = CommonUtils.GetChartTitleName(showTable, titleSuffix, "...", False)
            Else
                titleLabel = CommonUtils.GetChartTitleName(showColumname, CommonUtils.GetAction(_CurrentWizard.Payload), "...", False)
            End If
        End If

        Return titleLabel
    End Function

    ''' <summary>
    ''' Names the axis that holds the grouping field. Bar charts are horizontal, so grouping sits on
    ''' the Y axis there; Column and Line use the X axis, and Pie reports "Data".
    ''' </summary>
    Private Function GetDataLabel() As String
        Dim datalabel As String
        Select Case _CurrentWizard.ChartType
            Case "Bar"
                Return "Y-Axis"
            Case "Column"
                Return "X-Axis"
            Case "Line"
                Return "X-Axis"
            Case "Pie"
                Return "Data"
        End Select
        Return datalabel
    End Function

    ''' <summary>
    ''' Mirror of GetDataLabel for the value field, used in labels and in the "Select Field for"
    ''' error text; e.g. a Column chart gives "Y-Axis".
    ''' </summary>
    Private Function GetDataYLabel() As String
        Dim datalabel As String
        Select Case _CurrentWizard.ChartType
            Case "Bar"
                Return "X-Axis"
            Case "Column"
                Return "Y-Axis"
            Case "Line"
                Return "Y-Axis"
            Case "Pie"
                Return "Aggregate"
        End Select
        Return datalabel
    End Function

    ''' <summary>
    ''' Adds "Select " only while either combo is empty or shows its placeholder. For a Column
    ''' chart, "Select X-Axis Field:" becomes "X-Axis Field:" once both are chosen.
    ''' </summary>
    Private Function GetSelectFieldLabel() As String
        If cbxField.SelectedItem Is Nothing OrElse cbxTable.SelectedItem Is Nothing Then
            Return "Select " & GetDataLabel() & " Field:"
        Else
            Dim labeltext As String = ""
            If DirectCast(cbxTable.SelectedItem, RichListItem).Text = please_select_table OrElse DirectCast(cbxField.SelectedItem, RichListItem).Text = please_select_field Then
                labeltext = "Select " & GetDataLabel() & " Field:"
            Else
                labeltext = GetDataLabel() & " Field:"
            End If
            Return labeltext
        End If

    End Function

    ''' <summary>
    ''' Runs on every ShowStep, so the preview and the axis-based label texts follow the wizard's
    ''' current chart type.
    ''' </summary>
    Private Sub UpdateLayout()
        Me.PopulateChart()
        Me.lblSelect2nd.Text = "Select " & GetDataLabel() & " field:"
        Me.lblStepDescription.Text = "Select operation:"
        Me.lblValueSelect.Text = "Select " & GetDataYLabel() & " field:"

    End Sub
#Region "Shared functions"

    ''' <summary>
    ''' True as soon as one linked table returns a non-empty GetFields(True). InitializeAggregateDB
    ''' applies the same filter to list tables for Sum and Average, so those buttons are enabled
    ''' only when that list would have entries.
    ''' </summary>
    Private Function IsSumEnabled() As Boolean
        Dim isEnabled As Boolean = False
        For Each td As Designer.SchemaManagement.XmlTableDefinition In Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            Dim fields As List(Of String) = td.GetFields(True)
            If fields IsNot Nothing AndAlso fields.Count > 0 Then
                isEnabled = True
                Exit For
            End If
        Next
        Return isEnabled
    End Function

    ''' <summary>
    ''' Refills cbxTable2 and cbxField2 for the current action and makes the payload's TargetTable
    ''' match the selection. Returns True when the previous target table was not found in the new
    ''' list, and callers then drop join lists built for the old target. Selecting items here raises
    ''' cbxTable2_SelectedIndexChanged, which does nothing while IsInitialized is False; the
    ''' handlers that call this method clear the flag first.
    ''' </summary>
    Private Function InitializeAggregateDB() As Boolean

        Me.cbxTable2.Enabled = True

        Dim noSelection As Boolean = False

        '' initialize table selection
        Me.cbxTable2.Sorted = True

        Dim tableFieldList As System.Collections.Generic.List(Of String)

        Me.cbxField2.Sorted = True
        Me.cbxField2.Items.Clear()
        Me.cbxTable2.Items.Clear()

        Dim currentSelectedTable As RichListItem = Nothing
        Dim currentListItem As RichListItem
        Dim listitem As RichListItem
        Dim currentSelectedField As RichListItem = Nothing

        For Each tableDefinition As Designer.SchemaManagement.XmlTableDefinition In Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            ' Count lists every non-virtual table without a field list, since counting needs no
            ' value column. The target table is matched by TableName.
            If rbtnCount.Checked Then
                If tableDefinition.Type <> Designer.Definition.TABLETYPES.VIRTUAL Then
                    Me.cbxField2.Enabled = False

                    ''includes all fields
                    Dim label As String = TableNamingManager.GetDatabaseAndTableDisplayText(TableNamingManager.GetTableUniqueName(tableDefinition))
                    currentListItem = New RichListItem(label, tableDefinition.TableName, tableDefinition)
                    If _CurrentWizard.Payload IsNot Nothing AndAlso _CurrentWizard.Payload.TargetTable IsNot Nothing Then
                        If tableDefinition.TableName = _CurrentWizard.Payload.TargetTable.TableName Then
                            currentSelectedTable = currentListItem
                        End If
                    End If
                    Me.cbxTable2.Items.Add(currentListItem)

                End If
            Else
                Me.cbxField2.Enabled = True

                ''includes only date field List 
                tableFieldList = tableDefinition.GetFields(True)
                ' Tables without such fields are left out. Fields are listed only for the table
                ' matching the current target, and the target field is reselected by UniqueName.
                If tableFieldList IsNot Nothing AndAlso tableFieldList.Count > 0 Then

                    Dim Label As String = TableNamingManager.GetDatabaseAndTableDisplayText(TableNamingManager.GetTableUniqueName(tableDefinition))
                    listitem = New RichListItem(Label, tableDefinition.TableName, tableDefinition)
                    Me.cbxTable2.Items.Add(listitem)
                    If _CurrentWizard.Payload IsNot Nothing AndAlso _CurrentWizard.Payload.TargetTable IsNot Nothing Then
                        If tableDefinition.TableName = _CurrentWizard.Payload.TargetTable.TableName Then
                            currentSelectedTable = listitem
                            ''show the fields as well
                            For Each fieldName As String In tableFieldList
                                Dim field As ColumnDefinition = tableDefinition.GetColumnByAnyName(fieldName)
                                currentListItem = New RichListItem(field.UniqueName, field.UniqueName, field)
                                Me.cbxField2.Items.Add(currentListItem)
                                If (Not String.IsNullOrEmpty(_CurrentWizard.Payload.TargetField)) AndAlso field.UniqueName = _CurrentWizard.Payload.TargetField Then
                                    currentSelectedField = currentListItem
                                End If
                            Next

                        End If
                    End If

                End If
            End If

        Next

        If currentSelectedTable IsNot Nothing Then
            Me.cbxTable2.SelectedItem = currentSelectedTable
            _CurrentWizard.Payload.TargetTable = CType(DirectCast(Me.cbxTable2.SelectedItem, RichListItem).Info, XmlTableDefinition)
        Else
            ' With no match, the first table in sorted order becomes the target and its fields are
            ' listed. Here they use DisplayName as text, while the matched branch above shows
            ' UniqueName.
            If Me.cbxTable2.Items.Count > 0 Then
                noSelection = True
                Me.cbxTable2.SelectedIndex = 0
                _CurrentWizard.Payload.TargetTable = CType(DirectCast(Me.cbxTable2.SelectedItem, RichListItem).Info, XmlTableDefinition)

                currentSelectedTable = DirectCast(Me.cbxTable2.SelectedItem, RichListItem)
                tableFieldList = CType(currentSelectedTable.Info, XmlTableDefinition).GetFields(True)

                If tableFieldList IsNot Nothing AndAlso tableFieldList.Count > 0 Then
                    ''show the fields as well
                    For Each fieldName As String In tableFieldList
                        Dim field As ColumnDefinition = CType(currentSelectedTable.Info, XmlTableDefinition).GetColumnByAnyName(fieldName)
                        currentListItem = New RichListItem(field.DisplayName, field.UniqueName, field)
                        Me.cbxField2.Items.Add(currentListItem)

                    Next
                End If
            Else
                ' With no eligible table at all, the chart stops using a data source and the table
                ' box is disabled.
                _CurrentWizard.UseDataSource = False
                noSelection = True
                _CurrentWizard.Payload.TargetTable = Nothing
                Me.cbxTable2.Enabled = False
            End If
        End If


        ' Sorting is switched off before the insert, so the placeholder stays at index 0 instead
        ' of being sorted among the fields.
        Me.cbxField2.Sorted = False
        Dim listinsert As RichListItem = New RichListItem(please_select_field, please_select_field, Nothing)
        Me.cbxField2.Items.Insert(0, listinsert)

        If _CurrentWizard.Payload.TargetTable Is Nothing AndAlso currentSelectedTable IsNot Nothing Then
            _CurrentWizard.Payload.TargetTable = DirectCast(currentSelectedTable.Info, XmlTableDefinition)
        End If

        ' For Count the field box keeps no selection. Selecting here raises
        ' cbxField2_SelectedIndexChanged, which has no IsInitialized guard; choosing the
        ' placeholder makes it clear the payload's TargetField.
        If rbtnCount.Checked = False Then
            If currentSelectedField Is Nothing Then
                Me.cbxField2.SelectedIndex = 0
            Else
                Me.cbxField2.SelectedItem = currentSelectedField
            End If
        End If

        Return noSelection

    End Function


    ''' <summary>
    ''' Lists the tables that JoinsSelectionStep.GetTablesWithJoins reaches from the payload's
    ''' TargetTable, keyed by table name, with the join path as each item's Info for GetJoins to
    ''' read later. Reselects SelectedTable when it is present; otherwise it clears the saved table
    ''' and field and selects the placeholder. Either selection raises
    ''' cbxTable_SelectedIndexChanged, which fills cbxField.
    ''' </summary>
    Private Sub InitializeDB()
        '' initialize table selection
        Me.cbxTable.Sorted = True

        '' initialize field selection
        Me.cbxField.Sorted = True


        Me.cbxTable.Items.Clear()
        Dim currentSelectedTable As RichListItem = Nothing
        Dim currentListItem As RichListItem
        Dim currentSelectedField As RichListItem = Nothing

        '' populate tables list

        If _CurrentWizard.Payload IsNot Nothing AndAlso _CurrentWizard.Payload.TargetTable IsNot Nothing Then
            Dim currentCursor As System.Windows.Forms.Cursor = Cursor
            ' Shows a wait cursor on the wizard while the join search runs.
            _CurrentWizard.Cursor = Cursors.WaitCursor
            Dim tablesWithJoins As Hashtable = JoinsSelectionStep.GetTablesWithJoins(_CurrentWizard.Payload.TargetTable.TableName, "", 6, True) ''only for one to many
            _CurrentWizard.Cursor = currentCursor

            Dim dictEntry As Collections.DictionaryEntry
            For Each dictEntry In tablesWithJoins
                Dim Label As String = TableNamingManager.GetDatabaseAndTableDisplayText(TableNamingManager.GetTableUniqueName(Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(DirectCast(dictEntry.Key, String))))
                currentListItem = New RichListItem(Label, DirectCast(dictEntry.Key, String), dictEntry.Value)
                If Not String.IsNullOrEmpty(_SelectedTable) AndAlso _
                    dictEntry.Key.ToString() = _SelectedTable Then
                    currentSelectedTable = currentListItem
                End If
                Me.cbxTable.Items.Add(currentListItem)
            Next

        Else
            ' Without a target table there is nothing to join from, so the chart stops using a
            ' data source and only the placeholder is listed.
            _CurrentWizard.UseDataSource = False
        End If

        ''insert <please select> item 
        Me.cbxTable.Sorted = False
        Dim listitem As RichListItem = New RichListItem(please_select_table, please_select_table, Nothing)
        Me.cbxTable.Items.Insert(0, listitem)

        ''''if not select anything yet, select <please select> item
        If currentSelectedTable IsNot Nothing Then
            Me.cbxTable.SelectedItem = currentSelectedTable
        Else
            _SelectedTable = ""
            _SelectedField = Nothing
            cbxTable.SelectedIndex = 0
        End If

    End Sub


    ''' <summary>
    ''' Runs after a successful Validate. Writes the runtime form of the title and the query name,
    ''' and sets ControlName. Both names come from the table's code name for Count and from the
    ''' target field otherwise, so Count needs a non-null TargetTable here.
    ''' </summary>
    Friend Sub SaveSettings()
        _CurrentWizard.ChartProperty.ChartTitle = GetTitleLabel(True)
        Dim chartQuery As String = ""

        If _CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count Then
            chartQuery = CommonUtils.GetDataSourceName(_CurrentWizard.Payload.TargetTable.TableCodeName, CommonUtils.GetAction(_CurrentWizard.Payload))
            _ControlName = CommonUtils.GetControlName(_CurrentWizard.Payload.TargetTable.TableCodeName, CommonUtils.GetAction(_CurrentWizard.Payload), True)
        Else
            chartQuery = CommonUtils.GetDataSourceName(_CurrentWizard.Payload.TargetField, CommonUtils.GetAction(_CurrentWizard.Payload))
            _ControlName = CommonUtils.GetControlName(_CurrentWizard.Payload.TargetField, CommonUtils.GetAction(_CurrentWizard.Payload), True)
        End If

        _CurrentWizard.ChartProperty.ChartTitleControlQueryName = chartQuery
    End Sub


#End Region

    ''' <summary>
    ''' The first InitializeStep event fills the lists; later ones find IsInitialized set and keep
    ''' the current state.
    ''' </summary>
    Private Sub SelectIndexFieldsStep_InitializeStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitializeStep
        If Not IsInitialized Then
            Initialize()
            IsInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds SelectItems and Cluster from cbxField's column. It fails, appending to the error
    ''' text, when no grouping field is chosen or, for Sum and Average, no value field is chosen. It
    ''' reads pnlTimeIntervalSettings.Enabled as last set by EnabledDisablePnlTimeIntervalSettings,
    ''' which callers run after it.
    ''' </summary>
    Private Function GetSelectItems() As Boolean

        If _SelectItems Is Nothing Then
            _SelectItems = New List(Of SelectType)
        End If

        ' Cleared on each call, so repeated calls (cbxField_SelectedIndexChanged makes two) never
        ' duplicate entries.
        _SelectItems.Clear()

        If cbxField.SelectedItem Is Nothing OrElse DirectCast(cbxField.SelectedItem, RichListItem).Text = please_select_field Then
            _errorMsg &= "" & vbCrLf & "Select Table and Field for " & GetValueLabel()
            Return False
        End If

        Dim column As ColumnDefinition = CType(DirectCast(cbxField.SelectedItem, RichListItem).Info, ColumnDefinition)
        If column Is Nothing Then
            _errorMsg &= "" & vbCrLf & "Select Table and Field for " & GetValueLabel()
            Return False
        End If

        If rbtnCount.Checked = False Then
            If cbxField2.SelectedItem Is Nothing OrElse DirectCast(cbxField2.SelectedItem, RichListItem).Text = please_select_field Then
                _errorMsg &= "" & vbCrLf & "Select  Field for " & GetDataYLabel()
                Return False
            End If
        End If


        ' With intervals on, the grouping column becomes a cluster on the chosen interval. The
        ' start date is stored as a Windows file time string only when the date picker is checked.
        If Me.pnlTimeIntervalSettings.Enabled Then
            ' select field for cluster
            Dim aCluster As ClusterType = New ClusterType()

            aCluster.Table = column.TableDef.TableName
            aCluster.TableAlias = ""
            aCluster.SelectAs = ""
            aCluster.Field = column.UniqueName
            aCluster.Interval = cbxInterval.SelectedItem.ToString()
            ' PeriodsShown stays as text; NumberOfBar parses it and treats a non-integer as 0.
            aCluster.PeriodsShown = tbPeriodsShown.Text.Trim()
            ' add start date here
            If Me.dtpStartDate.Checked Then
                aCluster.FirstStartDate = Me.dtpStartDate.Value.ToFileTime.ToString
            End If
            _Cluster = aCluster
        Else
            'If we have time settings enabled (which only happens when the value selected is a date),
            'then don't add to the select list.  It's added to the set clause
            Dim asType As SelectType = New SelectType()
            asType.Field = column.UniqueName
            asType.Position = "0"
            asType.SelectAs = ""
            asType.SQLOperation = SQLOperationType.None
            asType.Table = column.TableDef.TableName
            asType.TableAlias = ""
            _SelectItems.Add(asType)
            _Cluster = Nothing
        End If

        Dim i As Integer = 1
        ' Only a single-column primary key pulls in the rest of the row. Example: key Id with
        ' Name, Photo (binary) and Notes ("Very Large String") gives Id at position 0 and Name at
        ' position 1, and the others are skipped. If the cluster branch ran, Id is not in the list
        ' and Name still starts at position 1.
        If column.PrimaryKey AndAlso (column.TableDef.GetPrimaryColumns.Count = 1) Then
            Dim columns As ColumnDefinition()
            columns = column.TableDef.GetColumns

            For Each cd As ColumnDefinition In columns
                ' do not include our index column, nor long strings or binaries
                If cd.UniqueName <> column.UniqueName AndAlso Not cd.Type = "Very Large String" AndAlso Not cd.IsDatabaseTypeBinary Then
                    Dim as2 As SelectType = New SelectType()
                    as2.Field = cd.UniqueName
                    as2.Position = i.ToString()
                    as2.SelectAs = ""
                    as2.SQLOperation = SQLOperationType.None
                    as2.Table = column.TableDef.TableName
                    as2.TableAlias = ""
                    _SelectItems.Add(as2)
                    i = i + 1
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' No selection or the placeholder fails without an error message. Otherwise the join path
    ''' stored by InitializeDB on the item becomes SelectedJoins, or an empty list when the item
    ''' holds none.
    ''' </summary>
    Private Function GetJoins() As Boolean

        If cbxTable.SelectedItem Is Nothing OrElse DirectCast(cbxTable.SelectedItem, RichListItem).Text = please_select_table Then
            Return False
        End If

        If DirectCast(cbxTable.SelectedItem, RichListItem).Info Is Nothing Then
            _SelectedJoins = New List(Of List(Of BlockEditor.Join))
        Else
            _SelectedJoins = DirectCast(DirectCast(cbxTable.SelectedItem, RichListItem).Info, List(Of List(Of BlockEditor.Join)))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Needs a real column in cbxField, which callers ensure by running GetSelectItems first. A
    ''' date column enables label settings and turns interval settings on or off with
    ''' rbtnUseInterval. Other columns disable label settings but leave the interval panel as it
    ''' was. An enabled interval panel then requires a whole number of at least 1 in the periods
    ''' box.
    ''' </summary>
    Private Function EnabledDisablePnlTimeIntervalSettings() As Boolean
        Dim cd As ColumnDefinition = CType(DirectCast(cbxField.SelectedItem, RichListItem).Info, ColumnDefinition)

        If AppWizardUtils.isDate(cd.Type) Then
            '' enable label settings and it's radio button
            Me.pnlLabelSettings.Enabled = True

            ' check radio button so it enable/disable setting
            If Me.rbtnUseInterval.Checked Then
                ' this should enable cluster setting
                Me.pnlTimeIntervalSettings.Enabled = True
            Else
                Me.pnlTimeIntervalSettings.Enabled = False
            End If
        Else

            Me.pnlLabelSettings.Enabled = False
        End If

        ' do a check that number of , period shows is an int
        If Me.pnlTimeIntervalSettings.Enabled Then
            ' check tb
            Dim s As String = Me.tbPeriodsShown.Text
            Dim d As Integer = 0
            Dim bVal As Boolean = Int32.TryParse(s, d)

            ' OrElse stops at a failed parse, so CInt only sees text that TryParse accepted; e.g.
            ' "abc" and "0" both show the message and return False.
            If bVal = False OrElse CInt(Me.tbPeriodsShown.Text) < 1 Then

                MessageBox.Show("Please enter an integer value greater than 0.", "Invalid 'Periods shown' value", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Shadows hides the base member of that name and runs the same checks as the ValidateStep
    ''' event.
    ''' </summary>
    Public Shadows Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        Validate(e)
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure: select items, value field for Sum and
    ''' Average, periods value, then joins. _Valid is not reset before the checks, so success
    ''' depends on it still holding True from earlier. On failure the step change is cancelled and
    ''' any collected message is shown. On success the grouping table and design-time title are kept
    ''' and SaveSettings runs.
    ''' </summary>
    Private Overloads Sub Validate(ByVal e As CancelEventArgs)
        _errorMsg = ""

        If Not IsInitialized Then
            Initialize()
            IsInitialized = True
        End If

        If GetSelectItems() = False Then
            _Valid = False
        ElseIf rbtnCount.Checked = False AndAlso String.IsNullOrEmpty(_CurrentWizard.Payload.TargetField) Then
            _Valid = False
            _errorMsg &= vbCrLf & "Select  Field for " & GetDataYLabel()
        ElseIf Not EnabledDisablePnlTimeIntervalSettings() Then
            _Valid = False
        ElseIf Not GetJoins() Then
            _Valid = False
        End If

        If Valid Then
            Me._SelectedTable = DirectCast(cbxTable.SelectedItem, RichListItem).Value
            _ChartsTitle = GetTitleLabel(False)
        End If

        If Not Valid Then
            e.Cancel = True

            If ErrorMsg <> "" Then
                System.Windows.Forms.MessageBox.Show(ErrorMsg, "Validation error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Reset after the failure has been reported, so the next run starts from True.
            _Valid = True
        Else
            SaveSettings()
        End If

    End Sub

    ''' <summary>
    ''' Focus goes to the grouping table box after the layout refresh.
    ''' </summary>
    Private Sub SelectIndexFieldsStep_ShowStep(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs) Handles Me.ShowStep
        UpdateLayout()
        Me.cbxTable.Focus()

    End Sub

    Private Sub DeploymentTypeStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
        Validate(e)
    End Sub
    ''' <summary>
    ''' Returns the field name alone, or "Field As Alias" when SelectAs is set, and "" for a missing
    ''' item or field.
    ''' </summary>
    Private Function GetItemText(ByVal st As SelectType) As String

        If st Is Nothing OrElse String.IsNullOrEmpty(st.Field) Then
            Return ""
        End If
        Dim itemText As String = st.Field

        If String.IsNullOrEmpty(st.SelectAs) Then
            itemText = itemText
        Else
            itemText += " As " + st.SelectAs
        End If

        Return itemText

    End Function

    ''' <summary>
    ''' The first item's type decides how every item is read, as a RichListItem or a web ListItem,
    ''' so a mixed list throws on the cast. Returns the first index whose Value matches exactly, or
    ''' -1.
    ''' </summary>
    Private Function GetItemIndexByValue(ByVal lbx As System.Windows.Forms.ListBox, ByVal value As String) As Integer

        If lbx Is Nothing OrElse lbx.Items.Count = 0 Then
            Return -1
        End If

        Dim useRichListItem As Boolean = False

        If TypeOf (lbx.Items(0)) Is RichListItem Then
            useRichListItem = True
        End If

        For i As Integer = 0 To lbx.Items.Count - 1

            If useRichListItem Then
                If String.Equals(DirectCast(lbx.Items(i), RichListItem).Value, value, StringComparison.InvariantCulture) Then
                    Return i
                End If
            Else
                If String.Equals(DirectCast(lbx.Items(i), System.Web.UI.WebControls.ListItem).Value, value, StringComparison.InvariantCulture) Then
                    Return i
                End If
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Suppresses every key except top-row or keypad digits, Backspace and Delete. KeyData includes
    ''' modifiers, so Shift with a digit falls outside the ranges and is suppressed too.
    ''' </summary>
    Private Sub tbFirstRecord_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Allow only numeric key presses and control keys.

        If (Not (e.KeyData >= Keys.D0 AndAlso e.KeyData <= Keys.D9)) AndAlso (Not (e.KeyData >= Keys.NumPad0 AndAlso e.KeyData <= Keys.NumPad9)) Then
            If e.KeyData <> Keys.Back AndAlso e.KeyData <> Keys.Delete Then
                e.SuppressKeyPress = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills cbxField with every non-binary column of the chosen table, listed by UniqueName, and
    ''' reselects SelectedField by UniqueName. It has no IsInitialized guard, so InitializeDB's
    ''' selection always refreshes the field list. Selecting in cbxField then raises
    ''' cbxField_SelectedIndexChanged.
    ''' </summary>
    Private Sub cbxTable_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxTable.SelectedIndexChanged

        Me.cbxField.Items.Clear()

        Me.cbxField.Sorted = True

        Dim currentSelectedField As RichListItem = Nothing
        Dim listitem As RichListItem
        Dim currentListItem As RichListItem

        Dim tableName As String = please_select_table

        If cbxTable.SelectedItem IsNot Nothing Then
            tableName = DirectCast(cbxTable.SelectedItem, RichListItem).Value
        End If

        If Not String.Equals(tableName, please_select_table) Then

            ' A table name the schema manager does not resolve leaves only the placeholder.
            Dim td As XmlTableDefinition = Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

            If td IsNot Nothing Then

                For Each f As ColumnDefinition In td.GetColumns
                    If Not f.IsDatabaseTypeBinary Then
                        listitem = New RichListItem(f.UniqueName, f.UniqueName, f)

                        If _SelectedField IsNot Nothing AndAlso _SelectedField.UniqueName = f.UniqueName Then
                            currentSelectedField = listitem
                        End If

                        Me.cbxField.Items.Add(listitem)
                    End If

                Next

            End If
        End If

        Me.cbxField.Sorted = False
        currentListItem = New RichListItem(please_select_field, please_select_field, Nothing)
        Me.cbxField.Items.Insert(0, currentListItem)

        If currentSelectedField Is Nothing Then
            Me.cbxField.SelectedIndex = 0
            ' Set self SelectedField to nothing, because can not assume select value
            _SelectedField = Nothing
        Else
            Me.cbxField.SelectedItem = currentSelectedField
        End If

    End Sub

    ''' <summary>
    ''' Shared by the grouping field and all interval controls, so a change in any of them re-runs
    ''' the whole check. On success it records the table and field, drops the wizard's modified join
    ''' lists, switches the chart to its data source and calls the completed delegate. On failure or
    ''' the placeholder it calls the started delegate. The preview is rebuilt either way.
    ''' </summary>
    Private Sub cbxField_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxField.SelectedIndexChanged, rbtnUseInterval.CheckedChanged, tbPeriodsShown.TextChanged, cbxInterval.SelectedIndexChanged, dtpStartDate.ValueChanged
        Dim fromSelectionStarted As Boolean = True
        Dim sameTable As Boolean = False

        If Not IsInitialized Then Exit Sub

        If cbxField.SelectedItem IsNot Nothing AndAlso (Not String.Equals(DirectCast(cbxField.SelectedItem, RichListItem).Text, please_select_field, StringComparison.InvariantCulture)) Then
            _Valid = True

            If GetSelectItems() = False Then
                _Valid = False
            ElseIf GetJoins() = False Then
                _Valid = False
            ElseIf EnabledDisablePnlTimeIntervalSettings() = False Then
                _Valid = False
            End If

            If Valid Then

                Me._SelectedTable = DirectCast(cbxTable.SelectedItem, RichListItem).Value
                Me._SelectedField = CType(DirectCast(cbxField.SelectedItem, RichListItem).Info, ColumnDefinition)

                _CurrentWizard.SelectedModifiedJoinList = Nothing
                _CurrentWizard.SelectedModifiedJoinList2 = Nothing

                ''Set Data
                _CurrentWizard.UseDataSource = True

                Me._LastTable1 = DirectCast(cbxTable.SelectedItem, RichListItem).Text

                ' Called again after the state updates; the list is rebuilt from scratch, so the
                ' result matches the first call.
                GetSelectItems()

                _RaiseSelectionCompleted(Me)

            End If
        Else
            _Valid = False
        End If

        If Not Valid Then
            _RaiseSelectionStarted()

        End If
        PopulateChart()

    End Sub

    ''' <summary>
    ''' When the start date is unchecked, back-dates it so the periods end with today. Month with 6
    ''' periods gives today minus 5 months, Week with 3 gives today minus 14 days, and 1 period
    ''' gives today. A non-numeric box leaves 0 periods, and nothing changes.
    ''' </summary>
    Private Sub cbxInterval_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbxInterval.SelectedIndexChanged, tbPeriodsShown.TextChanged
        Dim tempStartDate As DateTime = Date.Today()
        Dim tempPeriodsToShow As Integer = 0

        Try
            ' Integer.Parse throws on empty or non-numeric text; the empty Catch keeps the count
            ' at 0.
            tempPeriodsToShow = Integer.Parse(Me.tbPeriodsShown.Text)
        Catch ex As Exception

        End Try

        If tempPeriodsToShow > 0 AndAlso dtpStartDate.Checked = False AndAlso cbxInterval.SelectedItem IsNot Nothing Then
            'find a new date based on the given interval and number of periods
            Dim testString As String = cbxInterval.SelectedItem.ToString()

            If testString = "Year" Then
                tempStartDate = Convert.ToDateTime(tempStartDate).AddYears((-1 * (tempPeriodsToShow - 1)))
            ElseIf testString = "Quarter" Then
                tempStartDate = Convert.ToDateTime(tempStartDate).AddMonths((-3 * (tempPeriodsToShow - 1)))
            ElseIf testString = "Month" Then
                tempStartDate = Convert.ToDateTime(tempStartDate).AddMonths((-1 * (tempPeriodsToShow - 1)))
            ElseIf testString = "Week" Then
                tempStartDate = Convert.ToDateTime(tempStartDate).AddDays((-7 * (tempPeriodsToShow - 1)))
            ElseIf testString = "Day" Then
                tempStartDate = Convert.ToDateTime(tempStartDate).AddDays((-1 * (tempPeriodsToShow - 1)))
            End If

            ' IsInitialized is cleared around the date change, so cbxField_SelectedIndexChanged,
            ' raised by dtpStartDate.ValueChanged, returns without re-checking. The picker is then
            ' left unchecked.
            Me.IsInitialized = False
            Me.dtpStartDate.Value = tempStartDate
            Me.IsInitialized = True
            Me.dtpStartDate.Checked = False

        End If
    End Sub

    ''' <summary>
    ''' Acts only when the button becomes checked after setup. Switches the payload to Count,
    ''' rebuilds both list pairs with guarded events muted, clears the target field, re-applies
    ''' chart properties, and re-runs the checks, notifying the wizard only on success. Unlike the
    ''' Sum and Average handlers, it always rebuilds the grouping list.
    ''' </summary>
    Private Sub rbtnCount_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnCount.CheckedChanged

        If IsInitialized AndAlso rbtnCount.Checked Then

            IsInitialized = False

            _CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count

            _CurrentWizard.SetChartProperties()

            ' When the old target table was not kept, the wizard's modified join lists are
            ' dropped.
            If InitializeAggregateDB() Then
                _CurrentWizard.SelectedModifiedJoinList = Nothing
                _CurrentWizard.SelectedModifiedJoinList2 = Nothing
                If Me.cbxTable2.SelectedItem IsNot Nothing Then
                    Me._LastTable2 = DirectCast(Me.cbxTable2.SelectedItem, RichListItem).Text
                End If
            End If

            ''Only use the first one for target field init 
            InitializeDB()

            IsInitialized = True

            _CurrentWizard.UseDataSource = True
            _Valid = True

            _CurrentWizard.Payload.TargetField = ""
            _CurrentWizard.SetChartProperties()

            Me._ChartsTitle = GetTitleLabel(False)

            If GetSelectItems() = False Then
                _Valid = False
            ElseIf GetJoins() = False Then
                _Valid = False
            ElseIf EnabledDisablePnlTimeIntervalSettings() = False Then
                _Valid = False
            End If


            If Valid Then
                _RaiseSelectionCompleted(Me)
            End If

            PopulateChart()
        End If

    End Sub

    ''' <summary>
    ''' Switches the payload to Sum and rebuilds the value lists with guarded events muted. The
    ''' grouping list is rebuilt only when InitializeAggregateDB had to pick a new target table.
    ''' This handler runs no checks and calls no delegate itself, but selections made in cbxField2
    ''' during the rebuild still run cbxField2_SelectedIndexChanged.
    ''' </summary>
    Private Sub rbtnSum_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnSum.CheckedChanged
        If IsInitialized AndAlso rbtnSum.Checked Then

            IsInitialized = False

            _CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Sum

            _CurrentWizard.SetChartProperties()

            If InitializeAggregateDB() Then
                _CurrentWizard.SelectedModifiedJoinList = Nothing
                _CurrentWizard.SelectedModifiedJoinList2 = Nothing
                InitializeDB()
            End If

            ''Only use the first one for target field init 

            IsInitialized = True
            PopulateChart()

        End If
    End Sub

    ''' <summary>
    ''' Follows the same sequence as the Sum handler, with the Average action.
    ''' </summary>
    Private Sub rbtnAvg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnAvg.CheckedChanged
        If IsInitialized AndAlso rbtnAvg.Checked Then

            IsInitialized = False
            _CurrentWizard.Payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Average

            _CurrentWizard.SetChartProperties()

            ' initialize on this form (Select Value / second combo box)
            If InitializeAggregateDB() Then
                _CurrentWizard.SelectedModifiedJoinList = Nothing
                _CurrentWizard.SelectedModifiedJoinList2 = Nothing
                InitializeDB()
            End If

            ''Only use the first one for target field init 
            IsInitialized = True
            PopulateChart()

        End If
    End Sub

    ''' <summary>
    ''' Makes the chosen table the payload's target. For Sum and Average the target field is
    ''' cleared, so InitializeAggregateDB selects the placeholder instead of reselecting a field.
    ''' For Count the join lists are dropped and the data source is switched on. Both list pairs are
    ''' then rebuilt with IsInitialized cleared, which also stops this handler re-entering when
    ''' InitializeAggregateDB reselects.
    ''' </summary>
    Private Sub cbxTable2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxTable2.SelectedIndexChanged

        If Not IsInitialized Then Exit Sub

        IsInitialized = False

        _CurrentWizard.Payload.TargetTable = CType(DirectCast(Me.cbxTable2.SelectedItem, RichListItem).Info, XmlTableDefinition)

        If rbtnCount.Checked = False Then
            _CurrentWizard.Payload.TargetField = ""
        Else
            _CurrentWizard.SelectedModifiedJoinList = Nothing
            _CurrentWizard.SelectedModifiedJoinList2 = Nothing

            _CurrentWizard.UseDataSource = True

        End If
        InitializeAggregateDB()
        InitializeDB()

        IsInitialized = True

        PopulateChart()

    End Sub
    ' Second cbxField
    Private Sub cbxField2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxField2.SelectedIndexChanged

        ' Writes the chosen value field's UniqueName to the payload, then refreshes chart
        ' properties and the title before checking, so the checks and the title see the new field.
        ' The placeholder clears the field and marks the step invalid. Notifies the wizard like
        ' cbxField_SelectedIndexChanged and always rebuilds the preview. With no IsInitialized
        ' guard, list refills run this too.
        If cbxField2.SelectedItem IsNot Nothing AndAlso (Not String.Equals(DirectCast(cbxField2.SelectedItem, RichListItem).Text, please_select_field, StringComparison.InvariantCulture)) Then
            _Valid = True
            _CurrentWizard.Payload.TargetField = DirectCast(cbxField2.SelectedItem, RichListItem).Value
            _CurrentWizard.SetChartProperties()
            Me._ChartsTitle = GetTitleLabel(False)

            If GetSelectItems() = False Then
                _Valid = False
            ElseIf GetJoins() = False Then
                _Valid = False
            ElseIf EnabledDisablePnlTimeIntervalSettings() = False Then
                _Valid = False
            End If


            If Valid Then
                If Me.cbxTable.SelectedItem IsNot Nothing Then
                    ' select joins for cluster
                    Me._SelectedTable = DirectCast(cbxTable.SelectedItem, RichListItem).Value
                End If

                If Me.cbxField.SelectedItem IsNot Nothing Then
                    ' select fields from first drop-down, it is here so it can be reset to the new one
                    Me._SelectedField = CType(DirectCast(cbxField.SelectedItem, RichListItem).Info, ColumnDefinition)
                End If

                _CurrentWizard.SelectedModifiedJoinList = Nothing
                _CurrentWizard.SelectedModifiedJoinList2 = Nothing
                _CurrentWizard.UseDataSource = True
                Me._LastTable2 = DirectCast(Me.cbxTable2.SelectedItem, RichListItem).Text

                _RaiseSelectionCompleted(Me)

            End If
        Else
            _CurrentWizard.Payload.TargetField = ""
            _CurrentWizard.SetChartProperties()
            Me._ChartsTitle = GetTitleLabel(False)
            _Valid = False
        End If


        If Not Valid Then
            _RaiseSelectionStarted()
        End If
        PopulateChart()

    End Sub

    ''' <summary>
    ''' Attached to the periods box. Besides digits it lets Backspace, Delete and the left and right
    ''' arrows through. Once the text has two or more characters and nothing is selected, further
    ''' digits are blocked; e.g. "12" accepts no third digit unless part of it is selected first.
    ''' </summary>
    Private Sub tbxlabelAngle_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbPeriodsShown.KeyDown
        ' Allow only numeric key presses and control keys.

        If (e.KeyData < Keys.D0 OrElse e.KeyData > Keys.D9) AndAlso (e.KeyData < Keys.NumPad0 OrElse e.KeyData > Keys.NumPad9) Then
            If e.KeyData <> Keys.Back AndAlso e.KeyData <> Keys.Delete AndAlso _
               e.KeyData <> Keys.Right AndAlso e.KeyData <> Keys.Left Then
                e.SuppressKeyPress = True
            End If
        End If


        If DirectCast(sender, TextBox).Text.Length > 1 AndAlso DirectCast(sender, TextBox).SelectionLength = 0 Then
            If (e.KeyData >= Keys.D0 AndAlso e.KeyData <= Keys.D9) OrElse _
               (e.KeyData >= Keys.NumPad0 AndAlso e.KeyData <= Keys.NumPad9) Then
                e.SuppressKeyPress = True
            End If

        End If
    End Sub
    ''' <summary>
    ''' Widens the drop-down to the widest item text measured in the box's font, adding the scroll
    ''' bar width when there are more items than MaxDropDownItems. It never shrinks below the
    ''' current DropDownWidth. Every item is cast to RichListItem, the type all four boxes hold.
    ''' </summary>
    Private Sub AdjustWidthComboBox_DropDown(sender As Object, ByVal e As EventArgs) Handles cbxTable.DropDown, cbxField2.DropDown, cbxField.DropDown, cbxTable2.DropDown
        Dim senderComboBox As Windows.Forms.ComboBox = CType(sender, Windows.Forms.ComboBox)
        Dim width As Integer = senderComboBox.DropDownWidth
        Using g As Graphics = senderComboBox.CreateGraphics()
        Dim font As Font = senderComboBox.Font
        Dim vertScrollBarWidth As Integer =
            If(senderComboBox.Items.Count > senderComboBox.MaxDropDownItems,
            SystemInformation.VerticalScrollBarWidth, 0)

        Dim newWidth As Integer
        For Each item As RichListItem In CType(sender, Windows.Forms.ComboBox).Items
            newWidth = CInt(g.MeasureString(item.Text, font).Width) + vertScrollBarWidth
            If width < newWidth Then
                width = newWidth
            End If
        Next
        End Using
        senderComboBox.DropDownWidth = width
    End Sub


End Class
End Namespace
