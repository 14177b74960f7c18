' Holds a pair of style strings, one for left-to-right and one for right-to-left layout, set once
' in the constructor and read back only through the two getters.
Namespace Designer
Friend Class Style
    Friend Function GetLeftToRightStyle() As String
        Return Me.leftToRightStyle
    End Function
    Friend Function GetRigthToLeftStyle() As String
        Return Me.rightToLeftStyle
    End Function

    Friend Sub New(ByVal leftToRightStyleContent As String, ByVal rightToLeftStyleContent As String)
        leftToRightStyle = leftToRightStyleContent
        rightToLeftStyle = rightToLeftStyleContent
    End Sub

    Private leftToRightStyle As String
    Private rightToLeftStyle As String
End Class
End Namespace
