' Wraps a single JoinsSelectionStep in a wizard in which the user chooses table joins. Each
' constructor stores its inputs, subscribes to the wizard's own SelectionStarted and
' SelectionCompleted events, and builds the step in one of two ways: from a FiltersPayload
' converted into a SumsAndCountsPayload, or from a table list plus an existing join list. The step
' is given delegates that raise those events, so it can disable Finish when a selection starts and
' enable it when the selection completes. The step is added to the wizard only when LoadSteps
' fires. Finish checks that a join list was chosen before publishing it through
' SelectedModifiedJoinList.
Imports TSWizards
Imports GalvaVik.Designer.ProjectManagement
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
Partial Public Class FilterWizard
    Inherits BaseWizard

#Region "Fields"
    ''' <summary>
    ''' Set only by the payload constructor; CreateSteps chooses the step's data source by whether
    ''' this is Nothing.
    ''' </summary>
    Dim _Payload As BlockEditor.FiltersPayload
    ''' <summary>
    ''' The wizard's result. CreateSteps fills it when the step lists a single join list, and
    ''' OnFinishClicked fills it again after a successful validation.
    ''' </summary>
    Dim _SelectedModifiedJoinList As List(Of BlockEditor.Join)
    Dim _FunctionName As String
    Dim _CurrentTablename As String
    ''' <summary>
    ''' _TableList, _SelectedJoinList and _ForFilters are set only by the table-list constructor and
    ''' are read only in CreateSteps.
    ''' </summary>
    Dim _TableList As List(Of String)
    ''' <summary>
    ''' Public backing field for IsMultipleJoinsListed; CreateSteps copies its value from the step.
    ''' </summary>
    Public _IsMultipleJoinsListed As Boolean
    Private _SelectedJoinList As Cdf.Generated.JoinsListType
    Private _ForFilters As Boolean

#Region "Wizard Steps"
    ''' <summary>
    ''' The wizard's only step; OnHelpClicked, ValidateSteps and OnFinishClicked refer to it
    ''' directly.
    ''' </summary>
    Private _step0 As JoinsSelectionStep
#End Region

#End Region

#Region "Wizard Step Handling Events"
    ''' <summary>
    ''' The dialog hosting the wizard; OnFinishClicked sets its DialogResult so that it stays open
    ''' when validation fails.
    ''' </summary>
    Private _parentDlg As Form

#End Region

#Region "Properties"

    ''' <summary>
    ''' The hosting dialog makes this its AcceptButton, so Enter presses Next.
    ''' </summary>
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

