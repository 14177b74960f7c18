' Stand-in for href.Controls.PropGridEx.PayLoad: what the property sheet keeps for one control it
' lists; OnLayout tells whether the control sits on the page layout.

Namespace Controls.PropGridEx

    Public Class PayLoad

        Private _onLayout As Boolean

        Public Property OnLayout() As Boolean
            Get
                Return _onLayout
            End Get
            Set(ByVal value As Boolean)
                _onLayout = value
            End Set
        End Property

    End Class

End Namespace
