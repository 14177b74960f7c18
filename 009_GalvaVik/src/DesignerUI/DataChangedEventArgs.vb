' Event arguments carrying a settable Cancel flag, False unless a handler sets it.
Namespace DesignerUI
Friend Class DataChangedEventArgs
    Inherits EventArgs

    Private _Cancel As Boolean = False

    Friend Property Cancel() As Boolean
        Get
            Return Me._Cancel
        End Get
        Set(ByVal Value As Boolean)
            Me._Cancel = Value
        End Set
    End Property

End Class
End Namespace