#Region "Selection Events From JoinStep"
    'These are used by JoinSelection Step. These should be the only events raised
    'directly by JoinSelection Step to the wizard.

    Public Event SelectionCompleted(ByVal sender As BaseStep)
    ''' <summary>
    ''' Given to the step so that it can raise this wizard's SelectionCompleted event, which only
    ''' the declaring class can raise directly.
    ''' </summary>
    Public RaiseSelectionCompletedEvent As SumsCountsWizard.RaiseSelectionCompletedDelegate = AddressOf RaiseSelectionCompletedEventHandler

    Private Sub RaiseSelectionCompletedEventHandler(ByVal sender As BaseStep)
        RaiseEvent SelectionCompleted(sender)
    End Sub

    Public Event SelectionStarted()
    ''' <summary>
    ''' Same pattern as above, for SelectionStarted.
    ''' </summary>
    Public RaiseSelectionStartedEvent As SumsCountsWizard.RaiseSelectionStartedDelegate = AddressOf RaiseSelectionStartedEventHandler

    Private Sub RaiseSelectionStartedEventHandler()
        RaiseEvent SelectionStarted()
    End Sub
#End Region

    Friend Property IsMultipleJoinsListed() As Boolean
        Get
            Return _IsMultipleJoinsListed
        End Get
        Set(ByVal value As Boolean)
            _IsMultipleJoinsListed = value
        End Set
    End Property

    Friend ReadOnly Property SelectedModifiedJoinList() As List(Of BlockEditor.Join)
        Get
            Return _SelectedModifiedJoinList
        End Get
    End Property

    Friend ReadOnly Property Payload() As BlockEditor.FiltersPayload
        Get
            Return _Payload
        End Get
    End Property

    Friend ReadOnly Property CurrentTableName() As String
        Get
            Return _CurrentTablename
        End Get
    End Property

    Friend ReadOnly Property FunctionName() As String
        Get
            Return _FunctionName
        End Get
    End Property
#End Region

#Region "Wizard Steps Initialization"
    ''' <summary>
    ''' Builds the step from the payload when one was given. Otherwise it uses the table list, the
    ''' existing join list and _ForFilters.
    ''' </summary>
    Private Sub CreateSteps()

        If Not _Payload Is Nothing Then
            Dim smPayload As BlockEditor.SumsAndCountsPayload = CreateSumsAndCountsPayloadFromFiltersPayloadForJoinsStep()
            _step0 = New JoinsSelectionStep(smPayload, _CurrentTablename, RaiseSelectionCompletedEvent, RaiseSelectionStartedEvent, False)
        Else
            _step0 = New JoinsSelectionStep(_TableList, _CurrentTablename, Nothing, Nothing, RaiseSelectionCompletedEvent, RaiseSelectionStartedEvent, False, _SelectedJoinList, 6, _ForFilters)
        End If
        ' With several join lists the result is not set here; it is taken only after Finish
        ' validates.
        _IsMultipleJoinsListed = _step0.IsMultipleJoinLists

        If Not _IsMultipleJoinsListed Then
            _SelectedModifiedJoinList = _step0.SelectedModifiedJoinList
        End If
    End Sub

    ''' <summary>
    ''' Example: a payload holding two join lists of three joins and one join yields a new payload
    ''' with two lists holding four Clone results. The step therefore gets Clone results rather than
    ''' the payload's own Join objects. The target field and target table are carried over.
    ''' </summary>
    Private Function CreateSumsAndCountsPayloadFromFiltersPayloadForJoinsStep() As BlockEditor.SumsAndCountsPayload
        Dim smPayload As New BlockEditor.SumsAndCountsPayload
        ' With no join lists the new payload gets none, but the target field and target table are
        ' still copied.
        If _Payload._Joins.Count > 0 Then
            For Each joinList As List(Of BlockEditor.Join) In _Payload._Joins
                Dim newJoinsList As New List(Of BlockEditor.Join)
                For Each existingJoin As BlockEditor.Join In joinList
                    newJoinsList.Add(existingJoin.Clone)
                Next
                smPayload.AddJoinList(newJoinsList)
            Next
        End If
        smPayload.TargetField = _Payload._TargetField
        smPayload.TargetTable = _Payload._TargetTable

        Return smPayload

    End Function
#End Region

#Region "InitializeSteps"
    Private Sub InitializeSteps()
        Dim funcName As String = ""
    End Sub
#End Region

