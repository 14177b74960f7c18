' Drives a multi-step chart wizard: chart type, the data (index) fields, one or two join steps and
' chart options, with the default choices read from the application settings when it is
' constructed. Each step receives the RaiseSelectionCompletedEvent and RaiseSelectionStartedEvent
' delegates, so its changes come back through HandleSelectionCompleted and HandleSelectionStarted.
' Those handlers copy choices from the steps into this wizard's fields and switch steps, Next and
' Finish on or off. GetValuesArray and GetLabelsArray turn those choices into a lazily built,
' cached DataSource for preview data, and drop to sample data when the query throws or returns
' nothing. Finish checks the Charting license, validates the steps, copies their final settings
' into the properties and writes the options back into the same settings tree the constructor
' reads, so the next wizard starts from them.
Imports System.Windows.Forms.DataVisualization.Charting

Imports GalvaVik.DesignerUI.BlockEditor
Imports GalvaVik.Designer
Imports TSWizards

Imports GalvaVik.Designer.SchemaManagement
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition

Imports cdfGen = GalvaVik.Designer.Cdf.Generated
Imports BaseClasses.Data

Namespace DesignerUI
	''' <summary>
	''' Charts wizard.
	''' </summary>
    Partial Public Class ChartsWizard

#Region "Member Variables"

        ''' <summary>
        ''' The ChartsPayload handed in by the caller. HandleSelectionCompleted overwrites its
        ''' FromTable with the table picked on the index step, and the title, format, joins-payload
        ''' and data-source code all read from it, so most paths expect it to be non-Nothing.
        ''' </summary>
        Private _Payload As ChartsPayload
        ''' <summary>
        ''' Mirrors the payload's FromTable. It is set in the constructor and again whenever the
        ''' data selection completes, and IsSecondJoinStepEnabled seeds its table list from it when
        ''' the first joins step has no joins.
        ''' </summary>
        Private _FromTable As XmlTableDefinition
        ''' <summary>
        ''' Refilled from the index step each time that step's selection completes; the same list
        ''' object is cleared and reused rather than replaced. Element 0 is the choice passed to
        ''' CreateDataSource, the label column in GetLabelsArray, and the table source for
        ''' CreateTransaction and GetDataBaseConnection.
        ''' </summary>
        Private _SelectItems As List(Of cdfGen.SelectType)
        ''' <summary>
        ''' When a cluster is set, several properties change meaning: Top reads 0, GenerateOthers
        ''' with its default argument reads False, and ShowLargestFirst is decided by chart type
        ''' instead of the stored choice.
        ''' </summary>
        Private _Cluster As cdfGen.ClusterType
        ''' <summary>
        ''' Top, remainder, percentage and sort start from application settings in
        ''' GetDefaultValuesFromAppInfo. They are overwritten from the options step when that step
        ''' completes, and _Top is read from it again on Finish.
        ''' </summary>
        Private _Top As Integer
        Private _GenerateOthers As Boolean
        Private _GeneratePercentage As Boolean
        Private _ShowLargestFirst As Boolean
        Private _ControlName As String
        Private _SelectedField As ColumnDefinition
        Private _CurrentTablename As String

        ''' <summary>
        ''' _ShowTitle starts from the ShowTitle setting. The two axis flags are filled only on
        ''' Finish from the options step check boxes, so ShowValueTitle and ShowIndexTitle read
        ''' False until then.
        ''' </summary>
        Private _ShowTitle As Boolean
        Private _ShowYAxisTitle As Boolean
        Private _ShowXAxisTitle As Boolean

        ''' <summary>
        ''' Holds the settings default until the options step is initialized. After that, every read
        ''' of the UsePalette property refreshes it from the palette radio button.
        ''' </summary>
        Private _UsePalette As Boolean
        ''' <summary>
        ''' Cache for the preview query built by GetValuesArray or GetLabelsArray. It is set back to
        ''' Nothing when the index step or the first joins step completes, so the next preview
        ''' rebuilds it from the new choices.
        ''' </summary>
        Private _DataSource As DataSource
        ''' <summary>
        ''' _Palette and _Color are the current choices, while _DefaultPalette and _DefaultColor
        ''' record what the settings supplied at construction.
        ''' </summary>
        Private _Palette As ChartColorPalette
        Private _DefaultPalette As ChartColorPalette

        ''' <summary>
        ''' Both start True and are set on Finish from whether the palette and single-color combo
        ''' boxes on the options step show the item whose text is Default.
        ''' </summary>
        Private _UseDefaultPalette As Boolean = True
        Private _UseDefaultColor As Boolean = True

        Private _Color As Color
        Private _DefaultColor As Color

        ''' <summary>
        ''' Size and bar thickness are read from the options step only on Finish; until then they
        ''' stay 0.
        ''' </summary>
        Private _ChartHeight As Integer
        Private _ChartWidth As Integer
        Private _BarThickness As Integer
        Private _LabelAngle As Integer
        ''' <summary>
        ''' Stays Nothing unless the ShowInsideChart setting has a non-empty value.
        ''' </summary>
        Private _ShowInside As String

        Private _CustomProperty As String

        ''' <summary>
        ''' _usedataSource is switched to False when a preview query throws or returns no rows, and
        ''' GetValuesArray and GetLabelsArray then go straight to sample data; completing the first
        ''' joins step turns it back on. _showWarningMessage is cleared when the slow-database
        ''' warning dialog returns Abort, which silences later warnings from this instance.
        ''' </summary>
        Private _usedataSource As Boolean = True
        Private _showWarningMessage As Boolean = True


        'wizard steps
        Private _step0 As SelectChartTypeStep
        ''' <summary>
        ''' The steps are created in CreateSteps and chained in OnLoadSteps. _step2 stays Nothing
        ''' unless the hosting dialog is inside a panel, and IsSecondJoinStepEnabled returns False
        ''' in that case.
        ''' </summary>
        Private _step05 As SelectIndexFieldsStep
        Private _Step06 As ChartOptionsStep
        Private _step1 As JoinsSelectionStep
        Private _step2 As JoinsSelectionStep

        ''' <summary>
        ''' These names are assigned to the steps in CreateSteps and compared with CurrentStep.Name
        ''' in the selection handlers, so a step's Name and its constant must stay equal for the
        ''' handlers to pick the right branch.
        ''' </summary>
        Private Const SELECT_CHART_TYPE_STEP As String = "SelectChartTypeStep"
        Private Const SELECT_INDEX_STEP As String = "SelectIndexStep"
        Private Const JOINS_STEP_1 As String = "JoinsStep1"
        Private Const JOINS_STEP_2 As String = "JoinsStep2"

        Private Const CHART_OPTIONS_STEP As String = "ChartsOptionsStep"


        'parent dialog
        Private _parentDlg As Form

        '********************************Events for ChartsWizard ***********************************
        Public Event SelectionCompleted(ByVal sender As BaseStep)
        ''' <summary>
        ''' The steps receive this delegate rather than the event itself. Calling it runs
        ''' RaiseSelectionCompletedEventHandler, which raises SelectionCompleted, and the
        ''' constructor subscribes HandleSelectionCompleted to that event. The field is typed with
        ''' the delegate declared in SumsCountsWizard, not the one declared on the next line.
        ''' </summary>
        Public RaiseSelectionCompletedEvent As SumsCountsWizard.RaiseSelectionCompletedDelegate = AddressOf RaiseSelectionCompletedEventHandler
        Public Delegate Sub RaiseSelectionCompletedDelegate(ByVal sender As BaseStep)

        Private Sub RaiseSelectionCompletedEventHandler(ByVal sender As BaseStep)
            RaiseEvent SelectionCompleted(sender)
        End Sub

        ''' <summary>
        ''' This event is raised whenever the user does something that starts the selection proces,
        ''' like deleting a join.  Some dialogs handle this event by disabling the Finish button
        ''' because the selection is no longer complete.
        ''' </summary>
        Public Event SelectionStarted()
        ''' <summary>
        ''' Same pattern for SelectionStarted: steps call this delegate, the handler raises the
        ''' event, and HandleSelectionStarted, wired in the constructor, disables Finish.
        ''' </summary>
        Public RaiseSelectionStartedEvent As SumsCountsWizard.RaiseSelectionStartedDelegate = AddressOf RaiseSelectionStartedEventHandler
        Public Delegate Sub RaiseSelectionStartedDelegate()

        Private Sub RaiseSelectionStartedEventHandler()
            RaiseEvent SelectionStarted()
        End Sub

#End Region

#Region "Global variable needed in Fragment 'SummaryReportChartProperties.vb'"
        ''' <summary>
        ''' Written by SetChartProperties with the UI-name forms of the title and axis names,
        ''' alongside the differently formatted names it stores in ChartProperty.
        ''' </summary>
        Friend WizardChartTitle As String = ""
        Friend WizardVerticalTitle As String = ""
        Friend WizardHorizontalTitle As String = ""
#End Region

#Region "Property"

        Private _chartProperties As SpecialChartProperties

#End Region

#Region "Wizard buttons"

        Friend ReadOnly Property WizardNextButton() As Control
            Get
                Return [next]
            End Get
        End Property

        Friend ReadOnly Property WizardCancelButton() As Control
            Get
                Return cancel
            End Get
        End Property

        Friend ReadOnly Property WizardFinishButton() As Control
            Get
                Return finish
            End Get
        End Property

#End Region

#Region "DO NOT"

        ''' <summary>
        ''' Join list chosen on the first joins step, or Nothing when that step does not exist.
        ''' HandleSelectionCompleted and ValidateSteps treat Nothing as an incomplete selection, and
        ''' the value is passed to CreateDataSource for previews.
        ''' </summary>
        Friend Property SelectedModifiedJoinList() As List(Of Join)
            Get
                If _step1 Is Nothing Then
                    Return Nothing
                End If

                Return _step1.SelectedModifiedJoinList
            End Get
            Set(ByVal value As List(Of Join))
                If _step1 Is Nothing Then
                    Return
                End If

                _step1.SelectedModifiedJoinList = value
            End Set
        End Property


        ''' <summary>
        ''' Same as SelectedModifiedJoinList, but for the second joins step, which exists only when
        ''' the dialog is inside a panel.
        ''' </summary>
        Friend Property SelectedModifiedJoinList2() As List(Of Join)
            Get
                If _step2 Is Nothing Then
                    Return Nothing
                End If

                Return _step2.SelectedModifiedJoinList
            End Get
            Set(ByVal value As List(Of Join))
                If _step2 Is Nothing Then
                    Return
                End If

                _step2.SelectedModifiedJoinList = value
            End Set
        End Property


