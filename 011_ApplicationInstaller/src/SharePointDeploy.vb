''' <summary>
''' Form where the user picks an installation folder and a SharePoint root folder through folder
''' browser dialogs, with each chosen path written into its own text box.
''' </summary>
Public Class SharePointDeploy
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub btnBrowseInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseInstall.Click
        Dim folderDialog As New FolderBrowserDialog
        folderDialog.Description = "Select the installation folder"
        If folderDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim sPath As String = folderDialog.SelectedPath
            ' The install path box keeps its previous text if the dialog is cancelled or returns
            ' no path.
            If Not sPath Is Nothing Then
                Me.tbxInstallPath.Text = sPath
            End If
        End If
    End Sub

    Private Sub btnBrowseSP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseSP.Click
        Dim folderDialog As New FolderBrowserDialog
        folderDialog.Description = "Select the SharePoint root folder"
        If folderDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim sPath As String = folderDialog.SelectedPath
            ' Same guard as the install button, so Cancel leaves the SharePoint path unchanged.
            If Not sPath Is Nothing Then
                Me.tbxSharepointPath.Text = sPath
            End If
        End If
    End Sub
End Class
