' Tracks build state for the designer UI in two shared flags. One is set from outside for a build
' in progress. The other records whether the build dialog is open and changes only when an
' instance raises the opened or closed event. The flags are Shared but the events belong to each
' instance, so every handler instance updates the same state, while subscribers hear only the
' instance they attached to.
Option Strict Off
Option Explicit On 

Namespace DesignerUI
Friend Class BuildProgressEventHandler

    ''' <summary>
    ''' Set only through the BuildInProgress property; nothing in this class reads it.
    ''' </summary>
    Private Shared _buildInProgress As Boolean = False
    Private Shared _buildDialogIsOpen As Boolean = False

    Friend Shared ReadOnly Property BuildDialogIsOpen() As Boolean
        Get
            Return _buildDialogIsOpen
        End Get
    End Property

    Friend Shared Property BuildInProgress() As Boolean
        Get
            Return _buildInProgress
        End Get
        Set(ByVal Value As Boolean)
            _buildInProgress = Value
        End Set
    End Property

#Region "Events"
    Friend Event BuildDialogOpened()

    Friend Sub RaiseBuildDialogOpenedEvent()
        Try
            _buildDialogIsOpen = True
            RaiseEvent BuildDialogOpened()
        Catch ex As Exception
            Designer.CommonUtils.LogEvent("Error while raising BuildDialogOpenedEvent event", "",
                "BuildProgressEventHandler.RaiseBuildDialogOpenedEvent", ex, EventLogEntryType.Error)
        End Try
    End Sub

    Friend Event BuildDialogClosed()

    Friend Sub RaiseBuildDialogClosedEvent()
        Try
            ' Blocks the calling thread for 250 ms before clearing the flag, so BuildDialogIsOpen
            ' still reads True during that span.
            System.Threading.Thread.Sleep(250)
            _buildDialogIsOpen = False
            RaiseEvent BuildDialogClosed()
        Catch ex As Exception
            Designer.CommonUtils.LogEvent("Error while raising BuildDialogClosedEvent event", "",
                "BuildProgressEventHandler.RaiseBuildDialogClosedEvent", ex, EventLogEntryType.Error)
        End Try
    End Sub

#End Region
End Class
End Namespace
