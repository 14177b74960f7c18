' Pairs a display text with a separate string value; both stay Nothing until set.
Namespace Designer

    Class DisplayValuePair
        Friend displayName As String
        Friend itemValue As String
    End Class
End Namespace
