' Shared string fields for a name, a version text and two string arrays, one copy per application
' domain.
Namespace Designer
    Class EditionTexts

        Friend Shared productName As String
        Friend Shared versionText As String

        Friend Shared featureKeys() As String
        Friend Shared featureDescriptions() As String

    End Class
End Namespace
