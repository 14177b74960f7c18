' A progress window with a message label and a progress bar that can also run a
' BaseProcessingThread. When a thread is passed, the constructor hooks the thread's Done event and
' message delegate, then starts it. Each message from the worker is sent to the UI thread through
' Invoke and moves the bar forward one step. Done closes the form in the same way.
Imports System.Threading
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class StatusDialog
    Inherits System.Windows.Forms.Form

    Private _callThread As BaseProcessingThread = Nothing

    Friend Sub New(ByVal dialogTitle As String, ByVal statusMaximum As Int32, ByVal statusMinimum As Int32, ByVal statusStep As Int32, Optional ByVal callThread As BaseProcessingThread = Nothing)
        MyBase.New()

        Me.InitializeComponent()
        Me.DialogTitle = dialogTitle
        Me.StatusMaximum = statusMaximum
        Me.StatusMinimum = statusMinimum
        Me.StatusStep = statusStep
        ' Hiding the control box removes the title-bar close button, so the dialog is meant to
        ' close through Done or the caller.
        Me.ControlBox = False

        ' Reading Handle creates the window handle now, before the thread starts, so Invoke calls
        ' from the worker can be dispatched even before the dialog is shown.
        Dim formHandle As IntPtr = Me.Handle

        ' Attach a done handler to the thread if it is applicable.
        _callThread = callThread
        If Not IsNothing(_callThread) Then
            AddHandler _callThread.Done, AddressOf Me.Done
            _callThread.MessageDelegate = AddressOf Me.StatusMessageHandler
            _callThread.Start()
        End If
    End Sub

    Friend Property Message() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal Value As String)
            lblMessage.Text = Value
        End Set
    End Property

    Friend Property DialogTitle() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property

    Friend Property StatusText() As String
        Get
            Return pbProgressBar.Text
        End Get
        Set(ByVal Value As String)
            pbProgressBar.Text = Value
        End Set
    End Property

    Friend Property StatusMaximum() As Int32
        Get
            Return pbProgressBar.Maximum
        End Get
        Set(ByVal Value As Int32)
            pbProgressBar.Maximum = Value
        End Set
    End Property

    Friend Property StatusMinimum() As Int32
        Get
            Return pbProgressBar.Minimum
        End Get
        Set(ByVal Value As Int32)
            pbProgressBar.Minimum = Value
        End Set
    End Property

    Friend Property StatusStep() As Int32
        Get
            Return pbProgressBar.Step
        End Get
        Set(ByVal Value As Int32)
            pbProgressBar.Step = Value
        End Set
    End Property

    ' We need the delegate or otherwise I get an error 
    ' when using invoke to call a non member function
    ' Task Information: Unable to Show Form
    Public Delegate Sub IncrementStatusDelegate(ByVal message As String, ByVal stepSize As Int32)
    Friend ReadOnly Property UpdateStatusMessage As UpdateStatusMessageDelegate = AddressOf Me.HandleStatusMessage
    Public Delegate Sub UpdateStatusMessageDelegate(ByVal e As StatusMessageEventArgs)
    Friend ReadOnly Property ProcessingDone As ProcessingDoneDelegate = AddressOf Me.HandleProcessingDone
    Public Delegate Sub ProcessingDoneDelegate()

    ''' <summary>
    ''' The one-argument IncrementStatus uses this delegate to reach the two-argument overload
    ''' through Invoke.
    ''' </summary>
    Private _increnementStatus As IncrementStatusDelegate = AddressOf Me.IncrementStatus

    Friend Sub IncrementStatus(ByVal message As String)
        Dim args(1) As Object
        args(0) = message
        args(1) = 1
        ' Invoke runs the two-argument overload on the dialog's UI thread with a step size of 1,
        ' and the caller waits until it finishes.
        Me.Invoke(_increnementStatus, args)
    End Sub

    Friend Sub IncrementStatus(ByVal message As String, ByVal stepSize As Int32)
        Dim I As Int32
        ' A stepSize of 3 calls PerformStep three times, so the bar advances by 3 times
        ' StatusStep. A stepSize of 0 or less skips the loop but still repaints.
        For I = 1 To stepSize
            SyncLock lblMessage.Text
                lblMessage.Text = message
            End SyncLock
            SyncLock pbProgressBar
                pbProgressBar.PerformStep()
            End SyncLock
        Next
        Me.Refresh()
    End Sub

    Friend Sub Reset()
        ' Increment clamps at Minimum, so subtracting Maximum always brings the bar back to its
        ' start. For example, with a range of 0 to 100 and a value of 40, the value becomes 0.
        pbProgressBar.Increment(-1 * Me.StatusMaximum)
    End Sub

    Friend Sub HideProgressBar()
        pbProgressBar.Visible = False
        ' The form shrinks by the bar's height so no empty band is left where the bar was.
        Me.Size = New System.Drawing.Size(Me.Size.Width, Me.Height - pbProgressBar.Size.Height)
    End Sub

    Private Sub HandleStatusMessage(ByVal e As StatusMessageEventArgs)
        IncrementStatus(e.Message)
    End Sub

    Private Sub StatusMessageHandler(ByVal sender As Object, ByVal e As StatusMessageEventArgs)
        Dim args(0) As Object
        args(0) = e

        ' Messages that arrive while the dialog is hidden are dropped instead of being invoked.
        If Me.Visible Then
            Me.Invoke(Me.UpdateStatusMessage, args)
        End If
    End Sub

    Private Sub HandleProcessingDone()
        Me.Close()
    End Sub

    Friend Sub Done(ByVal args As BaseProcessingThreadEventArgs)
        ' The close is sent to the dialog's UI thread, whichever thread raised Done.
        Me.Invoke(Me.ProcessingDone)
    End Sub

End Class
End Namespace
