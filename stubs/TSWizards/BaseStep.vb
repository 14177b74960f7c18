' Stand-in for TSWizards.BaseStep: one page of a wizard, a UserControl with a description panel
' at its top. It names the steps before and after it, validates itself before the wizard leaves it
' and raises InitializeStep (first showing), ShowStep (every showing) and ValidateStep.

Public Delegate Sub ShowStepEventHandler(ByVal sender As Object, ByVal e As ShowStepEventArgs)

' Stand-in for TSWizards.ShowStepEventArgs: the argument of the ShowStep event.
Public Class ShowStepEventArgs
    Inherits EventArgs
End Class

Public Class BaseStep
    Inherits UserControl

    Protected WithEvents pnlStepDescription As Panel
    Protected WithEvents lblStepDescription As Label

    Private _wizard As BaseWizard
    Private _nextStep As String = ""
    Private _previousStep As String = ""
    Private _stepTitle As String = ""
    Private _isInitialized As Boolean
    Private _isFinish As Boolean
    Private _initializeRaised As Boolean
    Private _stepEnabled As Boolean = True

    Public Event ShowStep As ShowStepEventHandler
    Public Event ValidateStep As CancelEventHandler
    Public Event InitializeStep As EventHandler

    Public Sub New()
        pnlStepDescription = New Panel()
        lblStepDescription = New Label()
        pnlStepDescription.SuspendLayout()
        SuspendLayout()
        lblStepDescription.Location = New Point(8, 8)
        lblStepDescription.Size = New Size(480, 40)
        lblStepDescription.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        lblStepDescription.Name = "lblStepDescription"
        pnlStepDescription.Controls.Add(lblStepDescription)
        pnlStepDescription.Location = New Point(0, 0)
        pnlStepDescription.Size = New Size(496, 56)
        pnlStepDescription.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        pnlStepDescription.BackColor = SystemColors.Window
        pnlStepDescription.Name = "pnlStepDescription"
        Controls.Add(pnlStepDescription)
        Size = New Size(496, 300)
        pnlStepDescription.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    ''' <summary>The wizard the step was added to (Nothing until AddStep).</summary>
    Public Property Wizard() As BaseWizard
        Get
            Return _wizard
        End Get
        Set(ByVal value As BaseWizard)
            _wizard = value
        End Set
    End Property

    ''' <summary>Name of the step Next moves to; empty on the last step.</summary>
    Public Property NextStep() As String
        Get
            Return _nextStep
        End Get
        Set(ByVal value As String)
            _nextStep = If(value, "")
            If _wizard IsNot Nothing AndAlso _wizard.CurrentStep Is Me Then _wizard.UpdateButtons()
        End Set
    End Property

    ''' <summary>Name of the step Back moves to; empty on the first step.</summary>
    Public Property PreviousStep() As String
        Get
            Return _previousStep
        End Get
        Set(ByVal value As String)
            _previousStep = If(value, "")
            If _wizard IsNot Nothing AndAlso _wizard.CurrentStep Is Me Then _wizard.UpdateButtons()
        End Set
    End Property

    Public Property StepTitle() As String
        Get
            Return _stepTitle
        End Get
        Set(ByVal value As String)
            _stepTitle = value
        End Set
    End Property

    ''' <summary>The text of the description label at the top of the step.</summary>
    Public Property StepDescription() As String
        Get
            Return lblStepDescription.Text
        End Get
        Set(ByVal value As String)
            lblStepDescription.Text = value
        End Set
    End Property

    ''' <summary>Kept by the step itself: set once its controls are filled.</summary>
    Public Property IsInitialized() As Boolean
        Get
            Return _isInitialized
        End Get
        Set(ByVal value As Boolean)
            _isInitialized = value
        End Set
    End Property

    ''' <summary>A finish step turns the wizard's Finish button on when it is shown.</summary>
    Public Property IsFinish() As Boolean
        Get
            Return _isFinish
        End Get
        Set(ByVal value As Boolean)
            _isFinish = value
        End Set
    End Property

    ''' <summary>A disabled step is passed over by Next and Back (BaseWizard.DisableStep).</summary>
    Friend Property StepEnabled() As Boolean
        Get
            Return _stepEnabled
        End Get
        Set(ByVal value As Boolean)
            _stepEnabled = value
        End Set
    End Property

    Public Overridable Sub OnShowStep(ByVal e As ShowStepEventArgs)
        RaiseEvent ShowStep(Me, e)
    End Sub

    Public Overridable Sub OnValidateStep(ByVal e As CancelEventArgs)
        RaiseEvent ValidateStep(Me, e)
    End Sub

    Protected Overridable Sub OnInitializeStep(ByVal e As EventArgs)
        RaiseEvent InitializeStep(Me, e)
    End Sub

    ''' <summary>Next: the step validates itself and, if nothing cancels, the wizard moves on to NextStep.</summary>
    Protected Overridable Sub OnNext()
        Dim e As New CancelEventArgs()
        OnValidateStep(e)
        If e.Cancel OrElse _wizard Is Nothing Then Return
        _wizard.MoveFrom(Me, True)
    End Sub

    ''' <summary>Back: the wizard returns to PreviousStep without validating.</summary>
    Protected Overridable Sub OnBack()
        If _wizard Is Nothing Then Return
        _wizard.MoveFrom(Me, False)
    End Sub

    ''' <summary>Finish: the step validates itself; a cancelled validation keeps the dialog open.</summary>
    Protected Overridable Sub OnFinish()
        Dim e As New CancelEventArgs()
        OnValidateStep(e)
        If e.Cancel Then
            Dim form As Form = FindForm()
            If form IsNot Nothing Then form.DialogResult = DialogResult.None
        End If
    End Sub

    Friend Sub DoNext()
        OnNext()
    End Sub

    Friend Sub DoBack()
        OnBack()
    End Sub

    Friend Sub DoFinish()
        OnFinish()
    End Sub

    ''' <summary>Called by the wizard each time the step becomes the current one.</summary>
    Friend Shadows Sub Enter(ByVal e As ShowStepEventArgs)
        If Not _initializeRaised Then
            _initializeRaised = True
            OnInitializeStep(EventArgs.Empty)
        End If
        OnShowStep(e)
    End Sub

End Class
