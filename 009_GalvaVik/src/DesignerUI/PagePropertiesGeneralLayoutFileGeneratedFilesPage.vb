' Shows the generated page path and two code-behind paths derived from a layout page file, marking
' each missing file with a trailing "*". The owner sets LayoutPageFileInfo and then calls
' RefreshContents. The code-behind paths are built from the generated page's directory and base
' name plus the application's code language extension. The "not yet generated" label is shown when
' any of the three paths is flagged as missing.
Option Strict Off
Option Explicit On

Imports GalvaVik.Designer
Imports System.IO

Namespace DesignerUI
Friend Class PagePropertiesGeneralLayoutFileGeneratedFilesPage
    Inherits System.Windows.Forms.UserControl

    Private _layoutPageFileInfo As FileInfo

    Friend Property LayoutPageFileInfo() As FileInfo
        Get
            Return Me._layoutPageFileInfo
        End Get
        Set(ByVal value As FileInfo)
            Me._layoutPageFileInfo = value
        End Set
    End Property

#Region "Windows Form Designer generated code "
	
	'This call is required by the Windows Form Designer.
	Friend Sub New()
		MyBase.New()

		InitializeComponent()
	End Sub
	
#End Region

    Friend Sub RefreshContents()
        ' With no layout file, the three boxes are cleared and the label keeps its current
        ' visibility.
        If IsNothing(Me._layoutPageFileInfo) Then
            Me.tbxPage.Text = ""
            Me.tbxGeneratedCodeBehind.Text = ""
            Me.tbxSafeCodeBehind.Text = ""
            Exit Sub
        End If
        Dim directoryName As String
        Dim fileName As String
        Dim codeFileName As String
        Dim pagePath As String
        Dim safeCodeFileName As String
        Dim notGenerated As Boolean = False

        pagePath = GalvaVik.Designer.FileManager.GetGenFilePath(Me._layoutPageFileInfo.FullName)
        If Not File.Exists(pagePath) Then
            Me.tbxPage.Text = pagePath & "*"
            notGenerated = True
        Else
            Me.tbxPage.Text = pagePath
        End If

        directoryName = Path.GetDirectoryName(pagePath)
        fileName = Path.GetFileNameWithoutExtension(pagePath)
        ' For example, a page "C:\site\Home.aspx" with code extension "vb" gives
        ' "C:\site\Home.vb".
        codeFileName = directoryName & "\" & fileName & "." & CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())
        If File.Exists(pagePath) AndAlso _
            Not File.Exists(codeFileName) Then
            Me.tbxGeneratedCodeBehind.Text = "<none>"
        ElseIf Not File.Exists(codeFileName) Then
            Me.tbxGeneratedCodeBehind.Text = codeFileName & "*"
            notGenerated = True
        Else
            Me.tbxGeneratedCodeBehind.Text = codeFileName
        End If

        safeCodeFileName = directoryName & "\"
        ' Here the page extension is kept in the name, so "Home.aspx" gives "Home.aspx.vb". Only
        ' .aspx and .ascx pages get a file name appended.
        If pagePath.EndsWith(".aspx") Then
            safeCodeFileName += fileName & ".aspx." & CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())
        ElseIf pagePath.EndsWith(".ascx") Then
            safeCodeFileName += fileName & ".ascx." & CommonUtils.GetCodeFileExtension(ApplicationFunctions.GetApplicationCodeLanguage())
        End If
        If File.Exists(pagePath) AndAlso _
            Not File.Exists(safeCodeFileName) Then
            Me.tbxSafeCodeBehind.Text = "<none>"
        ElseIf Not File.Exists(safeCodeFileName) Then
            Me.tbxSafeCodeBehind.Text = safeCodeFileName & "*"
            notGenerated = True
        Else
            Me.tbxSafeCodeBehind.Text = safeCodeFileName
        End If

        ' The flag is set if the page check or either of the code-behind checks found a missing
        ' file.
        If notGenerated Then
            Me.lblNotYetGenerated.Visible = True
        Else
            Me.lblNotYetGenerated.Visible = False
        End If
    End Sub

End Class
End Namespace
