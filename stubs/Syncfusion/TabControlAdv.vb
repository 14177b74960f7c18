' Stand-in for Syncfusion.Windows.Forms.Tools.TabControlAdv and TabPageAdv: a tab control and its
' pages, the Windows Forms TabControl and TabPage.

Namespace Windows.Forms.Tools

    Public Class TabControlAdv
        Inherits System.Windows.Forms.TabControl
    End Class

    Public Class TabPageAdv
        Inherits System.Windows.Forms.TabPage
    End Class

End Namespace