#End Region

#Region "access to the member variables"

        ''' <summary>
        ''' Check to whether to use configuartion dialog choices or to use sample data.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property UseDataSource() As Boolean
            Get
                ' Read by GetValuesArray and GetLabelsArray; False sends both of them to sample
                ' data without touching the database.
                Return _usedataSource
            End Get

            Set(ByVal value As Boolean)
                _usedataSource = value
            End Set
        End Property

        Friend Property DataSource() As DataSource
            Get
                Return _DataSource
            End Get
            Set(ByVal value As DataSource)
                _DataSource = value
            End Set
        End Property


        Friend Property CustomProperty() As String
            Get
                Return _CustomProperty
            End Get
            Set(ByVal value As String)
                _CustomProperty = value
            End Set
        End Property

        Friend Property ShowTitle() As Boolean
            Get
                Return _ShowTitle
            End Get

            Set(ByVal value As Boolean)
                _ShowTitle = value
            End Set
        End Property

        Friend Property LabelAngle() As Integer
            Get
                Return _LabelAngle
            End Get

            Set(ByVal value As Integer)
                _LabelAngle = value
            End Set
        End Property

        Friend Property UseDefaultPalette() As Boolean
            Get
                Return _UseDefaultPalette
            End Get

            Set(ByVal value As Boolean)
                _UseDefaultPalette = value
            End Set
        End Property

        Friend Property UseDefaultColor() As Boolean
            Get
                Return _UseDefaultColor
            End Get

            Set(ByVal value As Boolean)
                _UseDefaultColor = value
            End Set
        End Property

        Friend Property ShowInside() As String
            Get
                Return _ShowInside
            End Get

            Set(ByVal value As String)
                _ShowInside = value
            End Set
        End Property

        ''' <summary>
        ''' Check to whether to show x aix title like index name.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property ShowXAxisTitle() As Boolean
            Get
                Return _ShowXAxisTitle
            End Get
        End Property

        ''' <summary>
        ''' Check to whether to show y aix title like value name.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property ShowYAxisTitle() As Boolean
            Get
                Return _ShowYAxisTitle
            End Get
        End Property

        ''' <summary>
        ''' Check to whether to show value title based on ChartType.
        ''' For Bar and Pie chart, it, arrounding by vertical line, is vertical.
        ''' For Line and column chart, it, arrounding by horizontal line, is horizontal.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property ShowValueTitle() As Boolean
            Get
                ' Bar and Pie take the Y-axis flag for the value title and other types take the
                ' X-axis flag. For example, a Column chart with only _ShowXAxisTitle set shows the
                ' value title but not the index title.
                If Me.ChartType = "Bar" OrElse Me.ChartType = "Pie" Then
                    Return _ShowYAxisTitle
                Else
                    Return _ShowXAxisTitle
                End If
            End Get
        End Property

        ''' <summary>
        ''' Check to whether to show index title based on ChartType.
        ''' For Bar and Pie chart, it, arrounding by vertical line, is vertical.
        ''' For Line and column chart, it, arrounding by horizontal line, is horizontal.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property ShowIndexTitle() As Boolean
            Get
                If Me.ChartType = "Bar" OrElse Me.ChartType = "Pie" Then
                    Return _ShowXAxisTitle
                Else
                    Return _ShowYAxisTitle
                End If
            End Get
        End Property

        ''' <summary>
        ''' Get the chart value format.
        ''' </summary>
        ''' <value></value>
        ''' <returns>Format.</returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property Format() As String
            Get
                ' Returns an empty string when there is no payload. Otherwise it returns the
                ' payload's value-column format, falling back to 0.00 when that format is empty,
                ' so a value of 3.14159 would display as 3.14.
                If Payload Is Nothing Then
                    Return ""
                End If

                Dim formatString As String = CommonUtils.GetFormatForValueColumn(Payload)
                If String.IsNullOrEmpty(formatString) Then
                    formatString = "0.00"
                End If
                Return formatString
            End Get
        End Property

        ''' <summary>
        ''' Get the value title based on ChartType.
        ''' For Bar and Pie chart, it, arrounding by vertical line, is vertical.
        ''' For Line and column chart, it, arrounding by horizontal line, is horizontal.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property ValueTitle() As String
            Get
                ' Only Bar puts values on the horizontal axis, matching the swap
                ' SetChartProperties makes for Bar; every other type reads the value title from
                ' VerticalAxisName.
                If Me.ChartType = "Bar" Then
                    Return ChartProperty.HorizontalAxisName
                Else
                    Return ChartProperty.VerticalAxisName
                End If
            End Get
        End Property

        ''' <summary>
        ''' Get the index title based on ChartType.
        ''' For Bar and Pie chart, it, arrounding by vertical line, is vertical.
        ''' For Line and column chart, it, arrounding by horizontal line, is horizontal.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property IndexTitle() As String
            Get
                If Me.ChartType = "Bar" Then
                    Return ChartProperty.VerticalAxisName
                Else
                    Return ChartProperty.HorizontalAxisName
                End If
            End Get
        End Property


        ''' <summary>
        ''' Check to whether the chart color has been set.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property UsePalette() As Boolean
            Get
                ' The radio button is consulted only after the options step is initialized,
                ' because its controls are not ready before that. Each read then stores the
                ' current state into _UsePalette.
                If _Step06 IsNot Nothing AndAlso _Step06.IsInitialized = True Then
                    _UsePalette = _Step06.rbtnUsePalette.Checked
                End If

                Return _UsePalette
            End Get
        End Property

        ''' <summary>
        ''' Get the user-selected palette.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Palette() As ChartColorPalette
            Get
                Return _Palette
            End Get

            Set(ByVal value As ChartColorPalette)
                _Palette = value
            End Set
        End Property


        ''' <summary>
        ''' Get the user-selected single color.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Color() As Color
            Get
                Return _Color
            End Get

            Set(ByVal value As Color)
                _Color = value
            End Set
        End Property

        ''' <summary>
        ''' Get the recorded palette which user-selected.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property DefaultPalette() As ChartColorPalette
            Get
                Return _DefaultPalette
            End Get

            Set(ByVal value As ChartColorPalette)
                _DefaultPalette = value
            End Set
        End Property


        ''' <summary>
        ''' Get the recorded single color which user-selected.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property DefaultColor() As Color
            Get
                Return _DefaultColor
            End Get

            Set(ByVal value As Color)
                _DefaultColor = value
            End Set
        End Property

        Friend ReadOnly Property ChartHeight() As Integer
            Get
                Return _ChartHeight
            End Get
        End Property

        Friend ReadOnly Property ChartWidth() As Integer
            Get
                Return _ChartWidth
            End Get
        End Property

        Friend ReadOnly Property BarThickness() As Integer
            Get
                Return _BarThickness
            End Get
        End Property

        Friend ReadOnly Property SelectItems() As List(Of cdfGen.SelectType)
            Get
                Return _SelectItems
            End Get
        End Property

        Friend ReadOnly Property Cluster() As cdfGen.ClusterType
            Get
                Return _Cluster
            End Get
        End Property

        ''' <summary>
        ''' With the default argument True, a cluster forces False regardless of the stored choice;
        ''' passing False reads the raw setting. For example, _GenerateOthers True with a cluster
        ''' set reads False, but True when called with False.
        ''' </summary>
        Friend Property GenerateOthers(Optional ByVal considerCluster As Boolean = True) As Boolean
            Get
                If considerCluster Then
                    Return _GenerateOthers AndAlso (Cluster Is Nothing)
                Else
                    Return _GenerateOthers
                End If
            End Get

            Set(ByVal value As Boolean)
                _GenerateOthers = value
            End Set
        End Property

        Friend ReadOnly Property ControlName() As String
            Get
                Return _ControlName
            End Get
        End Property

        Friend ReadOnly Property SelectedField() As ColumnDefinition
            Get
                Return _SelectedField
            End Get
        End Property

        Friend Property GeneratePercentage() As Boolean
            Get
                Return _GeneratePercentage
            End Get

            Set(ByVal value As Boolean)
                _GeneratePercentage = value
            End Set
        End Property


        ''' <summary>
        ''' With no cluster, the stored choice is returned. With a cluster, Bar charts get False and
        ''' all others get True. The setter always stores the value, and that value is seen again
        ''' once the cluster is cleared.
        ''' </summary>
        Friend Property ShowLargestFirst() As Boolean
            Get
                If Cluster Is Nothing Then
                    Return _ShowLargestFirst
                End If

                If Me.ChartType = "Bar" Then
                    Return False
                Else
                    Return True
                End If
            End Get

            Set(ByVal value As Boolean)
                _ShowLargestFirst = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the control's Top position. It returns 0 whenever a cluster is set, which is why
        ''' GetValuesArray and GetLabelsArray then fall back to the cluster's PeriodsShown for the
        ''' row count.
        ''' </summary>
        Friend Shadows Property Top() As Integer
            Get
                If Cluster Is Nothing Then
                    Return _Top
                Else
                    Return 0
                End If
            End Get

            Set(ByVal value As Integer)
                _Top = value
            End Set
        End Property

        ''' <summary>
        ''' Alias of the table joined on the first joins step. GetValuesArray and GetLabelsArray put
        ''' it on the value select when it is non-empty.
        ''' </summary>
        Friend ReadOnly Property JoinedTableAlias() As String
            Get
                If _step1 Is Nothing Then
                    Return Nothing
                End If
                Return _step1.JoinedTableAlias
            End Get
        End Property

        Friend ReadOnly Property JoinedTableAlias2() As String
            Get
                If _step2 Is Nothing Then
                    Return Nothing
                End If
                Return _step2.JoinedTableAlias
            End Get
        End Property

        Friend ReadOnly Property Payload() As ChartsPayload
            Get
                Return _Payload
            End Get
        End Property

        Friend ReadOnly Property CurrentTableName() As String
            Get
                Return _CurrentTablename
            End Get
        End Property

        ''' <summary>
        ''' Stored inside ChartProperty rather than in a field, so ChartProperty must exist before
        ''' this is read or set. The values compared elsewhere are Column, Line, Pie and Bar.
        ''' </summary>
        Friend Property ChartType() As String
            Get
                Return ChartProperty.ChartType.ToString
            End Get
            Set(ByVal value As String)
                ChartProperty.ChartType = value
            End Set
        End Property

        ''' <summary>
        ''' The constructor calls this before assigning ChartType, because the ChartType setter
        ''' writes into ChartProperty and would fail if it were Nothing.
        ''' </summary>
        Private Sub CreateChartProperty()
            Me.ChartProperty = New SpecialChartProperties()
        End Sub

        Friend Property ChartProperty() As SpecialChartProperties
            Get
                Return _chartProperties
            End Get
            Set(ByVal value As SpecialChartProperties)
                _chartProperties = value
            End Set
        End Property


