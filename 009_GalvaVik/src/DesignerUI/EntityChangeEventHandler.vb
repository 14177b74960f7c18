' Passes an entity change on to two kinds of listener. The first is a set of named delegates kept
' in a shared list, which ExecuteEntityChangeEventDelegate runs one at a time. The second is the
' instance event subscribers, reached through RaiseEntityChangeEvent. Each delegate gets its own
' AutoResetEvent and the executor waits on it before starting the next delegate. The caller's done
' event is set only once the whole list has run.
Option Strict Off
Option Explicit On 

Imports System.Threading

Namespace DesignerUI
Friend Class EntityChangeEventHandler

#Region " Entity Change Event Delegate "

    ''' <summary>
    ''' The done argument is the event a handler must Set before the executor moves on to the next
    ''' delegate.
    ''' </summary>
    Public Delegate Sub EntityChangeEventDelegate(ByVal sender As Object, ByVal e As EntityChangeEventArgs, ByRef done As AutoResetEvent)

    Private Shared _refreshEventInProgress As Boolean = False

    ' List of delegates to be invoked by ExecuteEntityChangeEventDelegate.
    Private Shared _entityChangeEventDelegates As SortedList = New SortedList

    Friend Shared ReadOnly Property RefreshEventInProgress() As Boolean
        Get
            Return _refreshEventInProgress
        End Get
    End Property

    ''' <summary>
    ''' Names must be unique: registering a second delegate under the same name throws instead of
    ''' replacing the first.
    ''' </summary>
    Friend Shared Sub AddEntityChangeEventDelegate(ByVal name As String, ByRef deleg As EntityChangeEventDelegate)
        If _entityChangeEventDelegates.ContainsKey(name) Then
            Throw New Exception("Something wrong on EntityChangeEventHandler!")
        End If
        _entityChangeEventDelegates.Add(name, deleg)
    End Sub


    ''' <summary>
    ''' A Nothing or unknown name is ignored, so calling this twice with the same name does no harm.
    ''' </summary>
    Friend Shared Sub RemoveEntityChangeEventDelegate(ByRef name As String)
        If Not IsNothing(name) Then
            If _entityChangeEventDelegates.ContainsKey(name) Then
                _entityChangeEventDelegates.Remove(name)
            End If
        End If
    End Sub


    Friend Shared Sub ExecuteEntityChangeEventDelegate(ByVal sender As Object, ByVal e As EntityChangeEventArgs, ByRef done As AutoResetEvent)
        Dim deleg As EntityChangeEventDelegate

        Dim enumer As IEnumerator = _entityChangeEventDelegates.Values.GetEnumerator
        Do While enumer.MoveNext()
            deleg = DirectCast(enumer.Current, EntityChangeEventDelegate)
            ' Each delegate gets a fresh event, so one handler's signal cannot release the wait
            ' meant for another.
            Dim thDone As AutoResetEvent = New AutoResetEvent(False)
            Try
                Try
                    ' Fire the developer refresh event.
                    deleg.Invoke(sender, e, thDone)
                Catch ex As Exception
                    GalvaVik.Designer.WizardUtils.ShowError(Main.MainForm.Instance, "Error", "Error while refresh object before waitone. " + If(ex.InnerException Is Nothing, ex.ToString, ex.InnerException.ToString))
                Finally
                    ' The wait runs in Finally, so it happens even when Invoke threw; the loop
                    ' advances only after the delegate has signalled thDone.
                    thDone.WaitOne()
                End Try
            Catch ex As Exception
                ' The outer handler catches failures from the wait itself, after the inner Finally
                ' has run.
                GalvaVik.Designer.WizardUtils.ShowError(Main.MainForm.Instance, "Error", "Error while refresh object after waitone. " + If(ex.InnerException Is Nothing, ex.ToString, ex.InnerException.ToString))
            End Try
        Loop
        ' With no delegates registered, the caller is signalled at once.
        done.Set()
    End Sub

#End Region

#Region " Entity Change Event "

    Friend Event EntityChangeEvent(ByVal sender As Object, ByVal e As EntityChangeEventArgs)

    Friend Sub RaiseEntityChangeEvent(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
        Try
            ' The flag is True only while subscribers run, and the Finally below clears it even if
            ' one of them throws.
            _refreshEventInProgress = True
            RaiseEvent EntityChangeEvent(sender, e)
        Catch ex As Exception
            Dim reason As String = "type:" & e.Type & " Action: " & e.Action & " Name:" & e.Name
            Designer.CommonUtils.LogEvent("Error while raising refresh event", reason,
                "EntityChangeEventHandler.RaiseEntityChangeEvent", ex, EventLogEntryType.Error)
        Finally
            _refreshEventInProgress = False
        End Try
    End Sub


#End Region

End Class
End Namespace
