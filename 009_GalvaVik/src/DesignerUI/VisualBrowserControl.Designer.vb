Namespace DesignerUI

    Partial Friend Class VisualBrowserControl
        Inherits System.Windows.Forms.UserControl

        Friend components As System.ComponentModel.IContainer
        Friend WithEvents AxWebBrowser2 As System.Windows.Forms.WebBrowser

    End Class

End Namespace
