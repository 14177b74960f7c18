' Pairs a resource id with the new value to store for it; both stay Nothing until set.
Namespace Designer

    Class ResourceChange
        Friend newValue As String
        Friend resourceId As String
    End Class
End Namespace