#End Region

#Region "Constructor"
        Private Sub InitializeSteps()
        End Sub

		''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="parentDlg">Store the Parent Dialog so that the OK click and the Cancel click can be handled.</param>
		''' <remarks></remarks>
        Friend Sub New(ByVal parentDlg As Form, ByVal chartsPayload As ChartsPayload, ByVal tableName As String)
            'Set the payload object
            _Payload = chartsPayload

            'Create chart property for chart configuration
            CreateChartProperty()

            'reset Datasource object.
            _DataSource = Nothing

            ' The default chart type is set with a default option in the app info settings.
            ' Setting ChartType property of special chart properties
            Me.ChartType = DesignerSettings.Current.ChartType

            ' The from table is taken from the payload only when one was supplied; otherwise
            ' _FromTable stays Nothing until the data selection completes.
            If _Payload IsNot Nothing Then
                Dim tempPayload As ChartsPayload = _Payload
                _FromTable = tempPayload.FromTable
            End If
            _CurrentTablename = tableName

            'initial the default value for the chart property 
            GetDefaultValuesFromAppInfo()

            'get the parent dialog that is hosting this wizard 
            _parentDlg = parentDlg

            ' Add Handler To Handle the Selection on the wizard steps. This will also enable and disable the
            ' Wizard navigation buttons.
            RemoveHandler SelectionCompleted, AddressOf HandleSelectionCompleted
            ' Removing before adding keeps the handler from being attached twice, which would run
            ' every selection pass twice.
            AddHandler SelectionCompleted, AddressOf HandleSelectionCompleted

            'Add Handler To Handle the SelectionStarted when ever the Selection is disturbed on the wizard steps.
            RemoveHandler SelectionStarted, AddressOf HandleSelectionStarted
            AddHandler SelectionStarted, AddressOf HandleSelectionStarted

            'VS Designer Handler
            InitializeComponent()

            'Set the Dialog Result of the Finish Button
            finish.DialogResult = DialogResult.OK

            ' Add the list of types
            CreateSteps()
            InitializeSteps()

            ' Initially the Finish Button is always set to false, so that the user Mandatorily
            ' Completes the first step of the wizard before he decides to quit.
            finish.Enabled = False

            ' The steps are only created here. They are added to the wizard and linked to each
            ' other in OnLoadSteps, when LoadSteps is raised.
            AddHandler LoadSteps, AddressOf OnLoadSteps


            ' Adds an ampersand so Alt+F activates Finish; a caption that differs from Finish is
            ' left as it is.
            If finish.Text = "Finish" Then
                finish.Text = "&Finish"
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Fills the option fields from application settings and is called from the constructor
        ''' before any step exists. Palette and single color are read for the Large device size, and
        ''' the other options for the block editor's current device size. Each text option counts as
        ''' on only on a case-insensitive match with a fixed string, so a missing or empty option
        ''' reads as off.
        ''' </summary>
        Private Sub GetDefaultValuesFromAppInfo()
            'Get the Default custom chart values

            Dim curDevice As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize()
            Dim paletteString As String = AppInfoSettings.Current.GetOptionString("ColorPalette", "GeneralAppOptions/ChartsConfiguration", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

            'Get the Default Palette.
            Dim paletteNames As String() = [Enum].GetNames(GetType(ChartColorPalette))
            ' The setting is matched case-insensitively against the ChartColorPalette member
            ' names. GetNames and GetValues return members in the same order, so paletteIndex
            ' picks the matching value; an unknown or empty name falls back to the first value.
            Dim paletteValues As Integer() = DirectCast(CObj([Enum].GetValues(GetType(ChartColorPalette))), Integer())
            Dim paletteIndex As Integer
            Dim isColorFound As Boolean = False
            For paletteIndex = 0 To paletteNames.Length - 1
                If String.Equals(paletteString, paletteNames(paletteIndex), StringComparison.InvariantCultureIgnoreCase) Then
                    _Palette = CType(paletteValues(paletteIndex), ChartColorPalette)
                    isColorFound = True
                    Exit For
                End If
            Next
            If Not isColorFound Then
                _Palette = CType(paletteValues(0), ChartColorPalette)
            End If
            paletteString = _Palette.ToString()
            DefaultPalette = _Palette

            'Get the Default Color.
            Dim colorString As String = AppInfoSettings.Current.GetOptionString("Color", "GeneralAppOptions/ChartsConfiguration", "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

            ' Same lookup for the single color, against KnownColor names, with the first
            ' KnownColor value as the fallback.
            Dim colorNames As String() = [Enum].GetNames(GetType(System.Drawing.KnownColor))
            Dim colorValues As Integer() = DirectCast(CObj([Enum].GetValues(GetType(System.Drawing.KnownColor))), Integer())
            Dim colorIndex As Integer
            Dim isColorFound1 As Boolean = False
            For colorIndex = 0 To colorNames.Length - 1
                If String.Equals(colorString, colorNames(colorIndex), StringComparison.InvariantCultureIgnoreCase) Then
                    _Color = Color.FromKnownColor(CType(colorValues(colorIndex), KnownColor))
                    isColorFound1 = True
                    Exit For
                End If
            Next
            If Not isColorFound1 Then
                _Color = Color.FromKnownColor(CType(colorValues(0), KnownColor))
            End If
            DefaultColor = _Color

            ' True only when the option text equals True ignoring case, so tRUE counts while Yes
            ' or an empty string gives False. UpdateOptionValue writes Boolean.TrueString or
            ' FalseString back, so its output round-trips.
            If Not String.IsNullOrEmpty(AppInfoSettings.Current.GetOptionString("UsePalette", "NewPageOptions/WebPageOptions/ChartsConfiguration", "", curDevice)) AndAlso _
               String.Equals(AppInfoSettings.Current.GetOptionString("UsePalette", "NewPageOptions/WebPageOptions/ChartsConfiguration", "", curDevice), Boolean.TrueString, StringComparison.InvariantCultureIgnoreCase) Then
                _UsePalette = True
            Else
                _UsePalette = False
            End If

            ' Descending turns on largest-first; Ascending or anything else leaves it off. These
            ' are the same strings UpdateOptionValue writes for the sort radio buttons.
            If Not String.IsNullOrEmpty(AppInfoSettings.Current.GetOptionString("SortValues", "NewPageOptions/WebPageOptions/ChartsConfiguration/Display", "", curDevice)) AndAlso _
               String.Equals(AppInfoSettings.Current.GetOptionString("SortValues", "NewPageOptions/WebPageOptions/ChartsConfiguration/Display", "", curDevice), "Descending", StringComparison.InvariantCultureIgnoreCase) Then
                _ShowLargestFirst = True
            Else
                _ShowLargestFirst = False
            End If

            ' Matches the Percentage of total text that UpdateOptionValue writes when the
            ' percentage radio button is checked.
            If Not String.IsNullOrEmpty(AppInfoSettings.Current.GetOptionString("ShowValuesAs", "NewPageOptions/WebPageOptions/ChartsConfiguration/Display", "", curDevice)) AndAlso _
              String.Equals(AppInfoSettings.Current.GetOptionString("ShowValuesAs", "NewPageOptions/WebPageOptions/ChartsConfiguration/Display", "", curDevice), "Percentage of total", StringComparison.InvariantCultureIgnoreCase) Then
                _GeneratePercentage = True
            Else
                _GeneratePercentage = False
            End If

            If Not String.IsNullOrEmpty(AppInfoSettings.Current.GetOptionString("ShowTitle", "NewPageOptions/WebPageOptions/ChartsConfiguration/Title", "", curDevice)) AndAlso _
                String.Equals(AppInfoSettings.Current.GetOptionString("ShowTitle", "NewPageOptions/WebPageOptions/ChartsConfiguration/Title", "", curDevice), Boolean.TrueString, StringComparison.InvariantCultureIgnoreCase) Then
                _ShowTitle = True
            Else
                _ShowTitle = False
            End If


            ' IncludeRemainder backs GenerateOthers, the extra last entry that the value reversal
            ' and ReverseLabel keep at the end.
            If Not String.IsNullOrEmpty(AppInfoSettings.Current.GetOptionString("IncludeRemainder", "NewPageOptions/WebPageOptions/ChartsConfiguration/Display", "", curDevice)) AndAlso _
               String.Equals(AppInfoSettings.Current.GetOptionString("IncludeRemainder", "NewPageOptions/WebPageOptions/ChartsConfiguration/Display", "", curDevice), Boolean.TrueString, StringComparison.InvariantCultureIgnoreCase) Then
                _GenerateOthers = True
            Else
                _GenerateOthers = False
            End If

            _LabelAngle = AppInfoSettings.Current.GetOptionInteger("XAxisLabelOrientation", "NewPageOptions/WebPageOptions/ChartsConfiguration/Label", -50, curDevice)

            ' Copied only when non-empty, so otherwise _ShowInside keeps Nothing.
            If Not String.IsNullOrEmpty(AppInfoSettings.Current.GetOptionString("ShowInsideChart", "NewPageOptions/WebPageOptions/ChartsConfiguration/Label", "", curDevice)) Then
                _ShowInside = AppInfoSettings.Current.GetOptionString("ShowInsideChart", "NewPageOptions/WebPageOptions/ChartsConfiguration/Label", "", curDevice)
            End If

            'Get the Default number of rows for charting
            If DesignerSettings.Current.TopRowsForChart > 0 Then
                ' Only a positive TopRowsForChart is used, and zero or a negative number stores 0.
                ' Assigning through Top writes _Top even when a cluster would make the getter read
                ' 0.
                Me.Top = DesignerSettings.Current.TopRowsForChart
            Else
                Me.Top = 0
            End If
        End Sub

#Region "Handle the Selection Events"

        ' To Handle when ever the Selection is disturbed on the wizard steps.
        Private Sub HandleSelectionStarted()
            ' On Selection state started make the Finish Button disabled till the Selection 
            ' is not completed.
            finish.Enabled = False

            ' Ensure that if user changes the table to join on for a related field that it gets reset.
            ' and the dependent steps are disabled.
            If CurrentStep.Name = SELECT_INDEX_STEP Then
                ' A change on the index step invalidates everything after it. The options and both
                ' join steps are disabled and Next is turned off until HandleSelectionCompleted
                ' enables them again.
                Me.DisableStep(_Step06)
                Me.DisableStep(_step1)
                Me.DisableStep(_step2)
                [next].Enabled = False
            End If
        End Sub


        ''' <summary>
		''' Handles the SelectionComplete EventHandler.
		''' </summary>
		''' <param name="sender">Sender base step.</param>
		''' <remarks></remarks>
		Private Sub HandleSelectionCompleted(ByVal sender As BaseStep)
            ' jointStepActivated becomes the Next button's enabled state at the end. bSelected
            ' stays True unless a join step still lacks a join list, in which case Finish stays
            ' off.
            Dim jointStepActivated As Boolean = False
            Dim bSelected As Boolean = True
            ' Ensures that the Finish Button is Enabled when ever a Selection is complete...
            ' Return Control if the Calling Step is not the Index Fields Step...
            Select Case CurrentStep.Name
                ' The chart type and index steps share one branch because either can complete the
                ' data selection. Coming from the chart type step, it proceeds only when the index
                ' step exists and has a selected field with a non-Nothing UniqueName.
                Case SELECT_INDEX_STEP, SELECT_CHART_TYPE_STEP
                    If CurrentStep.Name = SELECT_CHART_TYPE_STEP Then
                        If Not Me._step05 Is Nothing Then
                            If Me._step05.SelectedField Is Nothing Then
                                Return
                            Else
                                If Me._step05.SelectedField.UniqueName Is Nothing Then
                                    Return
                                End If
                            End If
                        Else
                            Return
                        End If
                    ElseIf CurrentStep.Name = SELECT_INDEX_STEP Then
                        ' Finishing the index step drops the cached data source, so the next
                        ' preview queries with the new fields.
                        If Not Me._Step06 Is Nothing Then
                            _DataSource = Nothing
                        End If
                    End If


                    ' The payload's FromTable becomes the linked definition of the table chosen on
                    ' the index step, and _FromTable mirrors it a few lines below.
                    _Payload.FromTable = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(Me._step05.SelectedTable)

                    If _SelectItems Is Nothing Then
                        _SelectItems = New List(Of cdfGen.SelectType)
                    End If
                    ' The list is refilled item by item from the index step, so SelectItems
                    ' reflects the latest selection without holding that step's own list object.
                    _SelectItems.Clear()

                    For Each select1 As cdfGen.SelectType In _step05.SelectItems
                        _SelectItems.Add(select1)
                    Next

                    _Cluster = _step05.Cluster

                    _ControlName = _step05.ControlName
                    _SelectedField = _step05.SelectedField

                    'Sets the ChartProperties Title, VerticalAxisName and HorizontalAxisName
                    SetChartProperties()

                    _FromTable = _Payload.FromTable

                    ' after the user has selected the table to use for group by/index
                    ' field enable the chart options step in case user used to go back and forth
                    jointStepActivated = True

                    ' The joins step works from a SumsAndCountsPayload, so the index step's joins
                    ' and the payload's target are repackaged before ApplyPayload.
                    Dim sp As SumsAndCountsPayload = CreateSumsAndCountsPayloadFromChartsPayloadForJoinsStep()

                    _step1.ApplyPayload(sp, _step05.SelectedTable)

                    ' No join list on the first step means the selection is incomplete. Finish is
                    ' disabled, the second step's list is cleared, and the first step's Edit and
                    ' More flags are reset before its diagrams are rebuilt.
                    If SelectedModifiedJoinList Is Nothing Then
                        Me.finish.Enabled = False
                        bSelected = False

                        If _step2 IsNot Nothing Then
                            _step2.SelectedModifiedJoinList = Nothing
                        End If

                        'Reset and initialize diagram.
                        _step1.EditWasClicked = False
                        _step1.MoreWasClicked = False
                        _step1.InitializeDiagrams(True)
                    End If

                    ' The first joins step is enabled only when it reports more than one join list
                    ' to choose from.
                    If Not Me._step1.IsMultipleJoinLists() Then
                        Me.DisableStep(_step1)
                    Else
                        Me.EnableStep(_step1)
                    End If

                    ' IsSecondJoinStepEnabled also loads the second step's lists through
                    ' ApplyToLists, so it runs before that step's join list is checked.
                    If Not Me.IsSecondJoinStepEnabled() Then
                        Me.DisableStep(_step2)
                    Else
                        Me.EnableStep(_step2)

                        If _step2 IsNot Nothing AndAlso _step2.SelectedModifiedJoinList Is Nothing Then
                            Me.finish.Enabled = False
                            bSelected = False

                            'Reset and initialize diagram.
                            _step2.EditWasClicked = False
                            _step2.MoreWasClicked = False
                            _step2.InitializeDiagrams(True)
                        End If
                    End If

                    ' The options step opens whenever the data selection completes, even if Finish
                    ' stays off because of missing joins.
                    Me.EnableStep(_Step06)

                    If bSelected Then
                        finish.Enabled = True
                    End If


                ' Completing the first joins step may open the second. The cached data source is
                ' dropped and live data is switched back on, so previews pick up the new joins.
                Case JOINS_STEP_1
                    If IsSecondJoinStepEnabled() Then
                        Me.EnableStep(_step2)
                        jointStepActivated = True

                        If _step2 IsNot Nothing AndAlso _step2.SelectedModifiedJoinList Is Nothing Then
                            Me.finish.Enabled = False
                            'Reset and initialize diagram.
                            _step2.InitializeDiagrams(True)
                        End If
                    Else
                        Me.DisableStep(_step2)
                        jointStepActivated = False
                    End If

                    _DataSource = Nothing
                    ' reset the use of the data source when ever the selection is either completed or started
                    UseDataSource = True

                Case JOINS_STEP_2
                    jointStepActivated = False

                ' Completing the options step copies the row limit, remainder, percentage and sort
                ' choices; chart size and the title flags are taken only on Finish.
                Case CHART_OPTIONS_STEP
                    _Top = _Step06.Top
                    _GenerateOthers = _Step06.GenerateOthers
                    _GeneratePercentage = _Step06.GeneratePercentage
                    _ShowLargestFirst = _Step06.ShowLargestFirst

                    jointStepActivated = True
            End Select

            ' A step name not listed in the Select Case leaves jointStepActivated False, so Next
            ' is disabled.
            [next].Enabled = jointStepActivated

            ' When the sender is a join step, Finish depends on both join steps. If either has a
            ' list whose selection is not complete, Finish stays off; when the sender itself is
            ' the complete one, focus moves to Next from step one or to Back from step two. With
            ' neither incomplete, Finish is enabled.
            If sender Is _step1 OrElse sender Is _step2 Then
                If (_step1 IsNot Nothing AndAlso _step1.SelectedModifiedJoinList IsNot Nothing AndAlso Not _step1.SelectionCompleted) _
                   OrElse (_step2 IsNot Nothing AndAlso _step2.SelectedModifiedJoinList IsNot Nothing AndAlso Not _step2.SelectionCompleted) Then
                    If sender Is _step1 AndAlso _step1.SelectedModifiedJoinList IsNot Nothing AndAlso _step1.SelectionCompleted Then
                        Me.[next].Focus()
                    ElseIf sender Is _step2 AndAlso _step2.SelectedModifiedJoinList IsNot Nothing AndAlso _step2.SelectionCompleted Then
                        Me.back.Focus()
                    End If

                    Me.finish.Enabled = False
                    Return
                End If

                'enable Finish when the join selection is complete.
                Me.finish.Enabled = True
            End If
        End Sub

        ''' <summary>
        ''' Derives the chart title and both axis names from the index step's selected field and the
        ''' payload's target. It stores quoted or column-UI versions in ChartProperty and plain UI
        ''' names in the Wizard title fields. It runs when the data selection completes and again on
        ''' Finish, after the final chart type is set, because the axis assignment depends on that
        ''' type.
        ''' </summary>
        Friend Sub SetChartProperties()
            If _chartProperties Is Nothing Then
                _chartProperties = New SpecialChartProperties()
            End If
            If _step05 IsNot Nothing Then
                _chartProperties.ChartTitle = _step05.GetTitleLabel(True)
                WizardChartTitle = _step05.GetTitleLabel(False)
            Else
                _chartProperties.ChartTitle = ""
            End If

            Dim valueOnHorizontalName As String
            Dim activeColName As String = ""
            If _step05 IsNot Nothing AndAlso _step05.SelectedField IsNot Nothing Then
                activeColName = CommonUtils.GetColumnUIName(_step05.SelectedField)
            End If

            Dim WizardActiveColUIName As String = ""
            If _step05 IsNot Nothing AndAlso _step05.SelectedField IsNot Nothing Then
                WizardActiveColUIName = CommonUtils.ConvertDBNameToUIName(_step05.SelectedField.DisplayName, True)
            End If

            Dim valueOnVerticalName As String = ""
            ' valueOnVerticalName titles a count by the target table's UI name, and
            ' valueOnHorizontalName, computed below, titles other actions by the target field.
            ' Both go through GetValueTitle with the payload's action.
            If Not _Payload Is Nothing AndAlso Not _Payload.TargetTable Is Nothing Then
                valueOnVerticalName = CommonUtils.GetValueTitle(CommonUtils.ConvertDBNameToUIName(_Payload.TargetTable.TableName, True), CommonUtils.GetAction(Payload))
            End If

            valueOnHorizontalName = ""
            Dim WizarValueOnHorizontalUIName As String = ""
            If Not _Payload Is Nothing Then
                valueOnHorizontalName = CommonUtils.GetValueTitle(CommonUtils.GetColumnUIName(_Payload.TargetField, _Payload.TargetTable), CommonUtils.GetAction(Payload))

                WizarValueOnHorizontalUIName = CommonUtils.ConvertDBNameToUIName(_Payload.TargetField, True)
            End If

            'the default chart type is column.
            Select Case Me.ChartType
                ' Column, Line and Pie put the value on the vertical axis and the index field on
                ' the horizontal one. A count title is wrapped in double quotes in ChartProperty
                ' but left unquoted in WizardVerticalTitle.
                Case "Column", "Line", "Pie"
                    If _Payload.Action = SumsAndCountsPayload.Actions.Count Then
                        _chartProperties.VerticalAxisName = """" & valueOnVerticalName & """"
                        _chartProperties.HorizontalAxisName = activeColName
                        WizardVerticalTitle = valueOnVerticalName
                        WizardHorizontalTitle = WizardActiveColUIName
                    Else
                        _chartProperties.VerticalAxisName = valueOnHorizontalName
                        _chartProperties.HorizontalAxisName = activeColName
                        WizardVerticalTitle = WizarValueOnHorizontalUIName
                        WizardHorizontalTitle = WizardActiveColUIName
                    End If

                ' Bar swaps the two axes: the index field goes to the vertical axis and the value
                ' title to the horizontal one. Any other chart type string leaves the axis names
                ' unchanged.
                Case "Bar"
                    If _Payload.Action = SumsAndCountsPayload.Actions.Count Then
                        _chartProperties.VerticalAxisName = activeColName
                        _chartProperties.HorizontalAxisName = """" & valueOnVerticalName & """"
                        WizardVerticalTitle = WizardActiveColUIName
                        WizardHorizontalTitle = valueOnVerticalName
                    Else
                        _chartProperties.VerticalAxisName = activeColName
                        _chartProperties.HorizontalAxisName = valueOnHorizontalName
                        WizardVerticalTitle = WizardActiveColUIName
                        WizardHorizontalTitle = WizarValueOnHorizontalUIName
                    End If
            End Select
        End Sub

        Private Sub JoinsSelectionDialog_Shown(ByVal sender As Object, ByVal e As ShowStepEventArgs)
        End Sub

        ''' <summary>
        ''' A pie chart is colored by palette. If the single-color radio button is checked when the
        ''' options step is shown for a pie chart, the palette radio button is selected instead.
        ''' </summary>
        Private Sub ChartPropertiesDialog_Shown(ByVal sender As Object, ByVal e As ShowStepEventArgs)
            If Me._Step06.IsInitialized AndAlso (Me._Step06.rbtnUseColor.Checked AndAlso Me.ChartType = "Pie") Then
                Me._Step06.rbtnUsePalette.Checked = True
            End If
        End Sub

        Private Sub NameSelectionDialog_Shown(ByVal sender As Object, ByVal e As ShowStepEventArgs)
        End Sub

#End Region

#Region "Create the Steps and its delegates"
        Protected Overrides Sub OnHelpClicked(ByVal e As System.EventArgs)
            HelpMenuHandler.ShowHelp(Me, "ChartingWizard")
        End Sub


        ''' <summary>
        ''' Without the Charting feature, the license message is shown and the parent's DialogResult
        ''' is set back to None. This cancels the OK that the finish button carries, so the parent
        ''' stays open.
        ''' </summary>
        Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)

            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Charting) Then
                GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.Charting)
                Me._parentDlg.DialogResult = DialogResult.None
                Return
            End If
            FinishLicensed()
        End Sub

        ''' <summary>What Finish does once Charting is licensed: the steps validated, their choices taken.</summary>
        Private Sub FinishLicensed()
            'this is the way to update the final step
            If ValidateSteps() = False Then
                ' A failed validation also keeps the parent open, and nothing is copied from the
                ' steps.
                Me._parentDlg.DialogResult = DialogResult.None
                Return
            End If

            ' Sets the Value of all The Properties on the Parent Dialog....
            ' Start off with the Common Properties
            _Top = _Step06.Top
            _ControlName = _step05.ControlName
            _SelectedField = _step05.SelectedField

            ' The final chart type comes from the chart type step's selection and is written both
            ' through the property and directly into _chartProperties.
            Me.ChartType = _step0.SelectedControl
            _chartProperties.ChartType = Me.ChartType
            _chartProperties.ChartTitle = _step05.ChartsTitle

            _ShowTitle = _Step06.cbxShowChartTitle.Checked
            _ShowXAxisTitle = _Step06.cbxShowXAxisTitle.Checked
            _ShowYAxisTitle = _Step06.cbxShowYAxisTitle.Checked

            _ChartHeight = _Step06.ChartHeight
            _ChartWidth = _Step06.ChartWidth
            _BarThickness = _Step06.BarThickness

            'Set the value for UsePalette property is decided by the retreived Option.
            If CType(_Step06.cbxPalette.SelectedItem, RichListItem).Text = "Default" Then
                ' When the visible item is Default, the palette or color comes from the defaults;
                ' any other item marks an explicit choice.
                _UseDefaultPalette = True
            Else
                Me.UseDefaultPalette = False
            End If

            'Set the value for UseColor property is decided by the retreived Option.
            If CType(_Step06.cbxSingleColor.SelectedItem, RichListItem).Text = "Default" Then
                _UseDefaultColor = True
            Else
                Me.UseDefaultColor = False
            End If

            'Sets the ChartProperties Title, VerticalAxisName and HorizontalAxisName
            SetChartProperties()

            ' Writes the options step's choices into the settings tree and saves it, so the next
            ' wizard's GetDefaultValuesFromAppInfo starts from them.
            Me.UpdateAISettingForChartWizardOptions()

            AppInfoSettings.Current.SaveAppSettings()

        End Sub

        ''' <summary>
        ''' Walks NewPageOptions, then WebPageOptions, then ChartsConfiguration, the same path
        ''' GetDefaultValuesFromAppInfo reads from, and hands each ChartsConfiguration node to
        ''' UpdateOptionValue. Nodes with other names are skipped.
        ''' </summary>
        Private Sub UpdateAISettingForChartWizardOptions()
            For Each pl As PropertySpec In AppInfoSettings.Current.PropertyTable.Properties
                If pl.Name = "NewPageOptions" AndAlso TypeOf pl.Value Is PropertyTable Then
                    For Each pl2 As PropertySpec In CType(pl.Value, PropertyTable).Properties
                        If pl2.Name = "WebPageOptions" Then
                            For Each pl3 As PropertySpec In CType(pl2.Value, PropertyTable).Properties
                                If pl3.Name = "ChartsConfiguration" Then
                                    Me.UpdateOptionValue(pl3)
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Function to Update Single PropertySpecs 
        ''' </summary>
        ''' <param name="ps"></param>
        ''' <remarks></remarks>
        Private Sub UpdateOptionValue(ByRef ps As PropertySpec)
            ' Recurses through nested property tables, since the read paths place options under
            ' Display, Title and Label below ChartsConfiguration, and sets each leaf by name from
            ' the options step controls. A node whose value is not a table is left unchanged.
            If TypeOf (ps.Value) Is PropertyTable Then
                Dim pt As PropertyTable = CType(ps.Value, PropertyTable)

                For Each pl4 As PropertySpec In pt.Properties
                    If Not (TypeOf (pl4.Value) Is PropertyTable) Then

                        ' UsePalette, ShowTitle and IncludeRemainder are written as True or False,
                        ' the forms GetDefaultValuesFromAppInfo compares against.
                        If pl4.Name = "UsePalette" Then
                            If Me._Step06.rbtnUsePalette.Checked Then
                                pl4.Value = Boolean.TrueString
                            Else
                                pl4.Value = Boolean.FalseString
                            End If
                        End If

                        If pl4.Name = "ShowTitle" Then
                            If Me._Step06.cbxShowChartTitle.Checked Then
                                pl4.Value = Boolean.TrueString
                            Else
                                pl4.Value = Boolean.FalseString
                            End If
                        End If

                        ' The axis-title options are written as Yes or No rather than True or
                        ' False.
                        If pl4.Name = "ShowXAxisTitle" Then
                            If Me._Step06.cbxShowXAxisTitle.Checked Then
                                pl4.Value = "Yes"
                            Else
                                pl4.Value = "No"
                            End If
                        End If

                        If pl4.Name = "ShowYAxisTitle" Then
                            If Me._Step06.cbxShowYAxisTitle.Checked Then
                                pl4.Value = "Yes"
                            Else
                                pl4.Value = "No"
                            End If
                        End If


                        If pl4.Name = "IncludeRemainder" Then
                            If Me._Step06.cbxReminder.Checked Then
                                pl4.Value = Boolean.TrueString
                            Else
                                pl4.Value = Boolean.FalseString
                            End If
                        End If

                        ' If neither radio button is checked, the stored value is kept. Percentage
                        ' of total is the text that GetDefaultValuesFromAppInfo turns into
                        ' GeneratePercentage.
                        If pl4.Name = "ShowValuesAs" Then
                            If Me._Step06.rbtnAbsoluteValue.Checked Then
                                pl4.Value = "Absolute values"
                            End If

                            If Me._Step06.rbtnPercentage.Checked Then
                                pl4.Value = "Percentage of total"
                            End If
                        End If

                        ' Descending is the text GetDefaultValuesFromAppInfo turns into
                        ' ShowLargestFirst. With neither radio button checked, the old value
                        ' stays.
                        If pl4.Name = "SortValues" Then
                            If Me._Step06.rbtnLargestFirst.Checked Then
                                pl4.Value = "Descending"
                            End If

                            If Me._Step06.rbtnSmallestFirst.Checked Then
                                pl4.Value = "Ascending"
                            End If
                        End If

                        ' The label angle text is stored as typed; the constructor reads it back
                        ' with GetOptionInteger.
                        If pl4.Name = "XAxisLabelOrientation" Then
                            pl4.Value = Me._Step06.tbxlabelAngle.Text
                        End If


                        ' Three combinations map to strings: inside bar without the edge box, the
                        ' edge box with nothing inside, and neither. Any other combination, such
                        ' as inside bar with the edge box checked, keeps the stored value.
                        If pl4.Name = "ShowInsideChart" Then
                            If Me._Step06.rbtnInsideBar.Checked AndAlso Me._Step06.cbxOnEdge.Checked = False Then
                                pl4.Value = "Label inside bar"
                            ElseIf Me._Step06.cbxOnEdge.Checked AndAlso Me._Step06.rbtnNoneInside.Checked Then
                                pl4.Value = "Value at bar end"
                            ElseIf Me._Step06.cbxOnEdge.Checked = False AndAlso Me._Step06.rbtnNoneInside.Checked Then
                                pl4.Value = "Nothing"
                            End If
                        End If


                        If pl4.Name = "InsideRepeaterWidth" Then
                            ' Not Important for Charting Wizard
                        End If

                        If pl4.Name = "InsideRepeaterHeight" Then
                            ' Not Important for Charting Wizard
                        End If

                        ' The outside sizes come from the width and height text boxes as typed,
                        ' while the inside sizes are left alone.
                        If pl4.Name = "OutsideRepeaterWidth" Then
                            pl4.Value = Me._Step06.tbxWidth.Text
                        End If

                        If pl4.Name = "OutsideRepeaterHeight" Then
                            pl4.Value = Me._Step06.tbxHeight.Text
                        End If

                    Else
                        Me.UpdateOptionValue(pl4)
                    End If
                Next
            End If
        End Sub

        Protected Overrides Sub OnVideoClicked(ByVal e As System.EventArgs)
            HelpMenuHandler.ShowVideo("Video:RoleBasedSecurity")
        End Sub

		''' <summary>
		''' Creates the various different Steps in the Wizard.
		''' </summary>
		''' <remarks></remarks>
		Private Sub CreateSteps()
			' First Step of the Wizard - Select Chart Type Step
			_step0 = New SelectChartTypeStep(Me.RaiseSelectionCompletedEvent)
			' All four chart check boxes share ChartTypeSelected, which takes the chart type from
			' the clicked box's Tag.
			_step0.Name = SELECT_CHART_TYPE_STEP
			AddHandler _step0.BarChart.Click, AddressOf Me.ChartTypeSelected
			AddHandler _step0.LineChart.Click, AddressOf Me.ChartTypeSelected
			AddHandler _step0.ColumnChart.Click, AddressOf Me.ChartTypeSelected
            AddHandler _step0.PieChart.Click, AddressOf Me.ChartTypeSelected

            'Load all Images for the Step
            Dim columnImg As Image = Main.MainForm.LoadImageResource("ColumnChart.png")
            Dim barImg As Image = Main.MainForm.LoadImageResource("BarChart.png")
            Dim lineImg As Image = Main.MainForm.LoadImageResource("LineChart.png")
            Dim pieImg As Image = Main.MainForm.LoadImageResource("PieChart.png")

            _step0.ColumnChart.Image = columnImg
            _step0.BarChart.Image = barImg
            _step0.LineChart.Image = lineImg
            _step0.PieChart.Image = pieImg

            ' The index step is built from the payload's target table, so the constructor must
            ' store _Payload before CreateSteps runs.
            _step05 = New SelectIndexFieldsStep(_Payload.TargetTable, Me.RaiseSelectionCompletedEvent, Me.RaiseSelectionStartedEvent)
            _step05.Name = SELECT_INDEX_STEP

			' Set Chart Options Step
			_Step06 = New ChartOptionsStep(Me.RaiseSelectionCompletedEvent, Me.RaiseSelectionStartedEvent)
			_Step06.Name = CHART_OPTIONS_STEP

			'The first joins step
			_step1 = New JoinsSelectionStep(Nothing, "", Nothing, "", Me.RaiseSelectionCompletedEvent, Me.RaiseSelectionStartedEvent, True, Nothing, 6, False)
			_step1.Name = JOINS_STEP_1

			'The second joins step, may not be visible depending on the join diagrams.
            If ChartsWizardDialog.Instance.IsInsidePanel Then
                ' Created only when the hosting dialog is inside a panel. Otherwise _step2 stays
                ' Nothing and OnLoadSteps adds no second joins crumb.
                _step2 = New JoinsSelectionStep(Nothing, "", Nothing, "", Me.RaiseSelectionCompletedEvent, Me.RaiseSelectionStartedEvent, True, Nothing, 6, False)
                _step2.Name = JOINS_STEP_2
            End If
        End Sub

        ''' <summary>
        ''' Adds the steps CreateSteps made, in the order chart type, data fields, joins (the second
        ''' joins step only inside a panel), chart options. Only the first crumb starts enabled; the
        ''' selection handlers open the others.
        ''' </summary>
        Private Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
            Dim joinsImage As Image = Main.MainForm.LoadImageResource("SumsCountsJoins.png")
            Dim joinsDisabledImage As Image = Main.MainForm.LoadImageResource("SumsCountsJoinsDisabled.png")
            Dim steps As New List(Of BaseStep)()
            Me.AddStep(_step0.Name, _step0, Main.MainForm.LoadImageResource("ColumnChart.png"), Main.MainForm.LoadImageResource("ColumnChart.png"), "Chart Type", True)
            steps.Add(_step0)
            Me.AddStep(_step05.Name, _step05, Main.MainForm.LoadImageResource("fields.gif"), Main.MainForm.LoadImageResource("fieldsDisabled.gif"), "Data", False)
            steps.Add(_step05)
            Me.AddStep(_step1.Name, _step1, joinsImage, joinsDisabledImage, "Joins", False)
            steps.Add(_step1)
            If _step2 IsNot Nothing Then
                Me.AddStep(_step2.Name, _step2, joinsImage, joinsDisabledImage, "Joins", False)
                steps.Add(_step2)
            End If
            Me.AddStep(_Step06.Name, _Step06, Main.MainForm.LoadImageResource("ThemeSelection.gif"), Main.MainForm.LoadImageResource("ThemeSelectionDisabled.gif"), "Options", False)
            steps.Add(_Step06)
            ' Neighbours are linked by name: step i gets step i-1 as previous and step i+1 as
            ' next, so the first step has no previous and the last no next. Without a second joins
            ' step, the first joins step's next is the options step.
            For i As Integer = 0 To steps.Count - 1
                If i > 0 Then steps(i).PreviousStep = steps(i - 1).Name
                If i < steps.Count - 1 Then steps(i).NextStep = steps(i + 1).Name
            Next
            Me.FirstStepName = _step0.Name
        End Sub

        ''' <summary>
        ''' Decides whether the second joins step applies and, as a side effect, loads that step's
        ''' join lists through ApplyToLists. It returns False outside a panel or without the step.
        ''' Otherwise it collects table names from the first step's joins, or the from table when
        ''' there are none, and returns True when that yields more than one join list.
        ''' </summary>
        Private Function IsSecondJoinStepEnabled() As Boolean
            If Not ChartsWizardDialog.Instance.IsInsidePanel Then
                Return False
            End If

            If _step2 Is Nothing Then
                Return False
            End If

            Dim primaryKey As String
            Dim fromTable As XmlTableDefinition = ChartsWizardDialog.Instance.BEditor.SchemaManager.GetCurrentlyLinkedTableDefinition(ChartsWizardDialog.Instance.BEditor.CurLayoutTable)
            If fromTable.HasPrimayKey() Then
                primaryKey = CType(fromTable.GetPrimaryColumns()(0), String)
            Else
                primaryKey = Nothing
            End If

            ' Table names are collected without duplicates from both ends of each join; joins A to
            ' B and B to C give A, B, C.
            Dim tableList As New List(Of String)
            If _step1 IsNot Nothing AndAlso _step1.SelectedModifiedJoinList IsNot Nothing AndAlso _
                _step1.SelectedModifiedJoinList.Count > 0 Then
                Dim joinItem As Join
                For Each joinItem In _step1.SelectedModifiedJoinList
                    If Not tableList.Contains(joinItem.FromTable.TableName) Then
                        tableList.Add(joinItem.FromTable.TableName)
                    End If

                    If Not tableList.Contains(joinItem.ToTable.TableName) Then
                        tableList.Add(joinItem.ToTable.TableName)
                    End If
                Next

                _step2.ApplyToLists(tableList, _
                    ChartsWizardDialog.Instance.BEditor.CurLayoutTable, _
                    Nothing, Nothing, 6, True, Nothing, False)

                'Scenario 2: In this scenario we need to compare payload.totable key with every others.
                If _step2.IsMultipleJoinLists() Then
                    Return True
                Else
                    Return False
                End If
            ElseIf Not _FromTable Is Nothing Then
                ' With no first-step joins, the from table alone seeds the list.
                tableList.Add(_FromTable.TableName)

                _step2.ApplyToLists(tableList, _
                    ChartsWizardDialog.Instance.BEditor.CurLayoutTable, _
                    Nothing, Nothing, 6, True, Nothing, False)

                'Scenario 1: join step1 is not enabled at all.
                If _step2.IsMultipleJoinLists() Then
                    Return True
                Else
                    Return False
                End If
            Else    'No join and baseTable.
                Return False
            End If
        End Function

        ''' <summary>
        ''' Creates a SumsAndCountsPayload instance from the ChartsPayload for the joins step.
        ''' </summary>
        ''' <returns>The created SumsAndCountsPayload instance.</returns>
        ''' <remarks></remarks>
        Private Function CreateSumsAndCountsPayloadFromChartsPayloadForJoinsStep() As SumsAndCountsPayload
            ' The joins step takes a SumsAndCountsPayload, so the index step's join lists and the
            ' chart payload's target field and table are moved into one.
            Dim sp As New SumsAndCountsPayload()

            'step05.selectedjoins is a List of list of join
            If _step05 IsNot Nothing AndAlso _step05.SelectedJoins IsNot Nothing AndAlso _step05.SelectedJoins.Count > 0 Then
                Dim joinList As List(Of Join), newJoinList As List(Of Join)

                For Each joinList In _step05.SelectedJoins
                    newJoinList = New List(Of Join)
                    Dim selectedjoin As Join
                    For Each selectedjoin In joinList
                        ' Each join is added as the result of Clone() rather than the original
                        ' object, and the nesting of SelectedJoins, one list per join path, is
                        ' kept.
                        newJoinList.Add(selectedjoin.Clone())
                    Next
                    sp.AddJoinList(newJoinList)
                Next
            End If

            'TargetField and TargetTable are copied from the charts payload.
            sp.TargetField = _Payload._TargetField
            sp.TargetTable = _Payload._TargetTable

            Return sp
        End Function

        ''' <summary>
        ''' Charts the type selected.
        ''' </summary>
        ''' <param name="sender">Sender Control.</param>
        ''' <param name="e">Arguments from the Click Event.</param>
        ''' <remarks></remarks>
        Private Sub ChartTypeSelected(ByVal sender As Object, ByVal e As EventArgs)
            ' The chart type comes from the clicked check box's Tag, so each box's Tag must hold
            ' one of the names compared elsewhere: Column, Line, Pie or Bar.
            Dim check1 As CheckBox = DirectCast(sender, CheckBox)
            Dim This1 As CheckBox = DirectCast(sender, CheckBox)

            'Sets the Type of Chart selected by the User
            ' Setting ChartType property of special chart properties
            Me.ChartType = This1.Tag.ToString
            _chartProperties.ChartType = Me.ChartType

        End Sub

#End Region

#Region "External Access to initialize the data in this wizard"

        'Note: This method is also called via reflection.
        Friend Sub StepsInit()
        End Sub

        'Note: This method is also called via reflection.
        Friend Sub CloseFormWithoutSaving()
            ' Cancels through the same OnCancelClicked path as the Cancel button, with empty event
            ' arguments.
            Dim e As EventArgs = EventArgs.Empty
            OnCancelClicked(e)
        End Sub

        'Note: This method is also called via reflection.
        Friend Sub RequestHelp(ByVal e As EventArgs)
            Me.OnHelpClicked(e)
        End Sub

#End Region

#Region "Get DataSource"

        ''' <summary>
        ''' Return an Array Of Decimals...
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetValuesArray() As Decimal()
            ' Sample-data path. The row count is Top, or, with a cluster (where Top reads 0), the
            ' cluster's PeriodsShown parsed as an integer. For example, PeriodsShown 12 gives 12
            ' rows, -3 is clamped to 0, and text that does not parse leaves 0 because TryParse
            ' writes 0 on failure.
            If Me.UseDataSource = False Then
                'something like Sample data cluster,  send as 'periods' choice in cluster choice; otherwise use Top
                Dim topRows As Integer = Top
                If topRows = 0 AndAlso Not Cluster Is Nothing Then
                    Dim clusterTop As String = Cluster.PeriodsShown
                    If Not String.IsNullOrEmpty(clusterTop) Then
                        If Integer.TryParse(clusterTop, topRows) Then
                            If topRows <= 0 Then
                                topRows = 0
                            End If
                        End If
                    End If
                End If

                Return CommonUtils.GetValuesArray(Me.GenerateOthers, topRows, ShowLargestFirst, GeneratePercentage)
            End If

            Dim datas As Decimal()

            Try
                ' With no select for the payload, sample values are returned even though
                ' UseDataSource is still True.
                Dim selectType As cdfGen.SelectType = CommonUtils.GetSelectType(_Payload)
                If selectType Is Nothing Then
                    Return CommonUtils.GetValuesArray(Me.GenerateOthers, Me.Top, ShowLargestFirst, GeneratePercentage)
                Else
                    If Not String.IsNullOrEmpty(Me.JoinedTableAlias) Then
                        selectType.TableAlias = Me.JoinedTableAlias
                    End If

                    ' The data source is built once and cached, and building it needs a non-empty
                    ' SelectItems. Its first item is passed with the cluster, the first join list,
                    ' Top and GenerateOthers. The query name is the chart title with spaces
                    ' removed plus Query, so Sales By Region becomes SalesByRegionQuery.
                    If _DataSource Is Nothing Then
                        'Typically the case when More button is clicked an more than one join is selected
                        If Not SelectItems Is Nothing AndAlso SelectItems.Count > 0 Then
                            If Not _Payload Is Nothing AndAlso Not selectType Is Nothing Then
                                Dim choice1 As cdfGen.SelectType = Nothing
                                If SelectItems.Count > 0 Then
                                    choice1 = SelectItems(0)
                                End If
                                _DataSource = CommonUtils.CreateDataSource(ChartProperty.ChartTitle.Replace(" ", "") & "Query", selectType, choice1, Cluster, SelectedModifiedJoinList, Me.Top, Me.GenerateOthers, OrderByItem.OrderDir.Asc, Nothing, "", "", "")
                            End If
                        End If
                    End If
                    ' The column read is the select's alias when it has one, otherwise the field
                    ' name passed through NamingPolicy.GetColumnName.
                    If Not _DataSource Is Nothing Then
                        Dim fieldName As String = selectType.Field
                        If Not String.IsNullOrEmpty(selectType.SelectAs) Then
                            fieldName = selectType.SelectAs
                        Else
                            fieldName = NamingPolicy.GetColumnName(fieldName)
                        End If
                        datas = CommonUtils.GetValuesArray(_DataSource, fieldName, Me.GenerateOthers, Me.Top, ShowLargestFirst, Me.GetDataBaseConnection(), GeneratePercentage)

                        If Not datas Is Nothing AndAlso datas.Length > 0 Then
                            Dim isReverseOrder As Boolean = False
                            ' A clustered source is reversed only for Bar charts. Otherwise the
                            ' rows are reversed when the first ORDER BY direction matches the
                            ' wanted order: Desc with largest-first, or Asc with smallest-first.
                            ' For example, largest-first with rows 9, 5, 2 ordered Desc becomes 2,
                            ' 5, 9.
                            If DataSource.HasCluster Then
                                'if there is an 'Other' node for a bar chart, it is put on the far end.
                                If Me.ChartType = "Bar" Then
                                    isReverseOrder = True
                                End If

                            Else
                                If ((ShowLargestFirst) AndAlso (DataSource.OrderBy.Items(0).OrderDirection = OrderByItem.OrderDir.Desc)) OrElse _
                                    (Not ShowLargestFirst AndAlso (DataSource.OrderBy.Items(0).OrderDirection = OrderByItem.OrderDir.Asc)) Then
                                    isReverseOrder = True
                                End If
                            End If

                            If isReverseOrder Then
                                ' Reverse the order of the Data.. The Data to be Charted should be led by the Start of the Acending order
                                ' of the data. And the Start of the Descending list of the list should come last...

                                Dim endIndex As Integer = datas.Length - 1
                                Dim index As Integer
                                Dim lastIndex As Integer
                                Dim tempList As New List(Of Decimal)

                                ' Going through a List produces a new array, so the swaps below do
                                ' not change the array that CommonUtils returned.
                                tempList.AddRange(datas)
                                datas = tempList.ToArray()

                                ' With a remainder entry, the last element stays in place and only
                                ' the rest is reversed. For example, 9, 5, 2, 7 with
                                ' GenerateOthers becomes 2, 5, 9, 7: endIndex drops from 3 to 2
                                ' and only positions 0 and 2 swap.
                                If Me.GenerateOthers Then
                                    endIndex = endIndex - 1
                                End If
                                lastIndex = endIndex
                                index = 0
                                While index < lastIndex
                                    Dim tempData As Decimal
                                    tempData = datas(index)
                                    datas(index) = datas(lastIndex)
                                    datas(lastIndex) = tempData
                                    index += 1
                                    lastIndex -= 1
                                End While
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception switches this wizard to sample data for later calls, shows the
                ' warning unless it was silenced, and returns sample values using the same
                ' row-count rule as above.
                Me.UseDataSource = False 'error was shown in Block Editor which uses the same code so this is not neccessary
                ShowWarningMessage()

                'something like Sample data cluster,  send as 'periods' choice in cluster choice; otherwise use Top
                Dim topRows As Integer = Top
                If topRows = 0 AndAlso Not Cluster Is Nothing Then
                    Dim clusterTop As String = Cluster.PeriodsShown
                    If Not String.IsNullOrEmpty(clusterTop) Then
                        If Integer.TryParse(clusterTop, topRows) Then
                            If topRows <= 0 Then
                                topRows = 0
                            End If
                        End If
                    End If
                End If

                Return CommonUtils.GetValuesArray(Me.GenerateOthers, topRows, ShowLargestFirst, GeneratePercentage)
            End Try

            ' An empty or missing result also switches to sample data, but without the warning.
            If datas Is Nothing OrElse datas.Length = 0 Then
                Me.UseDataSource = False
                'something like Sample data cluster,  send as 'periods' choice in cluster choice; otherwise use Top
                Dim topRows As Integer = Top
                If topRows = 0 AndAlso Not Cluster Is Nothing Then
                    Dim clusterTop As String = Cluster.PeriodsShown
                    If Not String.IsNullOrEmpty(clusterTop) Then
                        If Integer.TryParse(clusterTop, topRows) Then
                            If topRows <= 0 Then
                                topRows = 0
                            End If
                        End If
                    End If
                End If

                Return CommonUtils.GetValuesArray(Me.GenerateOthers, topRows, ShowLargestFirst, GeneratePercentage)
            End If

            Return datas
        End Function


        ''' <summary>
        ''' Shows the slow-database notice unless an earlier showing returned Abort. The buttons are
        ''' OK, an empty middle caption and Cancel, and the dialog's check box is turned on.
        ''' </summary>
        Private Sub ShowWarningMessage()
            If Not _showWarningMessage Then
                Return
            End If
            Dim buttonArrStr() As String
            ReDim buttonArrStr(2)
            buttonArrStr(0) = "OK"
            buttonArrStr(1) = ""
            buttonArrStr(2) = "Cancel"

            Dim messageText As String = "Warning: your chart runs slowly due to database constraints.  Sample data is used here to improve display performance."
            Dim dlg As New OverwriteMessageBox(messageText, "Slow database response", New ButtonsForOverwriteMessageBox(buttonArrStr))
            dlg.ShowCheckBox = True
            Dim result As DialogResult = dlg.ShowDialog()
            If result = DialogResult.Abort Then
                _showWarningMessage = False
            End If
        End Sub

        ''' <summary>
        ''' Return an Array Of Strings...
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetLabelsArray() As String()
            Dim label() As String
            ' Sample labels come from the cluster when Top is 0 and the cluster has PeriodsShown,
            ' otherwise from the samples generator with Top rows. Bar charts reverse them through
            ' ReverseLabel, which keeps a remainder label last so labels line up with the reversed
            ' sample values.
            If Me.UseDataSource() = False Then

                'something like Sample data cluster, send as 'periods' choice in cluster choice; otherwise use Top
                If Top = 0 AndAlso Not Cluster Is Nothing AndAlso Not String.IsNullOrEmpty(Cluster.PeriodsShown) Then
                    label = CommonUtils.GetLabelsArray(Cluster, Me.GenerateOthers, ShowLargestFirst)
                Else
                    label = CommonUtils.GetLabelsArray("samples", Me.GenerateOthers, Me.Top, ShowLargestFirst)
                End If

                If Me.ChartType = "Bar" Then
                    label = ReverseLabel(label)
                End If

                Return label
            End If

            Try

                If Me._DataSource Is Nothing Then
                    'Typically the case when More button is clicked an more than one join is selected
                    If Not SelectItems Is Nothing AndAlso SelectItems.Count > 0 OrElse Not _Cluster Is Nothing Then
                        ' Unlike GetValuesArray, a cluster alone is enough to build the data
                        ' source here. And binds tighter than OrElse, so the test reads:
                        ' SelectItems non-empty, or a cluster set.
                        If Not _Payload Is Nothing Then
                            Dim selectType As cdfGen.SelectType = CommonUtils.GetSelectType(_Payload)
                            If Not selectType Is Nothing Then
                                If Not String.IsNullOrEmpty(Me.JoinedTableAlias) Then
                                    selectType.TableAlias = Me.JoinedTableAlias
                                End If
                                Dim choice1 As cdfGen.SelectType = Nothing
                                If SelectItems.Count > 0 Then
                                    choice1 = SelectItems(0)
                                End If
                                _DataSource = CommonUtils.CreateDataSource(ChartProperty.ChartTitle.Replace(" ", "") & "Query", selectType, choice1, Cluster, SelectedModifiedJoinList, Me.Top, Me.GenerateOthers, OrderByItem.OrderDir.Asc, Nothing, "", "", "")
                            End If
                        End If
                    End If
                End If

                If Not Me._DataSource Is Nothing Then
                    Dim fieldName As String = ""
                    Dim selectAs As String = ""
                    ' The label column is the first select item's, or the cluster's when there are
                    ' no select items. Its alias is used when present, otherwise the naming-policy
                    ' column name.
                    If SelectItems.Count > 0 Then
                        fieldName = SelectItems(0).Field
                        selectAs = SelectItems(0).SelectAs
                    ElseIf Not Cluster Is Nothing Then
                        fieldName = Cluster.Field
                        selectAs = Cluster.SelectAs
                    End If
                    If Not String.IsNullOrEmpty(selectAs) Then
                        fieldName = selectAs
                    Else
                        fieldName = NamingPolicy.GetColumnName(fieldName)
                    End If
                    label = CommonUtils.GetLabelsArray(Me._DataSource, fieldName, Me.GenerateOthers, Me.Top, ShowLargestFirst, Me.GetDataBaseConnection())

                    If Not label Is Nothing AndAlso label.Length > 0 Then
                        Dim needreverse As Boolean = False
                        ' Same reversal rule as GetValuesArray, so labels and values stay paired
                        ' after reordering.
                        If DataSource.HasCluster Then
                            'if there is an 'Other' node for a bar chart, it is put on the far end.
                            If Me.ChartType = "Bar" Then
                                needreverse = True
                            End If
                        Else
                            If ((ShowLargestFirst) AndAlso (DataSource.OrderBy.Items(0).OrderDirection = OrderByItem.OrderDir.Desc)) OrElse _
                               (Not ShowLargestFirst AndAlso (DataSource.OrderBy.Items(0).OrderDirection = OrderByItem.OrderDir.Asc)) Then
                                needreverse = True
                            End If
                        End If

                        If needreverse Then
                            label = ReverseLabel(label)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' On failure, the fallback mirrors the sample path above, including the Bar
                ' reversal, and warns through ShowWarningMessage.
                Me.UseDataSource = False 'error was shown in Block Editor which uses the same code so this is not neccessary

                ShowWarningMessage()
                'something like Sample data cluster,  send as 'periods' choice in cluster choice; otherwise use Top
                If Top = 0 AndAlso Not Cluster Is Nothing AndAlso Not String.IsNullOrEmpty(Cluster.PeriodsShown) Then
                    label = CommonUtils.GetLabelsArray(Cluster, Me.GenerateOthers, ShowLargestFirst)
                Else
                    label = CommonUtils.GetLabelsArray("samples", Me.GenerateOthers, Me.Top, ShowLargestFirst)
                End If

                If Me.ChartType = "Bar" Then
                    label = ReverseLabel(label)
                End If
            End Try

            ' An empty or missing label array falls back to sample labels the same way, without
            ' the warning.
            If label Is Nothing OrElse label.Length = 0 Then
                Me.UseDataSource = False

                'something like Sample data cluster,  send as 'periods' choice in cluster choice; otherwise use Top
                If Top = 0 AndAlso Not Cluster Is Nothing AndAlso Not String.IsNullOrEmpty(Cluster.PeriodsShown) Then
                    label = CommonUtils.GetLabelsArray(Cluster, Me.GenerateOthers, ShowLargestFirst)
                Else
                    label = CommonUtils.GetLabelsArray("samples", Me.GenerateOthers, Me.Top, ShowLargestFirst)
                End If

                If Me.ChartType = "Bar" Then
                    label = ReverseLabel(label)
                End If
            End If

            Return label
        End Function

        ''' <summary>
        ''' Returns a reversed copy of labels and leaves the last entry in place when GenerateOthers
        ''' is on. For example, A, B, C, Other becomes C, B, A, Other, while without the remainder
        ''' A, B, C becomes C, B, A.
        ''' </summary>
        Private Function ReverseLabel(ByVal labels() As String) As String()
            Dim index As Integer
            Dim lastIndex As Integer
            Dim endIndex As Integer
            Dim tempList As New List(Of String)
            Dim tempLabel As String
            Dim label() As String

            tempList.AddRange(labels)
            label = tempList.ToArray()

            ' Reverse the order of the Data.. The Data to be Charted should be led by the Start of the Acending order
            ' of the data. And the Start of the Descending list of the list should come last...
            endIndex = label.Length() - 1
            If Me.GenerateOthers Then
                endIndex = endIndex - 1
            End If
            lastIndex = endIndex
            index = 0
            While index < lastIndex
                tempLabel = label(index)
                label(index) = label(lastIndex)
                label(lastIndex) = tempLabel
                index += 1
                lastIndex -= 1
            End While

            Return label
        End Function

        ''' <summary>
        ''' Prepares a shared SQL transaction for the first select's table. It reuses an existing
        ''' transaction or creates one, registers the table's connection under its connection name,
        ''' and returns True only when a transaction exists afterwards. It returns False when
        ''' SelectItems or its first item is Nothing.
        ''' </summary>
        Friend Function CreateTransaction() As Boolean
            If Me.SelectItems Is Nothing Then Return False
            If Me.SelectItems(0) Is Nothing Then Return False

            ' Succeeds here if we were able to Create a Transaction and Set up a databse connection(hopefully)
            'Need to apply the same logic to widgets, so sum/count widget creates its own transaction
            Dim select1 As cdfGen.SelectType = Me.SelectItems(0)
            Dim fromTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(select1.Table)
            'We create a  transaction so that the it takes less time to generate data.
            Dim trans As SqlProvider.SqlTransaction = SqlProvider.SqlTransaction.GetExistingTransaction()

            If trans Is Nothing Then
                trans = SqlProvider.SqlTransaction.GetOrCreateTransaction()
            End If

            ' Checking ContainsKey first registers each connection name once, so repeated calls
            ' leave the table unchanged.
            If Not trans Is Nothing AndAlso Not trans.NameStringTable.ContainsKey(fromTable.ConnectionName) Then
                trans.NameStringTable.Add(fromTable.ConnectionName, fromTable.Connection)
            End If

            If Not trans Is Nothing AndAlso SqlProvider.SqlTransaction.GetExistingTransaction() IsNot Nothing Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Finds the configured database connection for the cluster's table or, without a cluster,
        ''' the first select item's table. Names are compared case-insensitively, and a new
        ''' DatabaseConnection is constructed from the match, with its ConnectionString rebuilt by
        ''' ToConnectionString. Returns Nothing when no configured connection matches.
        ''' </summary>
        Private Function GetDataBaseConnection() As BaseClasses.Configuration.DatabaseConnection
            Dim cListType As DatabaseConnectionList
            Dim connInfo As BaseClasses.Configuration.DatabaseConnection

            If Cluster Is Nothing Then
                If SelectItems Is Nothing OrElse SelectItems(0) Is Nothing Then Return Nothing
            End If

            Dim tableName As String = ""
            If Not Cluster Is Nothing Then
                tableName = Cluster.Table
            Else
                tableName = SelectItems(0).Table
            End If
            Dim fromTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

            cListType = New DatabaseConnectionList()
            For Each connInfo In cListType.GetArrayList()
                If String.Equals(connInfo.ConnectionName, fromTable.Connection.ConnectionName, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim connInfoClone As New BaseClasses.Configuration.DatabaseConnection(connInfo)
                    connInfoClone.ConnectionString = connInfoClone.ToConnectionString()
                    Return connInfoClone
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Runs OnValidateStep for chart type, index, options and first joins in that order,
        ''' sharing one CancelEventArgs, and stops at the first step that sets Cancel. Then any join
        ''' step whose diagrams are not initialized gets them initialized, and a missing first-step
        ''' join list shows a warning and fails validation.
        ''' </summary>
        Private Function ValidateSteps() As Boolean
            Dim ret As Boolean = True
            Dim ev As New ComponentModel.CancelEventArgs()
            Me._step0.OnValidateStep(ev)
            If ev.Cancel Then
                Return False
            End If

            Me._step05.OnValidateStep(ev)
            If ev.Cancel Then
                Return False
            End If

            Me._Step06.OnValidateStep(ev)
            If ev.Cancel Then
                Return False
            End If
            Me._step1.OnValidateStep(ev)
            If ev.Cancel Then
                Return False
            End If
            If Not Me._step1.IsInitialized Then
                Me._step1.InitializeDiagrams(True)
            End If

            If Not Me._step2 Is Nothing AndAlso Not Me._step2.IsInitialized Then
                Me._step2.InitializeDiagrams(True)
            End If

            If ret AndAlso Me._step1.SelectedModifiedJoinList Is Nothing Then
                ret = False
                MessageBox.Show("Select table joins for your function", "Joins Selection Step", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End If

            Return ret
        End Function

#End Region

    End Class
End Namespace
