' A Shared Regex used by every instance, and a per-instance StringBuilder buffer.
Namespace Designer

    Class TextFormatter
        Friend Shared tokenPattern As System.Text.RegularExpressions.Regex
        Friend buffer As System.Text.StringBuilder
    End Class
End Namespace
