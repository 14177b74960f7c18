' Stand-in for TSWizards.BaseWizard: the wizard host, a UserControl placed in a dialog. A bread
' crumb panel at the top holds one BreadCrumb per step, the step panel shows the current step and
' the bottom panel holds the Back, Next, Finish, Cancel, Help and Video buttons. Steps are added
' by name (AddStep) when LoadSteps is raised on load; Next and Back follow the steps' NextStep and
' PreviousStep names, passing over disabled steps.

Public Class BaseWizard
    Inherits UserControl

    ''' <summary>How a step was reached; SetCurrentStep takes it.</summary>
    Public Enum StepDirection
        Forwards
        Backward
        Jump
        jumpToSpecifiedStep
        GoToSelf
    End Enum

    Protected WithEvents panelStep As Panel
    Protected WithEvents breadCrumbPanel As Panel
    Protected WithEvents bottomPanel As Panel
    Protected WithEvents back As Button
    Protected WithEvents [next] As Button
    Protected WithEvents finish As Button
    Protected WithEvents cancel As Button
    Protected WithEvents help As Button
    Protected WithEvents video As Button

    Private ReadOnly _steps As New Hashtable()
    Private ReadOnly _breadCrumbs As New Hashtable()
    Private ReadOnly _stepOrder As New ArrayList()
    Private ReadOnly _logoBox As PictureBox
    Private _currentStep As BaseStep
    Private _firstStepName As String = ""
    Private _enableNextCrumbFlg As Boolean = True

    ''' <summary>Raised on load, before the first step is shown: handlers add the steps.</summary>
    Public Event LoadSteps As EventHandler

    Public Sub New()
        panelStep = New Panel()
        breadCrumbPanel = New Panel()
        bottomPanel = New Panel()
        _logoBox = New PictureBox()
        back = NewButton("back", "< &Back", 190)
        [next] = NewButton("next", "&Next >", 270)
        finish = New FinishButton()
        SetUpButton(finish, "finish", "Finish", 350)
        cancel = NewButton("cancel", "Cancel", 430)
        help = NewButton("help", "&Help", 510)
        video = NewButton("video", "&Video", 8)
        video.Anchor = AnchorStyles.Top Or AnchorStyles.Left

        bottomPanel.SuspendLayout()
        SuspendLayout()
        panelStep.Name = "panelStep"
        panelStep.Dock = DockStyle.Fill
        breadCrumbPanel.Name = "breadCrumbPanel"
        breadCrumbPanel.Dock = DockStyle.Top
        breadCrumbPanel.Size = New Size(600, 66)
        breadCrumbPanel.BackColor = SystemColors.Window
        _logoBox.Dock = DockStyle.Right
        _logoBox.SizeMode = PictureBoxSizeMode.AutoSize
        breadCrumbPanel.Controls.Add(_logoBox)
        bottomPanel.Name = "bottomPanel"
        bottomPanel.Dock = DockStyle.Bottom
        bottomPanel.Size = New Size(600, 40)
        bottomPanel.Controls.AddRange(New Control() {video, back, [next], finish, cancel, help})
        Controls.Add(panelStep)
        Controls.Add(breadCrumbPanel)
        Controls.Add(bottomPanel)
        Size = New Size(600, 360)
        bottomPanel.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Private Shared Function NewButton(ByVal name As String, ByVal text As String, ByVal left As Integer) As Button
        Dim b As New Button()
        SetUpButton(b, name, text, left)
        Return b
    End Function

    Private Shared Sub SetUpButton(ByVal b As Button, ByVal name As String, ByVal text As String, ByVal left As Integer)
        b.Name = name
        b.Text = text
        b.Size = New Size(75, 23)
        b.Location = New Point(left, 8)
        b.Anchor = AnchorStyles.Top Or AnchorStyles.Right
    End Sub

    ''' <summary>
    ''' Finish carries no result of its own; a wizard that closes its dialog with one sets it on the button. As a Windows
    ''' Forms button does, it gives that result to the dialog before the wizard's Finish runs, which may set the dialog's
    ''' result back to None to stay open. Mono closes a modal dialog as soon as its result is set, so the result is held
    ''' in the dialog's own field while the wizard decides, and given to the dialog once it has.
    ''' </summary>
    Private Class FinishButton
        Inherits Button

        Private Shared ReadOnly ResultField As Reflection.FieldInfo = If(GetType(Form).GetField("dialog_result", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance),
                                                                       GetType(Form).GetField("dialogResult", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance))

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            Dim result As DialogResult = DialogResult
            Dim form As Form = FindForm()
            If result = DialogResult.None OrElse form Is Nothing OrElse ResultField Is Nothing Then
                MyBase.OnClick(e)
                Return
            End If
            ResultField.SetValue(form, result)
            DialogResult = DialogResult.None
            Try
                MyBase.OnClick(e)
            Finally
                DialogResult = result
            End Try
            Dim decided As DialogResult = form.DialogResult
            If decided <> DialogResult.None Then
                ResultField.SetValue(form, DialogResult.None)
                form.DialogResult = decided
            End If
        End Sub
    End Class

