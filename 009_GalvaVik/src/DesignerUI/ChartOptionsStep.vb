' Shows and edits a charts wizard's options: colours, titles, row count, remainder, value display,
' sort order, label angle and placement, and chart size. InitializeUI fills the controls once,
' from the ChartsWizard's values and the designer settings, the first time the step is shown or
' validated. Until IsInitialized is set, every change handler returns early. After that, each
' change goes straight back to the wizard through the two delegates given to the constructor. The
' read-only properties hand the current control values to the wizard. Validation blocks leaving
' the step until width, height and angle parse as whole numbers.
Imports System.ComponentModel
Imports GalvaVik.Designer
Imports System.Windows.Forms.DataVisualization.Charting
Imports TSWizards

Namespace DesignerUI
''' <summary>
''' Charts wizard step with the chart's options: colours (a palette or one colour), titles, number
''' of rows, remainder, values as absolute or percentage, sort order, label angle and placement,
''' and the chart's size. The controls start from the wizard's values (read from the application
''' options) the first time the step is shown or validated; every change after that is reported to
''' the wizard as a completed selection, so its preview follows.
''' </summary>
Friend Class ChartOptionsStep
    Inherits BaseStep

    ''' <summary>
    ''' Text of index 0 in both colour combo boxes; the change handlers treat index 0 as "keep the
    ''' default" and leave the wizard's value alone.
    ''' </summary>
    Private Const DEFAULT_ITEM As String = "Default"

    Friend WithEvents rbtnUsePalette As RadioButton
    Friend WithEvents rbtnUseColor As RadioButton
    Friend WithEvents cbxPalette As ComboBox
    Friend WithEvents cbxSingleColor As ComboBox
    Friend WithEvents cbxShowChartTitle As CheckBox
    Friend WithEvents cbxShowXAxisTitle As CheckBox
    Friend WithEvents cbxShowYAxisTitle As CheckBox
    Friend WithEvents nudTop As NumericUpDown
    Friend WithEvents cbxReminder As CheckBox
    Friend WithEvents rbtnAbsoluteValue As RadioButton
    Friend WithEvents rbtnPercentage As RadioButton
    Friend WithEvents rbtnLargestFirst As RadioButton
    Friend WithEvents rbtnSmallestFirst As RadioButton
    Friend WithEvents tbxlabelAngle As TextBox
    Friend WithEvents rbtnInsideBar As RadioButton
    Friend WithEvents rbtnNoneInside As RadioButton
    Friend WithEvents cbxOnEdge As CheckBox
    Friend WithEvents tbxWidth As TextBox
    Friend WithEvents tbxHeight As TextBox

    ''' <summary>
    ''' Called with this step once a change is complete. The Started delegate is called without
    ''' arguments while a number box holds unparsable text.
    ''' </summary>
    Private ReadOnly _RaiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate
    Private ReadOnly _RaiseSelectionStarted As SumsCountsWizard.RaiseSelectionStartedDelegate

    Friend Sub New(ByVal raiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate, _
                   ByVal raiseSelectionStarted As SumsCountsWizard.RaiseSelectionStartedDelegate)
        MyBase.New()
        _RaiseSelectionCompleted = raiseSelectionCompleted
        _RaiseSelectionStarted = raiseSelectionStarted
        InitializeComponent()
        StepTitle = "Chart Options"
        StepDescription = "Choose the colors, titles, values and size of the chart."
    End Sub

    Private Sub InitializeComponent()
        SuspendLayout()
        Dim colors As New GroupBox() With {.Text = "Colors", .Location = New Point(8, 64), .Size = New Size(300, 80)}
        rbtnUsePalette = New RadioButton() With {.Text = "Palette", .Location = New Point(10, 20), .AutoSize = True}
        cbxPalette = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 18), .Width = 180}
        rbtnUseColor = New RadioButton() With {.Text = "Single color", .Location = New Point(10, 48), .AutoSize = True}
        cbxSingleColor = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 46), .Width = 180}
        colors.Controls.AddRange(New Control() {rbtnUsePalette, cbxPalette, rbtnUseColor, cbxSingleColor})

        Dim titles As New GroupBox() With {.Text = "Titles", .Location = New Point(8, 150), .Size = New Size(300, 90)}
        cbxShowChartTitle = New CheckBox() With {.Text = "Show chart title", .Location = New Point(10, 18), .AutoSize = True}
        cbxShowXAxisTitle = New CheckBox() With {.Text = "Show X axis title", .Location = New Point(10, 40), .AutoSize = True}
        cbxShowYAxisTitle = New CheckBox() With {.Text = "Show Y axis title", .Location = New Point(10, 62), .AutoSize = True}
        titles.Controls.AddRange(New Control() {cbxShowChartTitle, cbxShowXAxisTitle, cbxShowYAxisTitle})

        Dim grpSize As New GroupBox() With {.Text = "Size (pixels)", .Location = New Point(8, 246), .Size = New Size(300, 50)}
        tbxWidth = New TextBox() With {.Location = New Point(60, 18), .Width = 60}
        tbxHeight = New TextBox() With {.Location = New Point(200, 18), .Width = 60}
        grpSize.Controls.AddRange(New Control() {New Label() With {.Text = "Width", .Location = New Point(10, 21), .AutoSize = True}, tbxWidth, _
                                              New Label() With {.Text = "Height", .Location = New Point(150, 21), .AutoSize = True}, tbxHeight})

        Dim values As New GroupBox() With {.Text = "Values", .Location = New Point(320, 64), .Size = New Size(300, 132)}
        nudTop = New NumericUpDown() With {.Location = New Point(150, 18), .Width = 60, .Minimum = 0, .Maximum = 1000}
        cbxReminder = New CheckBox() With {.Text = "Include the remainder as ""Others""", .Location = New Point(10, 44), .AutoSize = True}
        Dim showAs As New Panel() With {.Location = New Point(6, 64), .Size = New Size(288, 26)}
        rbtnAbsoluteValue = New RadioButton() With {.Text = "Absolute values", .Location = New Point(4, 3), .AutoSize = True}
        rbtnPercentage = New RadioButton() With {.Text = "Percentage of total", .Location = New Point(140, 3), .AutoSize = True}
        showAs.Controls.AddRange(New Control() {rbtnAbsoluteValue, rbtnPercentage})
        Dim sortBy As New Panel() With {.Location = New Point(6, 94), .Size = New Size(288, 26)}
        rbtnLargestFirst = New RadioButton() With {.Text = "Largest first", .Location = New Point(4, 3), .AutoSize = True}
        rbtnSmallestFirst = New RadioButton() With {.Text = "Smallest first", .Location = New Point(140, 3), .AutoSize = True}
        sortBy.Controls.AddRange(New Control() {rbtnLargestFirst, rbtnSmallestFirst})
        values.Controls.AddRange(New Control() {New Label() With {.Text = "Rows shown (0 for all)", .Location = New Point(10, 21), .AutoSize = True}, _
                                                nudTop, cbxReminder, showAs, sortBy})

        Dim labels As New GroupBox() With {.Text = "Labels", .Location = New Point(320, 202), .Size = New Size(300, 94)}
        tbxlabelAngle = New TextBox() With {.Location = New Point(150, 18), .Width = 60}
        rbtnInsideBar = New RadioButton() With {.Text = "Label inside bar", .Location = New Point(10, 44), .AutoSize = True}
        rbtnNoneInside = New RadioButton() With {.Text = "Nothing inside bar", .Location = New Point(150, 44), .AutoSize = True}
        cbxOnEdge = New CheckBox() With {.Text = "Value at bar end", .Location = New Point(10, 68), .AutoSize = True}
        labels.Controls.AddRange(New Control() {New Label() With {.Text = "X axis label angle", .Location = New Point(10, 21), .AutoSize = True}, _
                                                tbxlabelAngle, rbtnInsideBar, rbtnNoneInside, cbxOnEdge})

        Controls.AddRange(New Control() {colors, titles, grpSize, values, labels})
        Name = "ChartOptionsStep"
        ResumeLayout(False)
    End Sub

#Region "Values read by the wizard"

    ''' <summary>
    ''' Shadows Control.Top, so through this class Top means the row count (0 to 1000), not the
    ''' vertical position.
    ''' </summary>
    Friend Shadows ReadOnly Property Top() As Integer
        Get
            Return CInt(nudTop.Value)
        End Get
    End Property

    Friend ReadOnly Property GenerateOthers() As Boolean
        Get
            Return cbxReminder.Checked
        End Get
    End Property

    Friend ReadOnly Property GeneratePercentage() As Boolean
        Get
            Return rbtnPercentage.Checked
        End Get
    End Property

    Friend ReadOnly Property ShowLargestFirst() As Boolean
        Get
            Return rbtnLargestFirst.Checked
        End Get
    End Property

    Friend ReadOnly Property ChartWidth() As Integer
        Get
            ' Text that does not parse falls back to the setting, so "abc" gives ChartXSizeOnPage.
            Return ToInteger(tbxWidth.Text, DesignerSettings.Current.ChartXSizeOnPage)
        End Get
    End Property

    Friend ReadOnly Property ChartHeight() As Integer
        Get
            Return ToInteger(tbxHeight.Text, DesignerSettings.Current.ChartYSizeOnPage)
        End Get
    End Property

    ''' <summary>
    ''' Has no control on this step; always the designer setting.
    ''' </summary>
    Friend ReadOnly Property BarThickness() As Integer
        Get
            Return DesignerSettings.Current.ChartBarThickness
        End Get
    End Property

    Private Shared Function ToInteger(ByVal text As String, ByVal defaultValue As Integer) As Integer
        Dim value As Integer
        ' An empty or non-numeric text fails TryParse and yields defaultValue.
        If Integer.TryParse(text, value) Then Return value
        Return defaultValue
    End Function

#End Region

#Region "Showing and validating"

    Public Overrides Sub OnShowStep(ByVal e As ShowStepEventArgs)
        MyBase.OnShowStep(e)
        ' IsInitialized is set only at the end of InitializeUI, so a step whose wizard is not a
        ' ChartsWizard retries on each showing.
        If Not IsInitialized Then InitializeUI()
    End Sub

    ''' <summary>Width, height and label angle must be whole numbers.</summary>
    Public Overrides Sub OnValidateStep(ByVal e As CancelEventArgs)
        If Not IsInitialized Then InitializeUI()
        Dim value As Integer
        Dim message As String = ""
        ' Each failing check overwrites message, so only the last failure is reported; a width of
        ' "0" and an angle of "x" show only the angle message.
        If Not Integer.TryParse(tbxWidth.Text, value) OrElse value <= 0 Then message = "The chart width must be a positive whole number."
        If Not Integer.TryParse(tbxHeight.Text, value) OrElse value <= 0 Then message = "The chart height must be a positive whole number."
        If Not Integer.TryParse(tbxlabelAngle.Text, value) Then message = "The label angle must be a whole number."
        If message <> "" Then
            MessageBox.Show(message, "Chart Options", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Cancelling keeps the wizard on this step; the base validation runs only when all
            ' three numbers pass.
            e.Cancel = True
            Return
        End If
        MyBase.OnValidateStep(e)
    End Sub

    ''' <summary>The controls take the wizard's values; the size comes from the designer settings.</summary>
    Private Sub InitializeUI()
        Dim wizard As ChartsWizard = TryCast(Me.Wizard, ChartsWizard)
        If wizard Is Nothing Then Return

        cbxPalette.Items.Clear()
        ' Index 0 is the Default entry; palette names start at index 1, which is why the handlers
        ' test for an index below 1.
        cbxPalette.Items.Add(New RichListItem(DEFAULT_ITEM, wizard.DefaultPalette.ToString(), Nothing))
        For Each paletteName As String In [Enum].GetNames(GetType(ChartColorPalette))
            cbxPalette.Items.Add(New RichListItem(paletteName, paletteName, Nothing))
        Next
        cbxPalette.SelectedIndex = If(wizard.UseDefaultPalette, 0, cbxPalette.FindStringExact(wizard.Palette.ToString()))

        cbxSingleColor.Items.Clear()
        cbxSingleColor.Items.Add(New RichListItem(DEFAULT_ITEM, wizard.DefaultColor.Name, Nothing))
        For Each colorName As String In [Enum].GetNames(GetType(KnownColor))
            cbxSingleColor.Items.Add(New RichListItem(colorName, colorName, Nothing))
        Next
        ' These SelectedIndex changes raise SelectedIndexChanged, but the handlers ignore them
        ' because IsInitialized is still False.
        cbxSingleColor.SelectedIndex = If(wizard.UseDefaultColor, 0, Math.Max(0, cbxSingleColor.FindStringExact(wizard.Color.Name)))
        If cbxPalette.SelectedIndex < 0 Then cbxPalette.SelectedIndex = 0

        rbtnUsePalette.Checked = wizard.UsePalette
        rbtnUseColor.Checked = Not wizard.UsePalette
        cbxShowChartTitle.Checked = wizard.ShowTitle
        cbxShowXAxisTitle.Checked = DesignerSettings.Current.ChartShowXAxisTitle
        cbxShowYAxisTitle.Checked = DesignerSettings.Current.ChartShowYAxisTitle
        ' NumericUpDown throws on a value outside Minimum..Maximum, so the wizard's value is
        ' clamped: 1500 becomes 1000 and -3 becomes 0.
        nudTop.Value = Math.Max(nudTop.Minimum, Math.Min(nudTop.Maximum, wizard.Top))
        cbxReminder.Checked = wizard.GenerateOthers(False)
        rbtnPercentage.Checked = wizard.GeneratePercentage
        rbtnAbsoluteValue.Checked = Not wizard.GeneratePercentage
        rbtnLargestFirst.Checked = wizard.ShowLargestFirst
        rbtnSmallestFirst.Checked = Not wizard.ShowLargestFirst
        tbxlabelAngle.Text = wizard.LabelAngle.ToString()
        ' "Value at bar end" maps to nothing inside the bar plus the edge check box; any other
        ' text clears both options.
        Select Case wizard.ShowInside
            Case "Label inside bar"
                rbtnInsideBar.Checked = True
                cbxOnEdge.Checked = False
            Case "Value at bar end"
                rbtnNoneInside.Checked = True
                cbxOnEdge.Checked = True
            Case Else
                rbtnNoneInside.Checked = True
                cbxOnEdge.Checked = False
        End Select
        ' The size always starts from the designer settings, not from the wizard.
        tbxWidth.Text = DesignerSettings.Current.ChartXSizeOnPage.ToString()
        tbxHeight.Text = DesignerSettings.Current.ChartYSizeOnPage.ToString()
        ' Set last, so nothing done above is reported to the wizard as a user change.
        IsInitialized = True
    End Sub

#End Region

#Region "Changes"

    ''' <summary>A chosen palette or colour becomes the wizard's; "Default" leaves the default in use.</summary>
    Private Sub cbxPalette_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxPalette.SelectedIndexChanged
        ' Index 0 (Default) or -1 leaves the wizard's palette as it is. Otherwise the item's
        ' Value, an enum name added in InitializeUI, is parsed back to a ChartColorPalette.
        If Not IsInitialized OrElse cbxPalette.SelectedIndex < 1 Then Return
        Dim wizard As ChartsWizard = CType(Me.Wizard, ChartsWizard)
        wizard.Palette = CType([Enum].Parse(GetType(ChartColorPalette), CType(cbxPalette.SelectedItem, RichListItem).Value), ChartColorPalette)
    End Sub

    Private Sub cbxSingleColor_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxSingleColor.SelectedIndexChanged
        If Not IsInitialized OrElse cbxSingleColor.SelectedIndex < 1 Then Return
        Dim wizard As ChartsWizard = CType(Me.Wizard, ChartsWizard)
        ' Item values are KnownColor names, so Color.FromName gives the matching known colour.
        wizard.Color = Color.FromName(CType(cbxSingleColor.SelectedItem, RichListItem).Value)
    End Sub

    ''' <summary>Every change after the first showing goes to the wizard as a completed selection.</summary>
    Private Sub Option_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles _
            rbtnUsePalette.CheckedChanged, cbxPalette.SelectedIndexChanged, cbxSingleColor.SelectedIndexChanged, _
            cbxShowChartTitle.CheckedChanged, cbxShowXAxisTitle.CheckedChanged, cbxShowYAxisTitle.CheckedChanged, _
            nudTop.ValueChanged, cbxReminder.CheckedChanged, rbtnPercentage.CheckedChanged, rbtnLargestFirst.CheckedChanged, _
            rbtnInsideBar.CheckedChanged, cbxOnEdge.CheckedChanged
        ' Only one button of each radio pair is in the Handles list. Switching a pair changes
        ' Checked on both buttons, so listing one reports each switch once.
        If Not IsInitialized Then Return
        _RaiseSelectionCompleted(Me)
    End Sub

    ''' <summary>While a number is being typed the selection is not complete.</summary>
    Private Sub Number_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbxWidth.TextChanged, tbxHeight.TextChanged, tbxlabelAngle.TextChanged
        If Not IsInitialized Then Return
        Dim value As Integer
        ' Parsing is checked as the user types. "-" signals the selection has started; "12"
        ' completes it. A width of "0" also completes it here, although OnValidateStep rejects it
        ' later.
        If Integer.TryParse(CType(sender, TextBox).Text, value) Then
            _RaiseSelectionCompleted(Me)
        Else
            _RaiseSelectionStarted()
        End If
    End Sub

#End Region

End Class
End Namespace
