' Shows a progress dialog that runs an IWorkProgress job on a BackgroundWorker and lets the user
' cancel it. The constructor sizes the progress bar from the job's step count, Run starts the
' worker, DoWork hands the worker to the job on a background thread, and each progress report
' advances the bar one step. When the job ends, the completion handler shows the job's last error
' if it failed, and closes the dialog on failure or when auto-close is checked. The Cancel button
' and the form's closing both go through TryToClose, which asks the job to confirm before
' cancelling.
Imports GalvaVik.Designer

Namespace DesignerUI.Dialogs
Public Class ProgressDialog
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        TryToClose()
        Return
    End Sub

    Private doSomeWork As IWorkProgress = Nothing
    ''' <summary>
    ''' Once True, FormClosing skips TryToClose, so the close that follows a confirmed cancel is not
    ''' questioned again.
    ''' </summary>
    Private canceledConfirmed As Boolean = False
    ''' <summary>
    ''' Set on the worker thread by DoWork and read by the completion handler and TryToClose to
    ''' choose Cancel over OK.
    ''' </summary>
    Private workFailed As Boolean = False

    Public Sub New(ByVal caption As String, _
                ByVal processTitle As String, _
                ByVal dowork As IWorkProgress)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Text = caption
        Me.doSomeWork = dowork
        Me.ProgressBar.Maximum = doSomeWork.GetMaxSteps()
        Me.BackgroundWorker1.WorkerReportsProgress = True
        Me.BackgroundWorker1.WorkerSupportsCancellation = True
        Me.cbAutoClose.Checked = DesignerSettings.Current.BuildDialogAutoClose
        Me.cbAutoClose.Text = "&Automatically close this dialog when " + processTitle + " is complete."
    End Sub

    Public WriteOnly Property InfoText() As String
        Set(ByVal Value As String)
            lblInfo.Text = Value
        End Set
    End Property

    Private Sub backgroundWorker1_DoWork(ByVal sender As Object, _
            ByVal e As System.ComponentModel.DoWorkEventArgs) _
            Handles BackgroundWorker1.DoWork
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        If Not doSomeWork.DoWork(worker, e) Then
            workFailed = True
        End If
        Return
    End Sub

    Private Sub backgroundWorker1_RunWorkerCompleted(ByVal sender As Object, _
          ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
          Handles BackgroundWorker1.RunWorkerCompleted
        Me.btnCancel.Text = "&Close"
        If workFailed Then
            Dim msg As String = doSomeWork.GetLastError()
            If msg <> "" Then
                MessageBox.Show(msg, _
                    "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                    MessageBoxDefaultButton.Button1)
            End If
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        ' With auto-close unchecked and no failure, the dialog stays open; the button, now
        ' labelled Close, ends it through TryToClose's idle branch.
        If Me.cbAutoClose.Checked = True Then
            Me.Close()
        End If
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            Me.Close()
        End If
        Return
    End Sub

    Private Sub backgroundWorker1_ProgressChanged(ByVal sender As Object, _
            ByVal e As System.ComponentModel.ProgressChangedEventArgs) _
            Handles BackgroundWorker1.ProgressChanged
        ' The reported percentage is ignored; the bar moves by its step size each time the job
        ' reports.
        ProgressBar.PerformStep()
        Return
    End Sub

    Public Sub Run()
        ' Cleared before each start so a rerun does not inherit the previous failure.
        workFailed = False
        BackgroundWorker1.RunWorkerAsync()
        Return
    End Sub

    Private Sub cbAutoClose_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbAutoClose.CheckedChanged
        DesignerSettings.Current.BuildDialogAutoClose = cbAutoClose.Checked
        Return
    End Sub

    ''' <summary>
    ''' When idle, this closes with OK, or with Cancel if the work failed. A repeated cancel while one is pending is ignored. Declining
    ''' the confirmation sets DialogResult to None so the Cancel button does not end the dialog.
    ''' </summary>
    Private Sub TryToClose()
        If IsNothing(doSomeWork) OrElse (BackgroundWorker1.IsBusy = False) Then
            ' no work being done.
            If workFailed Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
            Return
        End If
        If BackgroundWorker1.CancellationPending = True Then
            Return
        End If
        If doSomeWork.GetCancelConfirmation() Then
            ' user wants to abort
            canceledConfirmed = True
            Try
                BackgroundWorker1.CancelAsync()
            Catch ex As Exception
                ' If the cancel request throws, the result is set to Cancel so the dialog ends
                ' anyway.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Return
            End Try
        Else
            ' None keeps the form open even though the Cancel button was clicked.
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        Return
    End Sub

    ' do what's needed to close the form
    Private Sub ProgressDialog_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If canceledConfirmed Then
            ' we've had all the handling we need, so get out
            Return
        End If
        TryToClose()
        Return
    End Sub
End Class
End Namespace
