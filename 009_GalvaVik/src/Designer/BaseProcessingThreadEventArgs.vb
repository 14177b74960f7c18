' Carries the outcome of a background processing run to its done handler: a success flag, plus the
' exception that stopped the run, which callers here pass as Nothing on success.
Namespace Designer
    Class BaseProcessingThreadEventArgs

        Friend Sub New(ByVal success As Boolean, ByVal processingException As Exception)
            _Success = success
            _ProccessingException = processingException
        End Sub

        Friend ReadOnly Property Success() As Boolean
            Get
                Return _Success
            End Get
        End Property

        Friend ReadOnly Property ProccessingException() As Exception
            Get
                Return _ProccessingException
            End Get
        End Property

        Private _Success As Boolean
        Private _ProccessingException As Exception

    End Class
End Namespace
