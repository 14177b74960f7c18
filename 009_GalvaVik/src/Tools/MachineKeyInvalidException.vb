' Exception built from a message, which goes both to the base Exception and to a private field.
Namespace Tools
    Friend Class MachineKeyInvalidException
        Inherits System.Exception

        Private _message As String

        Friend Sub New(ByVal msg As String)
            MyBase.New(msg)
            _message = msg
        End Sub
    End Class
End Namespace
