' Stand-in for Genghis.Windows.Forms.ThemedButton: a push button drawn in the system's visual style,
' a Windows Forms Button with the visual-style background.

Namespace Windows.Forms

    Public Class ThemedButton
        Inherits Button

        Public Sub New()
            MyBase.New()
            UseVisualStyleBackColor = True
        End Sub

    End Class

End Namespace
