' Runs page generation on one long-lived worker thread that callers reach through the shared
' Instance. StartPagesDeploy stores the generation delegate, its three arguments and a completion
' event, then wakes the worker. The worker calls the delegate's method, keeps any inner exception
' for Ex, and sets the completion event. The caller waits on that event and then reads Ex. Abort
' ends the worker and clears the shared instance, so the next Instance call starts a new thread.
Imports System.Threading

Namespace Designer.MigrationCodeGenerator
Class CodeGenThread

   Private Shared _codeGenThread As CodeGenThread

   Dim _workThread As Thread
   Dim _done As AutoResetEvent
   Dim _wait As AutoResetEvent
   Dim _startPageCreation As [Delegate]
   Dim _regenerateFilesOlderThan As DateTime
   Dim _messageDelegate As StatusMessageEventHandler
   Dim _incrementDelegate As BuildStatusDialog.IncrementCounterDelegate

   Dim _exception As Exception
   Dim _signalToThread As AutoResetEvent

   Sub New()
      _workThread = New Thread(AddressOf Process)
      _workThread.Name = "CodeGenThread" & CommonUtils.LogID(False)
      _workThread.Priority = ThreadPriority.Highest
      _done = New AutoResetEvent(False)
      _wait = New AutoResetEvent(False)
      _workThread.Start()
   End Sub

   Friend Shared ReadOnly Property Instance() As CodeGenThread
      Get
         If IsNothing(_codeGenThread) Then
            _codeGenThread = New CodeGenThread
         End If
         Return _codeGenThread
      End Get
   End Property

   Friend ReadOnly Property Ex() As Exception
      Get
         Return _exception
      End Get
   End Property

   Friend Sub StartPagesDeploy(ByRef startPageCreation As [Delegate], _
                               ByRef regenerateFilesOlderThan As DateTime, _
                               ByRef messageDelegate As StatusMessageEventHandler, _
                               ByRef incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, _
                               ByRef done As AutoResetEvent)
      ' Cleared first so that Ex reports only a failure of this run, not one left over from an
      ' earlier run.
      _exception = Nothing
      Me._startPageCreation = startPageCreation
      Me._regenerateFilesOlderThan = regenerateFilesOlderThan
      Me._messageDelegate = messageDelegate
      Me._incrementDelegate = incrementDelegate
      ' The caller's event replaces the one made in the constructor, and the worker signals
      ' whichever event is stored when a run finishes.
      Me._done = done
      ' Signalled last, after every field is stored, because the worker reads those fields as soon
      ' as it wakes.
      Me._wait.Set()
   End Sub

   Friend Sub Abort()
      _workThread.Abort()
      _workThread.Join(1000)
      _codeGenThread = Nothing
   End Sub

   Private Sub Process()
      Dim parameters As Object()

      While True
         _wait.WaitOne()
         parameters = New Object() {_regenerateFilesOlderThan, _messageDelegate, _incrementDelegate}
         Try
            ' The delegate's target object is not used: its method is invoked as a shared method
            ' with the date, the message handler and the counter handler, in that order.
            Me._startPageCreation.Method.Invoke(Nothing, parameters)
         Catch ex As Exception
            ' Reflection wraps the called method's own exception, so the inner one is the one
            ' kept.
            _exception = ex.InnerException
         Finally
            _wait.Reset()
            ' Set in Finally so that the waiting caller is released whether the call succeeded or
            ' failed.
            _done.Set()
         End Try
      End While

   End Sub
End Class
End Namespace
