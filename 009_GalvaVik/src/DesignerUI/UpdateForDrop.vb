Namespace DesignerUI
    ''' <summary>
    ''' What a toolbox tab's Drop hands back to the block editor: the HTML of the dropped
    ''' prototype tags. A Nothing result, or Nothing Html, means nothing is inserted.
    ''' </summary>
    Friend Class UpdateForDrop
        Private _html As String()

        Friend Property Html() As String()
            Get
                Return _html
            End Get
            Set(ByVal value As String())
                _html = value
            End Set
        End Property
    End Class
End Namespace
