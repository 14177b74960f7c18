' Splits a redirect URL into the part before the first '?' and a list of RedirectUrlParameter
' items, one per '&'-separated segment, and ToString joins them back together. The parameters can
' be changed through Params between parsing and rebuilding.
Namespace Designer
    Friend Class RedirectUrl
        Private _url As String
        Friend ReadOnly Property BaseUrl() As String
            Get
                Return _url
            End Get
        End Property
        Private _baseUrl As String
        Private _params As ArrayList
        Friend ReadOnly Property Params() As ArrayList
            Get
                Return _params
            End Get
        End Property

        '-- Methods --------------------------------------

        Friend Sub New(ByVal url As String)
            If IsNothing(url) OrElse url.Length = 0 Then
                Throw New ArgumentException("Invalid url format.")
            End If

            _url = url
            _baseUrl = url
            _params = New ArrayList()

            Dim paramstring As String
            ' A '?' at index 0 is not treated as a separator, so the whole string stays as the
            ' base. An empty segment, as in 'a.aspx?' or 'x=1&&y=2', makes
            ' RedirectUrlParameter.Parse throw.
            If url.IndexOf("?") > 0 Then
                _baseUrl = url.Substring(0, url.IndexOf("?"))
                paramstring = url.Substring(url.IndexOf("?") + 1)

                Dim i As Integer
                Dim paramArr As String() = paramstring.Split("&"c)
                Dim param As RedirectUrlParameter
                For i = 0 To paramArr.Length - 1
                    param = RedirectUrlParameter.Parse(paramArr(i))
                    _params.Add(param)
                Next

            End If
        End Sub

        Public Overrides Function ToString() As String
            ' Example: 'Page.aspx?a=1&b={PK}' is rebuilt as 'Page.aspx?a=1&b={PK}'; with no
            ' parameters, only the base is returned, without a '?'.
            If Params.Count = 0 Then Return _baseUrl

            Dim sb As New System.Text.StringBuilder

            Dim i As Integer
            sb.Append(_baseUrl)
            sb.Append("?")
            For i = 0 To Params.Count - 1
                sb.Append(CType(Params(i), RedirectUrlParameter).ToString())
                If i < Params.Count - 1 Then
                    sb.Append("&")
                End If
            Next

            Return sb.ToString()
        End Function

    End Class
End Namespace
