' Gives the partial row class a Friend constructor that runs InitializeComponent before anything
' else.
Namespace DesignerUI

    Partial Friend Class PropertiesBinderRow

        Friend Sub New()
            InitializeComponent()
        End Sub

    End Class

End Namespace
