' Provides the base panel for one server's connection details. It holds a reference to the owning
' DatabaseServerSelection and declares overridable server actions that do nothing here, so a
' subclass overrides only the actions it supports.
Namespace DesignerUI

Friend Class BaseConnectionInfoControl
    Inherits UserControl

    Friend Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(ByVal dbCtl As DatabaseServerSelection)
        MyBase.New()
        DatabaseCtl = dbCtl
    End Sub


    Private _DatabaseCtl As DatabaseServerSelection
    Friend Property DatabaseCtl() As DatabaseServerSelection
        Get
            Return _DatabaseCtl
        End Get

        Set(ByVal Value As DatabaseServerSelection)
            _DatabaseCtl = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the shared tooltip body, with lines separated by &lt;br&gt; tags, so every
    ''' connection panel that assigns it shows the same explanation.
    ''' </summary>
    Protected Friend Shared UserInfoTipText As String = "The user name and password information is used by:" & "<br>" & "<br>*    GalvaVik Designer to retrieve the database schema to help" & "<br>      you create web pages containing database information." & "<br>      No changes to the database are made during this" & "<br>      retrieval process." & "<br>*    GalvaVik Designer to create a set of stored procedures" & "<br>      when generating your application. " & "<br>*    Your application to display and edit data."
    Friend Overridable Sub EnableServerSelection(ByVal enabled As Boolean)
    End Sub

    Friend Overridable Function GetCurrentServerName() As String
        Return Nothing
    End Function

    Friend Overridable Sub SelectCurrentServer(ByVal selected As Boolean)
    End Sub

    ''' <summary>
    ''' Returning Nothing from a Boolean function yields False, so a subclass that does not override
    ''' validating or saving reports failure.
    ''' </summary>
    Friend Overridable Function ValidateCurrentServer() As Boolean
        Return Nothing
    End Function

    Friend Overridable Function SaveCurrentServer() As Boolean
        Return Nothing
    End Function

    Friend Overridable Sub DisplayCurrentServer()
    End Sub

    Friend Overridable Sub TriggerServerChanged()
    End Sub
End Class
End Namespace
