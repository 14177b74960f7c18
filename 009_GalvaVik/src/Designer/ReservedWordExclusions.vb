' Element and attribute names for an exclusions XML file, whose root and container elements share
' the name "Exclusions". A Shared instance and file path give one copy per application domain, and
' words are capped at 30 characters.
Namespace Designer
    Class ReservedWordExclusions
        Friend Const RootElementName As String = "Exclusions"
        Friend Const ExclusionsElementName As String = "Exclusions"
        Friend Const WordElementName As String = "Word"
        Friend Const NameAttributeName As String = "Name"
        Friend Const MaxWordLength As Integer = 30

        Friend exclusions() As String
        Friend Shared instance As ReservedWordExclusions
        Friend Shared exclusionsFilePath As String
    End Class

End Namespace