#Region "New"

    ''' <summary>
    ''' Table-list form, used when there is no FiltersPayload; selectedJoinsList may be Nothing.
    ''' </summary>
    Friend Sub New(ByVal parentDlg As Form, ByVal tList As List(Of String), ByVal currentTableName As String, ByVal selectedJoinsList As Cdf.Generated.JoinsListType, ByVal forFilters As Boolean)
        _TableList = tList
        _CurrentTablename = currentTableName
        _parentDlg = parentDlg
        _SelectedJoinList = selectedJoinsList
        _ForFilters = forFilters

        ' These handlers are subscribed before CreateSteps, which gives the step the delegates
        ' that raise these events.
        AddHandler SelectionCompleted, AddressOf HandleSelectionCompleted
        AddHandler SelectionStarted, AddressOf HandleSelectionStarted
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Clicking Finish sets the parent form's DialogResult to OK. OnFinishClicked resets it to
        ' None when validation fails, so the modal dialog stays open.
        finish.DialogResult = DialogResult.OK

        CreateSteps()
        InitializeSteps()

        ' The step is added to the wizard only when the base class raises LoadSteps.
        AddHandler Me.LoadSteps, AddressOf Me.OnLoadSteps

        ' Adds an Alt+F access key, but only when the designer text is exactly Finish.
        If finish.Text = "Finish" Then
            finish.Text = "&Finish"
        End If

    End Sub

    ''' <summary>
    ''' Payload form: the step is built from the converted copy that
    ''' CreateSumsAndCountsPayloadFromFiltersPayloadForJoinsStep makes from payLoad's joins.
    ''' </summary>
    Friend Sub New(ByVal parentDlg As Form, ByVal payLoad As BlockEditor.FiltersPayload, ByVal currentTableName As String)
        _Payload = payLoad
        _CurrentTablename = currentTableName
        _parentDlg = parentDlg
        AddHandler SelectionCompleted, AddressOf HandleSelectionCompleted
        AddHandler SelectionStarted, AddressOf HandleSelectionStarted
        InitializeComponent()
        finish.DialogResult = DialogResult.OK
        CreateSteps()
        InitializeSteps()
        AddHandler Me.LoadSteps, AddressOf Me.OnLoadSteps

        If finish.Text = "Finish" Then
            finish.Text = "&Finish"
        End If
    End Sub

    ''' <summary>
    ''' Raised by the step through RaiseSelectionCompletedEvent. Moving focus to Finish lets Enter
    ''' press it instead of the AcceptButton.
    ''' </summary>
    Private Sub HandleSelectionCompleted(ByVal sender As BaseStep)
        finish.Enabled = True
        finish.Focus()
    End Sub

    Private Sub HandleSelectionStarted()
        finish.Enabled = False
    End Sub

#End Region

#Region "Make_This_Step_Visible"

    Friend Sub StepsInit()

    End Sub


#End Region

#Region " Steps Debris "

#Region "Handlers for other steps"

#Region "Handlers for JoinsSelectionStep"
    Private Sub JoinsSelectionDialog_Shown(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)

    End Sub
#End Region

#Region "Handlers for ColumnSelectionStep - step1"

    Private Sub NameSelectionDialog_Shown(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)

    End Sub

#End Region

#End Region

#Region "Controls"
    ''' <summary>
    ''' Called by the hosting dialog from FormClosing; it runs the base wizard's cancel handling as
    ''' if Cancel had been clicked.
    ''' </summary>
    Friend Sub CloseFormWithoutSaving()
        OnCancelClicked(EventArgs.Empty)
    End Sub
#End Region

#End Region 'Steps Debris


#Region "Button Events - For Specialized Handling"
    ''' <summary>
    ''' Only the joins step has a help topic; on any other step this does nothing.
    ''' </summary>
    Protected Overrides Sub OnHelpClicked(ByVal e As System.EventArgs)
        Dim selectedStep As BaseStep = Me.GetCurrentStep()
        If selectedStep Is _step0 Then
            HelpMenuHandler.ShowHelp(Me, "QueryWizJoinsStep1")
        End If
    End Sub

    ''' <summary>
    ''' Public route to the protected help handler, used by the hosting dialog's F1 key handler.
    ''' </summary>
    Friend Sub RequestHelp(ByVal e As System.EventArgs)
        OnHelpClicked(e)
    End Sub
    ''' <summary>
    ''' On validation failure, DialogResult.None keeps the dialog open. On success, the step's join
    ''' list becomes the wizard's result, which callers read through SelectedModifiedJoinList.
    ''' </summary>
    Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)

        ' First make sure the steps are valid.
        If Not ValidateSteps() Then
            _parentDlg.DialogResult = DialogResult.None
            Return
        Else
            _SelectedModifiedJoinList = _step0.SelectedModifiedJoinList
        End If


    End Sub

    Protected Overrides Sub OnVideoClicked(ByVal e As System.EventArgs)
        HelpMenuHandler.ShowVideo("Video:RoleBasedSecurity")
    End Sub

    Private Function ValidateSteps() As Boolean
        Dim areStepsValid As Boolean = True

        If areStepsValid Then

            ' Only Nothing counts as no selection; an empty list passes.
            If _step0.SelectedModifiedJoinList Is Nothing Then
                areStepsValid = False
                MessageBox.Show("Select table joins for your function", _
                                "Joins Selection Step", MessageBoxButtons.OK, _
                               MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            End If
        End If

        Return areStepsValid
    End Function

#End Region

#Region "Load Steps"
    Private Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
        LoadSteps_01()
    End Sub

    ''' <summary>
    ''' Adds the only step, which draws its join paths when it shows. Finish starts disabled until
    ''' SelectionCompleted enables it.
    ''' </summary>
    Private Sub LoadSteps_01(Optional ByVal loadStep1 As Boolean = True)
        If loadStep1 Then
            ' The same image is passed for both image arguments of AddStep.
            Dim image As System.Drawing.Image = MainForm.LoadImageResource("SumsCountsJoins.png")
            AddHandler _step0.ShowStep, AddressOf _step0.JoinsSelectionDialog_Shown
            AddStep("Step0", _step0, image, image, "Joins", False)
            ' Looks up the breadcrumb that AddStep registered under the step's Name, and enables
            ' it.
            Dim crumb As BreadCrumb = CType(BreadCrumbs(_step0.Name), BreadCrumb)
            crumb.SetEnabled(True)
            finish.Enabled = False
        End If

    End Sub
#End Region

#Region "Delegates"
    ''' <summary>
    ''' The Raise fields above are typed by SumsCountsWizard's delegates, not by these.
    ''' </summary>
    Public Delegate Sub RaiseSelectionCompletedDelegate(ByVal sender As BaseStep)
    Public Delegate Sub RaiseSelectionStartedDelegate()
#End Region


End Class 'FilterWizard
End Namespace
