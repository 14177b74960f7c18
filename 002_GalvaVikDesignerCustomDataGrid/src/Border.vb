''' <summary>
''' Holds one on/off flag for each side of a cell border. The first constructor sets all four flags
''' to the same value, and the second sets each side separately.
''' </summary>
Public Class Border
    Public Left As Boolean = True
    Public Right As Boolean = True
    Public Top As Boolean = True
    Public Bottom As Boolean = True

    Public Sub New(Optional ByVal hasBorder As Boolean = True)
        Me.Left = hasBorder
        Me.Right = hasBorder
        Me.Top = hasBorder
        Me.Bottom = hasBorder
    End Sub
    Public Sub New(ByVal left As Boolean, ByVal right As Boolean, ByVal top As Boolean, ByVal bottom As Boolean)
        Me.Left = left
        Me.Right = right
        Me.Top = top
        Me.Bottom = bottom
    End Sub

    ''' <summary>
    ''' Returns False for Nothing. Otherwise two borders match only when all four side flags are
    ''' equal.
    ''' </summary>
    Public Function Equal(ByVal border As Border) As Boolean
        If border Is Nothing Then Return False
        If border.Left <> Me.Left OrElse border.Right <> Me.Right OrElse _
           border.Top <> Me.Top OrElse border.Bottom <> Me.Bottom Then Return False
        Return True
    End Function
End Class
