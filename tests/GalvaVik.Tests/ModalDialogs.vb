Imports System.Windows.Forms

' Modal dialogs driven as their user would: open runs (and shows them) while a timer hands each visible dialog of type T
' in turn to the next step, outside the tick, and closes each message box shown, collecting its caption.
Friend Module ModalDialogs

    Friend Function Drive(Of T As Form)(open As Action, ParamArray steps As Action(Of T)()) As List(Of String)
        Dim captions As New List(Of String)
        Dim queue As New Queue(Of Action(Of T))(steps)
        Dim busy As Boolean = False
        Dim timer As New Timer() With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                Dim forms As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
                Dim box As Form = forms.FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox"))
                If box IsNot Nothing Then
                    captions.Add(box.Text)
                    box.Close()
                ElseIf Not busy AndAlso queue.Count > 0 Then
                    Dim dialog As T = forms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                    If dialog IsNot Nothing Then
                        ' Run outside the tick: Mono's timer does not tick again while its handler runs.
                        busy = True
                        Dim [step] As Action(Of T) = queue.Dequeue()
                        dialog.BeginInvoke(New MethodInvoker(Sub()
                                                                 [step](dialog)
                                                                 busy = False
                                                             End Sub))
                    End If
                End If
            End Sub
        timer.Start()
        Try
            open()
        Finally
            timer.Stop()
        End Try
        Return captions
    End Function

End Module
