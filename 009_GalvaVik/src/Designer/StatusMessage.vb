' Routes status text to the main form. A single shared instance exposes two events, which
' OnStatusMessage and OnStatusMessage2 raise with no sender. The shared Show overloads skip those
' events and post an array of StatusMessageEventArgs to MainForm.StatusMessageShow through
' BeginInvoke, so the caller does not wait.
Imports System.Reflection


Namespace Designer

Friend Class StatusMessage

    Friend Event StatusMessageEvent As StatusMessageEventHandler
    Friend Event StatusMessageEvent2 As StatusMessageEventHandler2

    Friend Shared ReadOnly Property Instance() As StatusMessage
        Get
            Return _Instance
        End Get
    End Property


    Friend Sub OnStatusMessage(ByVal e As StatusMessageEventArgs)

         RaiseEvent StatusMessageEvent(Nothing, e)

    End Sub

    Friend Sub OnStatusMessage2(ByVal e() As StatusMessageEventArgs)


        RaiseEvent StatusMessageEvent2(Nothing, e)


    End Sub


    Friend Shared Sub Show(ByVal msgLevel As MessageLevel, ByVal msg As String, _
                           Optional ByVal msgPriority As MessagePriority = _
                                            StatusMessage.MessagePriority.Normal, _
                            Optional ByVal wrap As Boolean = False)


        Dim MainForm As DesignerUI.Main.MainForm = DesignerUI.Main.MainForm.Instance
        ' Continuation lines are indented by seven spaces and a CRLF is appended. For example,
        ' "A"+CRLF+"B" becomes "A", CRLF, seven spaces, "B", CRLF.
        msg = msg.Replace(vbCrLf, vbCrLf & "       ") & vbCrLf
        Dim StatusArgs As StatusMessageEventArgs = New StatusMessageEventArgs(msg, msgLevel, msgPriority)
        Dim StatusArr() As StatusMessageEventArgs
        Try
            ReDim StatusArr(0)
            StatusArr(0) = StatusArgs
            ' The array is wrapped in an Object array so BeginInvoke passes it as one argument
            ' instead of spreading its elements. Any failure to post is swallowed.
            MainForm.BeginInvoke(MainForm.StatusMessageShow, New Object() {StatusArr})

        Catch ex As Exception

        End Try

    End Sub

    Friend Shared Sub Show(ByVal e() As StatusMessageEventArgs)

        Dim MainForm As DesignerUI.Main.MainForm = DesignerUI.Main.MainForm.Instance
        MainForm.BeginInvoke(MainForm.StatusMessageShow, New Object() {e})

    End Sub


    Private Shared _Instance As New StatusMessage


    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum MessagePriority
        Trace
        Low
        Normal
        High
    End Enum

    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum MessageLevel
        Information
        Success
        Warning
        InternalError
    End Enum

End Class

End Namespace
