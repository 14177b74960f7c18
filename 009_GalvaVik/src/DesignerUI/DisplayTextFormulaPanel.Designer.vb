Namespace DesignerUI
    Partial Friend Class DisplayTextFormulaPanel

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'DisplayTextFormulaPanel
            '
            Me.Name = "DisplayTextFormulaPanel"
            Me.Size = New System.Drawing.Size(1547, 569)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class

End Namespace
