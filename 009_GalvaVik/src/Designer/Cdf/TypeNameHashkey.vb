Namespace Designer.Cdf

    ''' <summary>
    ''' Key of a substitution binding: the substitution's type and name. Two keys with the same
    ''' type and name are equal, so a binding can be looked up with a new key.
    ''' </summary>
    Friend Class TypeNameHashkey

        Private ReadOnly _Type As String
        Private ReadOnly _Name As String

        Friend Sub New(ByVal type As String, ByVal name As String)
            _Type = type
            _Name = name
        End Sub

        Friend ReadOnly Property Type() As String
            Get
                Return _Type
            End Get
        End Property

        Friend ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim other As TypeNameHashkey = TryCast(obj, TypeNameHashkey)
            Return other IsNot Nothing AndAlso String.Equals(_Type, other._Type) AndAlso String.Equals(_Name, other._Name)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return (_Type & "<>" & _Name).GetHashCode()
        End Function

    End Class

End Namespace
