' Runs page generation on a single background worker thread that sleeps until it is given work.
' Instance creates the worker on first access, StartPagesDeploy stores the arguments and wakes it,
' and the worker calls the supplied method and then signals the caller's done event. A caller
' should wait on that event before reading Ex. Terminate ends the loop and clears the singleton,
' so the next Instance call starts a new thread.
Imports System.Threading
Imports System.Windows.Forms
Imports GalvaVik.Designer.DesignerUI
Imports GenericDialogs
Imports GenericDialogs.IronTextBoxDialog
Imports DeployLX.ui
Imports DeployLX.Licensing.v5
Imports GalvaVik.Licensing
Imports GalvaVik.Designer.Dialogs

Namespace Designer.CodeGenerator
Class CodeGenThread
	Private Shared _codeGenThread As CodeGenThread
	Private Shared _terminationRequired As Boolean
	Private Shared _workThread As Thread
	''' <summary>
	''' Replaced by the caller's event on each StartPagesDeploy, so each run signals the event its
	''' own caller waits on.
	''' </summary>
	Private Shared _done As AutoResetEvent
	''' <summary>
	''' Auto-reset wake-up signal shared by StartPagesDeploy, Terminate and the worker loop.
	''' </summary>
	Private Shared _wait As AutoResetEvent
	Private Shared _startPageCreation As [Delegate]
	Private Shared _regenerateFilesOlderThan As Date
	Private Shared _buildCurrentPage As Boolean
	Private Shared _messageDelegate As StatusMessageEventHandler
	Private Shared _incrementDelegate As BuildStatusDialog.IncrementCounterDelegate
	Private Shared _exception As Exception
	Private Shared _signalToThread As AutoResetEvent

	Private Sub New()
		_workThread = New Thread(AddressOf Process)
		_workThread.Name = "CodeGenThread" & CommonUtils.LogID(False)
		_workThread.Priority = ThreadPriority.Highest
		_done = New AutoResetEvent(False)
		_wait = New AutoResetEvent(False)
		_terminationRequired = False
		' The thread starts before Instance returns and blocks at once on _wait until the first
		' request or Terminate.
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

	Friend Sub StartPagesDeploy(ByRef startPageCreation As [Delegate], ByRef regenerateFilesOlderThan As Date, ByRef messageDelegate As StatusMessageEventHandler, ByRef incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, ByRef done As AutoResetEvent, Optional ByVal buildCurrentPage As Boolean = False)
		' All the fields are written before _wait.Set, so the worker reads this request's values
		' when it wakes. Ex is cleared so an error from an earlier run does not carry over.
		_exception = Nothing
		_startPageCreation = startPageCreation
		_regenerateFilesOlderThan = regenerateFilesOlderThan
		_buildCurrentPage = buildCurrentPage
		_messageDelegate = messageDelegate
		_incrementDelegate = incrementDelegate
		_done = done
		_wait.Set()
	End Sub

	Friend Shared Sub Terminate()
		' If the worker was never created there is nothing to wake, and _wait may not exist yet.
		If IsNothing(_codeGenThread) Then
			Exit Sub
		End If
		_terminationRequired = True
		_wait.Set()
	End Sub

	Private Sub Process()
		While True
			_wait.WaitOne() ' pauses
			If _terminationRequired Then Exit While ' exit loop

			' do the work
			Dim myArgs() As Object = New Object() {_regenerateFilesOlderThan, _messageDelegate, _incrementDelegate, _buildCurrentPage}
			Try
				' With a Nothing target the delegate must point to a Shared method whose
				' parameters take a Date, the message handler, the counter delegate and a Boolean,
				' in that order.
				_startPageCreation.Method.Invoke(Nothing, myArgs)

			Catch skippedException As Exception
				' Reflection wraps an error thrown by the invoked method, so InnerException holds
				' the method's own exception.
				_exception = skippedException.InnerException
			Finally
				' A wake-up signalled during the run is discarded, unless a Terminate came in.
				If Not _terminationRequired Then _wait.Reset()
				_done.Set()
			End Try
		End While
		_workThread.Join(1000)
		' Clearing the singleton lets Instance build a fresh worker after termination.
		_codeGenThread = Nothing
	End Sub

End Class
End Namespace
