' Runs a subclass's work on its own named thread. Start launches the thread, which enters
' LogProcess and from there the overridable Process. Done is never raised automatically; a
' subclass signals completion by calling RaiseDoneEvent.
Namespace Designer
Friend Class BaseProcessingThread
    Private _messageDeletgate As StatusMessageEventHandler = Nothing
    Friend Property MessageDelegate() As StatusMessageEventHandler
        Get
            Return _messageDeletgate
        End Get
        Set(ByVal value As StatusMessageEventHandler)
            _messageDeletgate = value
        End Set
    End Property

    Friend Event Done(ByVal args As BaseProcessingThreadEventArgs)

    Friend ReadOnly Property WorkerThread() As System.Threading.Thread
        Get
            Return _WorkerThread
        End Get
    End Property

    Private _WorkerThread As New System.Threading.Thread(AddressOf LogProcess)
    Friend Sub New()
        _WorkerThread.Name = "BaseProcessingThread" & CommonUtils.LogID(False)
    End Sub
    Friend Overridable Sub Start()
        _WorkerThread.Start()
    End Sub

    Protected Overridable Sub Process()
        ' Every subclass must override Process, or the worker thread ends with this exception as
        ' soon as Start runs.
        Throw New Exception("Invalid Call.")
    End Sub

    Protected Sub LogProcess()
        Process()
    End Sub

    Friend Sub RaiseDoneEvent(ByVal args As BaseProcessingThreadEventArgs)
        RaiseEvent Done(args)
    End Sub

End Class
End Namespace
