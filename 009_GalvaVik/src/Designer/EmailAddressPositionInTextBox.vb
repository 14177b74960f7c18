Namespace Designer
    Friend Class EmailAddressPositionInTextBox
        ' start index of email, based on 0
        Dim _startIndex As Integer

        ' email address length
        Dim _length As Integer

        Friend Property StartIndex() As Integer
            Get
                Return _startIndex
            End Get
            Set(ByVal Value As Integer)
                _startIndex = Value
            End Set
        End Property

        Friend Property Length() As Integer
            Get
                Return _length
            End Get
            Set(ByVal Value As Integer)
                _length = Value
            End Set
        End Property


        ''' <summary>
        ''' With StartIndex 5 and Length 4, indexes 5 to 8 return True and 4 or 9 return False, so
        ''' the last counted character falls inside the range.
        ''' </summary>
        Friend Function isInCurrentPositionRange(ByVal index As Integer) As Boolean
            Dim returnValue As Boolean = True
            If StartIndex > index Then
                returnValue = False
            End If
            If Length = 1 And index >= StartIndex + Length Then
                returnValue = False
            ElseIf (index > StartIndex + Length - 1) Then
                returnValue = False
            End If
            Return returnValue
        End Function

    End Class
End Namespace