#Region "Properties"

    ''' <summary>Name of the step shown when the wizard loads.</summary>
    Public Property FirstStepName() As String
        Get
            Return _firstStepName
        End Get
        Set(ByVal value As String)
            _firstStepName = If(value, "")
        End Set
    End Property

    Public ReadOnly Property CurrentStep() As BaseStep
        Get
            Return _currentStep
        End Get
    End Property

    Public Function GetCurrentStep() As BaseStep
        Return _currentStep
    End Function

    ''' <summary>The steps by name.</summary>
    Public ReadOnly Property Steps() As Hashtable
        Get
            Return _steps
        End Get
    End Property

    ''' <summary>The bread crumbs by step name.</summary>
    Public ReadOnly Property BreadCrumbs() As Hashtable
        Get
            Return _breadCrumbs
        End Get
    End Property

    ''' <summary>Image shown at the right of the bread crumb panel.</summary>
    Public Property Logo() As Image
        Get
            Return _logoBox.Image
        End Get
        Set(ByVal value As Image)
            _logoBox.Image = value
        End Set
    End Property

    Public Property NextEnabled() As Boolean
        Get
            Return [next].Enabled
        End Get
        Set(ByVal value As Boolean)
            [next].Enabled = value
        End Set
    End Property

    Public Property BackEnabled() As Boolean
        Get
            Return back.Enabled
        End Get
        Set(ByVal value As Boolean)
            back.Enabled = value
        End Set
    End Property

    Public Property FinishEnabled() As Boolean
        Get
            Return finish.Enabled
        End Get
        Set(ByVal value As Boolean)
            finish.Enabled = value
        End Set
    End Property

    ''' <summary>When False, the next forward move leaves the arrived step's crumb as it is (once).</summary>
    Public Property EnableNextCrumbFlg() As Boolean
        Get
            Return _enableNextCrumbFlg
        End Get
        Set(ByVal value As Boolean)
            _enableNextCrumbFlg = value
        End Set
    End Property

#End Region

#Region "Steps"

    ''' <summary>Adds a step under a name, with its crumb (image when enabled, image when disabled, text).</summary>
    Public Sub AddStep(ByVal name As String, ByVal stepToAdd As BaseStep, ByVal image As Image, ByVal disabledImage As Image, ByVal crumbText As String, ByVal crumbEnabled As Boolean)
        If stepToAdd Is Nothing Then Throw New ArgumentNullException("stepToAdd", "No step to add under the name " & name & ".")
        If _steps.ContainsKey(name) Then RemoveStep(name)
        stepToAdd.Name = name
        stepToAdd.Wizard = Me
        stepToAdd.Visible = False
        stepToAdd.Dock = DockStyle.Fill
        _steps(name) = stepToAdd
        _stepOrder.Add(name)
        panelStep.Controls.Add(stepToAdd)

        Dim crumb As New BreadCrumb(Me, stepToAdd, image, disabledImage, crumbText)
        crumb.SetEnabled(crumbEnabled)
        _breadCrumbs(name) = crumb
        breadCrumbPanel.Controls.Add(crumb)
        LayoutCrumbs()
    End Sub

    ''' <summary>Takes a step and its crumb out of the wizard.</summary>
    Public Sub RemoveStep(ByVal name As String)
        Dim s As BaseStep = CType(_steps(name), BaseStep)
        Dim crumb As BreadCrumb = CType(_breadCrumbs(name), BreadCrumb)
        _steps.Remove(name)
        _breadCrumbs.Remove(name)
        _stepOrder.Remove(name)
        If crumb IsNot Nothing AndAlso Not crumb.IsDisposed Then crumb.Dispose()
        If s IsNot Nothing Then
            panelStep.Controls.Remove(s)
            If s Is _currentStep Then _currentStep = Nothing
        End If
        LayoutCrumbs()
    End Sub

    Public Sub EnableStep(ByVal stepToEnable As BaseStep)
        SetStepEnabled(stepToEnable, True)
    End Sub

    Public Sub DisableStep(ByVal stepToDisable As BaseStep)
        SetStepEnabled(stepToDisable, False)
    End Sub

    Private Sub SetStepEnabled(ByVal s As BaseStep, ByVal enabled As Boolean)
        If s Is Nothing Then Return
        s.StepEnabled = enabled
        Dim crumb As BreadCrumb = CType(_breadCrumbs(s.Name), BreadCrumb)
        If crumb IsNot Nothing Then crumb.SetEnabled(enabled)
        UpdateButtons()
    End Sub

    Private Sub LayoutCrumbs()
        Dim x As Integer = breadCrumbPanel.Padding.Left
        For Each name As String In _stepOrder
            Dim crumb As BreadCrumb = CType(_breadCrumbs(name), BreadCrumb)
            If crumb Is Nothing OrElse crumb.IsDisposed Then Continue For
            crumb.Location = New Point(x, breadCrumbPanel.Padding.Top)
            x += crumb.Width + 2
        Next
    End Sub

    ''' <summary>Makes a step the current one: hides the old step, shows the new one and sets the buttons.</summary>
    Public Sub SetCurrentStep(ByVal stepToShow As BaseStep, ByVal direction As StepDirection)
        If stepToShow Is Nothing Then Return
        If _currentStep IsNot Nothing AndAlso _currentStep IsNot stepToShow Then _currentStep.Visible = False
        _currentStep = stepToShow
        If Not panelStep.Controls.Contains(stepToShow) Then panelStep.Controls.Add(stepToShow)
        stepToShow.Visible = True
        stepToShow.BringToFront()
        For Each entry As DictionaryEntry In _breadCrumbs
            CType(entry.Value, BreadCrumb).SetCurrent(entry.Value Is _breadCrumbs(stepToShow.Name))
        Next
        UpdateButtons()
        If stepToShow.IsFinish Then FinishEnabled = True
        stepToShow.Enter(New ShowStepEventArgs())
    End Sub

    Public Overridable Sub JumpToStep(ByVal stepToJumpTo As BaseStep)
        SetCurrentStep(stepToJumpTo, StepDirection.Jump)
    End Sub

    ''' <summary>Back and Next follow the current step's links.</summary>
    Friend Sub UpdateButtons()
        If _currentStep Is Nothing Then Return
        back.Enabled = FindStep(_currentStep, False) IsNot Nothing
        [next].Enabled = FindStep(_currentStep, True) IsNot Nothing
    End Sub

    ''' <summary>The step after (or before) a step, passing over disabled steps.</summary>
    Private Function FindStep(ByVal fromStep As BaseStep, ByVal forwards As Boolean) As BaseStep
        Dim seen As New ArrayList()
        Dim s As BaseStep = fromStep
        Do
            seen.Add(s)
            Dim name As String = If(forwards, s.NextStep, s.PreviousStep)
            If String.IsNullOrEmpty(name) Then Return Nothing
            s = CType(_steps(name), BaseStep)
            If s Is Nothing OrElse seen.Contains(s) Then Return Nothing
        Loop Until s.StepEnabled
        Return s
    End Function

    ''' <summary>Moves from a step to the one after (or before) it.</summary>
    Friend Sub MoveFrom(ByVal fromStep As BaseStep, ByVal forwards As Boolean)
        Dim target As BaseStep = FindStep(fromStep, forwards)
        If target Is Nothing Then Return
        If forwards Then
            If _enableNextCrumbFlg Then
                Dim crumb As BreadCrumb = CType(_breadCrumbs(target.Name), BreadCrumb)
                If crumb IsNot Nothing Then crumb.SetEnabled(True)
            End If
            _enableNextCrumbFlg = True
        End If
        SetCurrentStep(target, If(forwards, StepDirection.Forwards, StepDirection.Backward))
    End Sub

#End Region

#Region "Buttons"

    Protected Overridable Sub OnNextClicked(ByVal e As EventArgs)
        If _currentStep IsNot Nothing Then _currentStep.DoNext()
    End Sub

    Protected Overridable Sub OnBackClicked(ByVal e As EventArgs)
        If _currentStep IsNot Nothing Then _currentStep.DoBack()
    End Sub

    Protected Overridable Sub OnFinishClicked(ByVal e As EventArgs)
        If _currentStep IsNot Nothing Then _currentStep.DoFinish()
    End Sub

    ''' <summary>Cancel closes the dialog the wizard sits in, with DialogResult.Cancel; a dialog already closing with a
    ''' result (Finish's OK, whose closing the wizard dialogs cancel the wizard on) keeps it.</summary>
    Protected Overridable Sub OnCancelClicked(ByVal e As EventArgs)
        Dim form As Form = FindForm()
        If form Is Nothing Then Return
        If form.DialogResult = DialogResult.None Then form.DialogResult = DialogResult.Cancel
        If Not form.Modal Then form.Close()
    End Sub

    ''' <summary>Help and Video do nothing of their own: the wizards that offer them override these.</summary>
    Protected Overridable Sub OnHelpClicked(ByVal e As EventArgs)
    End Sub

    Protected Overridable Sub OnVideoClicked(ByVal e As EventArgs)
    End Sub

    Private Sub next_Click(ByVal sender As Object, ByVal e As EventArgs) Handles [next].Click
        OnNextClicked(e)
    End Sub

    Private Sub back_Click(ByVal sender As Object, ByVal e As EventArgs) Handles back.Click
        OnBackClicked(e)
    End Sub

    Private Sub finish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles finish.Click
        OnFinishClicked(e)
    End Sub

    Private Sub cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cancel.Click
        OnCancelClicked(e)
    End Sub

    Private Sub help_Click(ByVal sender As Object, ByVal e As EventArgs) Handles help.Click
        OnHelpClicked(e)
    End Sub

    Private Sub video_Click(ByVal sender As Object, ByVal e As EventArgs) Handles video.Click
        OnVideoClicked(e)
    End Sub

#End Region

    ''' <summary>On load the steps are added (LoadSteps) and the first step is shown.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        RaiseEvent LoadSteps(Me, EventArgs.Empty)
        Dim first As BaseStep = CType(_steps(_firstStepName), BaseStep)
        If first Is Nothing AndAlso _stepOrder.Count > 0 Then first = CType(_steps(_stepOrder(0)), BaseStep)
        If first IsNot Nothing Then SetCurrentStep(first, StepDirection.Forwards)
    End Sub

End Class
