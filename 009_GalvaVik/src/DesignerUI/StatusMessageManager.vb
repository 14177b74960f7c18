' Forwards status messages raised by the shared StatusMessage instance to the main form, and loads
' the warning and error images once for read-only use. The constructor subscribes to both the
' single-message and batch events. A single message is wrapped in a one-element array and follows
' the batch path. Trace-priority messages are dropped unless the ShowTraceMessages setting allows
' them, and the rest are posted to the form's thread through BeginInvoke.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports System.Windows.Forms

Namespace DesignerUI

Friend Class StatusMessageManager
    Private _mf As MainForm

    Friend ReadOnly Property ImageWarning() As Image
        Get
            Return _imageWarning
        End Get
    End Property

    Friend ReadOnly Property ImageError() As Image
        Get
            Return _imageError
        End Get
    End Property

    Private _imageWarning As Image
    Private _imageError As Image


    Friend Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so messages flow as soon as the manager is constructed.
    ''' </summary>
    Private _enabled As Boolean = True

    Friend Property AutoShowMessageWindow() As Boolean
        Get
            Return _autoShowMessageWindow
        End Get
        Set(ByVal value As Boolean)
            _autoShowMessageWindow = value
        End Set
    End Property

    Private _autoShowMessageWindow As Boolean = False

    Friend Sub New(ByVal mf As MainForm)
        _mf = mf
        LoadImages()

        AddHandler StatusMessage.Instance.StatusMessageEvent, AddressOf StatusMessageHandler
        AddHandler StatusMessage.Instance.StatusMessageEvent2, AddressOf StatusMessageHandler2
    End Sub

    Private Sub LoadImages()
        _imageWarning = MainForm.LoadImageResource("warning.png")
        _imageError = MainForm.LoadImageResource("XCross.gif")
    End Sub


    Friend Sub StatusMessageHandler2(ByVal sender As Object, ByVal args() As StatusMessageEventArgs)
        ' With Enabled false, every message is discarded rather than queued.
        If Not Enabled Then
            Return
        End If

        Dim filtered As New List(Of StatusMessageEventArgs)()

        For Each arg As StatusMessageEventArgs In args
            ' Only the exact string "true" shows trace messages; a missing key or any other value
            ' hides them.
            If (System.Configuration.ConfigurationSettings.AppSettings("ShowTraceMessages") = "true") OrElse arg.Priority <> StatusMessage.MessagePriority.Trace Then
                filtered.Add(arg)
            End If
        Next

        ' A batch that was all trace messages, say three with the setting off, posts nothing.
        If filtered.Count = 0 Then
            Return
        End If

        Try
            ' CObj passes the array as one argument, so BeginInvoke does not spread its elements
            ' as separate parameters.
            _mf.BeginInvoke(_mf.AddStatusMessage, CObj(filtered.ToArray))
        Catch ex As Exception

        End Try
    End Sub

    Friend Sub StatusMessageHandler(ByVal sender As Object, ByVal arg As StatusMessageEventArgs)
        StatusMessageHandler2(sender, New StatusMessageEventArgs() {arg})
    End Sub
End Class

End Namespace
