''' <summary>
''' Dialog that places a caller-supplied panel inside its own pnlVFK container, closes with OK, or
''' shows the virtual foreign key help topic.
''' </summary>
Public Class VirtualForeignKeyPanel


    Public Sub New(ByRef pnlVFK As System.Windows.Forms.Panel)

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.pnlVFK.Controls.Add(pnlVFK)
 
    End Sub

    Private Sub VirtualForeignKeyPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        GalvaVik.DesignerUI.HelpMenuHandler.ShowHelp(Me, "VirtualForeignKeyDialog")

    End Sub
End Class
