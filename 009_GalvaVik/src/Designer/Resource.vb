' Holds a string key and value pair, set once by the constructor and read through two getter
' functions; the class offers no way to change them.
Namespace Designer

Friend Class Resource
    Private resourceKey As String
    Private resourceValue As String


    Friend Function GetResourceKey() As String
        Return resourceKey
    End Function

    Friend Function GetResourceValue() As String
        Return resourceValue
    End Function

    Friend Sub New(ByVal Key As String, ByVal Value As String)
        resourceKey = Key
        resourceValue = Value
    End Sub

End Class

End Namespace
