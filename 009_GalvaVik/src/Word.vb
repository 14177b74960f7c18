''' <summary>
''' Groups a word's name with the value it maps to and a prefix and a suffix, all set together by
''' the constructor.
''' </summary>
Friend Class Word
    Friend Property Name() As String
    Friend Property MapTo() As String
    Friend Property Prefix() As String
    Friend Property Suffix() As String

    Friend Sub New(ByVal wordName As String, ByVal mapToVal As String, ByVal prefixVal As String, ByVal suffixVal As String)
        Me.Name = wordName
        Me.MapTo = mapToVal
        Me.Prefix = prefixVal
        Me.Suffix = suffixVal
    End Sub

End Class
