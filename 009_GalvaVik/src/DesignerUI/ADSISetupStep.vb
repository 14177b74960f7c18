Namespace DesignerUI
''' <summary>
''' The Active Directory (ADSI) setup of the security wizards: the forest connection strings known
''' in this session. The wizard dialogs empty the list when they close; the connection-string
''' dialogs check new strings against it and search the forests it names.
''' </summary>
Friend NotInheritable Class ADSISetupStep

    Private Shared ReadOnly _connectionStrings As New List(Of String)

    Friend Shared ReadOnly Property connectionStrings() As List(Of String)
        Get
            Return _connectionStrings
        End Get
    End Property

End Class
End Namespace
