Imports System.Threading




Namespace Utils
''' <summary>
''' Allows calling any method on a new thread that will automatically cancel when
''' the designated timeout expires.
''' </summary>
Public Class ThreadWithTimeout

    ''' <summary>
    ''' A delegate to be invoked when the thread is run
    ''' </summary>
    Private fMethod As ThreadStart

    Private fTimeout As Integer

    Private fPriority As ThreadPriority

    ''' <summary>
    ''' Synchronization construct
    ''' </summary>
    Private evnt As AutoResetEvent

    ''' <summary>
    ''' Security setting for the thread to be created.
    ''' </summary>
    Private fPrincipal As System.Security.Principal.IPrincipal = Nothing

    ''' <summary>
    ''' Run the given method on a new thread. Abort if it doesn't complete within the
    ''' given timeout in seconds
    ''' </summary>
    Public Sub Run(ByVal method As ThreadStart, ByVal timeoutInSeconds As Integer, Optional ByVal priority As ThreadPriority = ThreadPriority.Normal)
        ' Run keeps its arguments in fields that Main and SecondMain read later, so one instance
        ' serves one run at a time; calling Run again before that run ends overwrites them.
        fMethod = method
        fTimeout = timeoutInSeconds
        fPriority = priority
        Dim t As New Thread(AddressOf Main)
        t.Priority = fPriority
        t.Name = "Timeout Thread - 1st-"
        
        'Set security principal on the thread; the caller's own is put back once it has started.
        Dim callerPrincipal As System.Security.Principal.IPrincipal = Nothing
        If (Not IsNothing(fPrincipal)) Then
            callerPrincipal = Threading.Thread.CurrentPrincipal
            Threading.Thread.CurrentPrincipal = fPrincipal
        End If
        
        ' Run returns as soon as the outer thread starts; it waits neither for the method nor for
        ' the timeout.
        t.Start()
        If (Not IsNothing(fPrincipal)) Then
            Threading.Thread.CurrentPrincipal = callerPrincipal
        End If
    End Sub

    Public Sub SetPrincipalOnThread(ByVal p As System.Security.Principal.IPrincipal)
        fPrincipal = p
    End Sub

    ''' <summary>
    ''' Main waits up to fTimeout seconds for SecondMain to signal and aborts the worker if it has
    ''' not. A timeout of 0 leaves the worker no waiting time at all.
    ''' </summary>
    Private Sub Main()
        evnt = New AutoResetEvent(False)
        Dim t As New Thread(AddressOf SecondMain)
        t.Priority = fPriority
        t.Name = "Timeout Thread - 2nd-"
        evnt.Reset()
        
        'Set security principal on the thread.
        If (Not IsNothing(fPrincipal)) Then
            Threading.Thread.CurrentPrincipal = fPrincipal
        End If
        
        t.Start()
        If Not evnt.WaitOne(TimeSpan.FromSeconds(fTimeout), False) Then
            t.Abort()
        End If
    End Sub

    Private Sub SecondMain()
        'Run the given method.
        fMethod.Invoke()
        ' The event is set only when the method returns normally.
        evnt.Set()
    End Sub

End Class
End Namespace
