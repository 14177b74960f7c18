Namespace DesignerUI
    Partial Class TagBinderBase
        Inherits UserControl

        Private Sub InitializeComponent()
            Me.AutoScroll = True
            Me.Name = "TagBinderBase"
            Me.Size = New System.Drawing.Size(600, 464)
        End Sub

    End Class
End Namespace
