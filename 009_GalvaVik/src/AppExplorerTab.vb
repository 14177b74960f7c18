Imports System.Windows.Forms

''' <summary>
''' Empty user control whose only setup is the font-based auto-scaling set in its designer part.
''' </summary>
Friend Class AppExplorerTab
    Inherits System.Windows.Forms.UserControl


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class
