' A wizard step that lets the user pick one of four chart types (Bar, Column, Line, Pie) from
' checkable controls that act as a single-choice group. The constructor loads the saved type from
' DesignerSettings. When the step is shown, it takes the current ChartsWizard from
' ChartsWizardDialog.Instance and checks the matching control. Each CheckedChanged handler pushes
' the choice into that wizard and its ChartProperty, highlights the chosen control and invokes the
' selection-completed delegate. The handlers read _CurrentWizard, which only the shown handler
' assigns, so the step must be shown before any selection changes; passing validation writes the
' choice back to settings.
Imports System.ComponentModel
Imports TSWizards
Imports GalvaVik.Designer

Namespace DesignerUI
Public Class SelectChartTypeStep
    Inherits TSWizards.BaseStep
    ''' <summary>
    ''' Read by the ValidateStep handler; after a failure is reported it is set back to True, so the
    ''' next attempt to leave the step passes.
    ''' </summary>
    Dim _Valid As Boolean = True
    Dim _errorMsg As String = ""

    Private _RaiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate
    ''' <summary>
    ''' Holds "Bar", "Column", "Line" or "Pie" when set by the handlers; the "Bar" default lasts
    ''' only until Initialize copies the saved setting over it.
    ''' </summary>
    Friend SelectedControl As String = "Bar"

    '--------------------------------------------------------------------------
    ' Implement the default page constructor.
    '--------------------------------------------------------------------------
    Friend Sub New(ByVal raiseSelectionCompleted As SumsCountsWizard.RaiseSelectionCompletedDelegate)

        _RaiseSelectionCompleted = raiseSelectionCompleted
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Takes the description panel off the page so only this step's chart controls are laid
        ' out.
        Me.Controls.Remove(pnlStepDescription)
        Initialize()

    End Sub

    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
    End Property

    Public ReadOnly Property Valid() As Boolean
        Get
            Return _Valid
        End Get
    End Property

    Private Sub Initialize()
        SelectedControl = DesignerSettings.Current.ChartType

    End Sub

    Private _CurrentWizard As ChartsWizard
    Public Sub NameSelectionDialog_Shown(ByVal sender As Object, ByVal e As ShowStepEventArgs)

        _CurrentWizard = ChartsWizardDialog.Instance.CurrentWizard

        ' A saved value matching none of these four strings, such as an empty one, leaves every
        ' control unchecked and focus where it was.
        Select Case SelectedControl
            Case "Bar"
                ' Setting Checked here raises the control's CheckedChanged handler, which is how
                ' the wizard receives the restored type when the page appears.
                BarChart.Checked = True
                BarChart.Focus()
            Case "Column"
                ColumnChart.Checked = True
                ColumnChart.Focus()
            Case "Line"
                LineChart.Checked = True
                LineChart.Focus()
            Case "Pie"
                PieChart.Checked = True
                PieChart.Focus()

        End Select

    End Sub

    Friend Sub SaveSettings()
        DesignerSettings.Current.ChartType = SelectedControl
    End Sub

    ''' <summary>
    ''' Cancelling keeps the wizard on this step; settings are saved only on the valid path, so a
    ''' rejected attempt leaves DesignerSettings unchanged.
    ''' </summary>
    Private Sub DeploymentTypeStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep

        If Valid = False Then
            e.Cancel = True
            MessageBox.Show(ErrorMsg, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            _Valid = True
        Else
            SaveSettings()
        End If

    End Sub

    ''' <summary>
    ''' Re-entrancy guard shared by all four handlers, because each handler sets the other controls'
    ''' Checked, which raises their CheckedChanged events.
    ''' </summary>
    Private inChange As Boolean = False
    Private Sub BarChart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BarChart.CheckedChanged
        If inChange Then
            Exit Sub
        End If

        inChange = True

        ' Example: with Line checked, clicking Bar sets the guard and then unchecks Line. Line's
        ' handler returns at once, and the delegate is invoked exactly once.
        If BarChart.Checked Then
            SelectedControl = "Bar"
            _CurrentWizard.ChartType = SelectedControl
            _CurrentWizard.ChartProperty.ChartType = SelectedControl
            BarChart.BackColor = SystemColors.ActiveCaption
            LineChart.BackColor = SystemColors.Control
            PieChart.BackColor = SystemColors.Control
            ColumnChart.BackColor = SystemColors.Control

            LineChart.Checked = False
            PieChart.Checked = False
            ColumnChart.Checked = False

            _RaiseSelectionCompleted(Me)
        Else
            ' Unchecking the active control re-checks it, so the user cannot empty the group; the
            ' nested event exits through the guard.
            BarChart.Checked = True
        End If

        inChange = False
    End Sub

    ''' <summary>
    ''' Same steps as the Bar handler with Column as the chosen type, so a change to one handler
    ''' usually belongs in all four.
    ''' </summary>
    Private Sub ColumnChart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColumnChart.CheckedChanged
        If inChange Then
            Exit Sub
        End If

        inChange = True

        If ColumnChart.Checked Then
            SelectedControl = "Column"
            _CurrentWizard.ChartType = SelectedControl
            _CurrentWizard.ChartProperty.ChartType = SelectedControl
            ColumnChart.BackColor = SystemColors.ActiveCaption
            LineChart.BackColor = SystemColors.Control
            PieChart.BackColor = SystemColors.Control
            BarChart.BackColor = SystemColors.Control

            LineChart.Checked = False
            PieChart.Checked = False
            BarChart.Checked = False

            _RaiseSelectionCompleted(Me)
        Else
            ColumnChart.Checked = True
        End If

        inChange = False
    End Sub

    Private Sub LineChart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineChart.CheckedChanged
        If inChange Then
            Exit Sub
        End If

        inChange = True


        If LineChart.Checked Then
            SelectedControl = "Line"
            _CurrentWizard.ChartType = SelectedControl
            _CurrentWizard.ChartProperty.ChartType = SelectedControl
            LineChart.BackColor = SystemColors.ActiveCaption
            ColumnChart.BackColor = SystemColors.Control
            PieChart.BackColor = SystemColors.Control
            BarChart.BackColor = SystemColors.Control

            BarChart.Checked = False
            PieChart.Checked = False
            ColumnChart.Checked = False
            _RaiseSelectionCompleted(Me)
        Else
            LineChart.Checked = True
        End If

        inChange = False
    End Sub


    ''' <summary>
    ''' The Pie handler follows the same order: record the type, update the wizard, recolour,
    ''' uncheck the others, then notify.
    ''' </summary>
    Private Sub PieChart_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PieChart.CheckedChanged
        If inChange Then
            Exit Sub
        End If

        inChange = True

        If PieChart.Checked Then
            SelectedControl = "Pie"
            _CurrentWizard.ChartType = SelectedControl
            _CurrentWizard.ChartProperty.ChartType = SelectedControl
            PieChart.BackColor = SystemColors.ActiveCaption
            LineChart.BackColor = SystemColors.Control
            ColumnChart.BackColor = SystemColors.Control
            BarChart.BackColor = SystemColors.Control

            LineChart.Checked = False
            BarChart.Checked = False
            ColumnChart.Checked = False
            _RaiseSelectionCompleted(Me)
        Else
            PieChart.Checked = True
        End If

        inChange = False
    End Sub
End Class
End Namespace
