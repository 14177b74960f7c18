' A floating window that edits code for one control and method in a CodeTabs panel, the first
' control in pnlContent. The constructor restores the last saved size and position from
' MainForm.Instance and titles the window control - method. InitializeHandlers must run once that
' panel is in place, so that RestoreButton and codeEditor refer to the panel's own reset button
' and editor. OK saves the code through the panel. Every close saves size and location and
' refreshes a property view.
Imports GalvaVik.Designer
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI

Public Class CodeTabFloat
    Public _CtrlName As String
    Public CodeMethodName As String
    Dim pnl As IFormulaPanel = Nothing

    Public Sub New(ByVal CtrlName As String, ByVal DataValType As String, ByVal CurrentPanel As UserControl)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent so the designer's defaults do not overwrite the restored
        ' size and position.
        RestoreSizeLoc()
        _CtrlName = CtrlName
        CodeMethodName = DataValType
        pnl = CurrentPanel
        Me.Text = CtrlName & " - " & DataValType
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Placeholder until InitializeHandlers. Assigning a WithEvents field moves the Handles wiring
    ''' of RestoreButtonChange to the new object.
    ''' </summary>
    Friend WithEvents RestoreButton As New System.Windows.Forms.ToolStripButton
    Private WithEvents codeEditor As New SyntaxEditor

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        SaveData()
        ' Close then raises Closing, which saves size and location a second time.
        SaveSizeAndLocation()
        Me.Close()
    End Sub

    Public Sub SaveSizeAndLocation()
        ' Skips saving while minimized, so the window's minimized size and position are never
        ' stored.
        If Me.WindowState <> FormWindowState.Minimized Then
            DesignerUI.Main.MainForm.Instance.CodeTabsFloatTableWizardSize = Me.Size
            DesignerUI.Main.MainForm.Instance.CodeTabsFloatWizardLocation = Me.Location
        End If

    End Sub

    Public Sub RestoreSizeLoc()
        ' A stored width of zero means nothing was saved yet. A location is restored only when X
        ' is above zero, so a window saved at X 0 or less reopens at the default position.
        If DesignerUI.Main.MainForm.Instance.CodeTabsFloatTableWizardSize.Width > 0 Then
            Me.Size = New System.Drawing.Size(DesignerUI.Main.MainForm.Instance.CodeTabsFloatTableWizardSize.Width, DesignerUI.Main.MainForm.Instance.CodeTabsFloatTableWizardSize.Height)
        End If
        If DesignerUI.Main.MainForm.Instance.CodeTabsFloatWizardLocation.X > 0 Then
            Me.Location = New System.Drawing.Point(DesignerUI.Main.MainForm.Instance.CodeTabsFloatWizardLocation.X, DesignerUI.Main.MainForm.Instance.CodeTabsFloatWizardLocation.Y)
            ' Without Manual, the form's default start position would override the Location just
            ' set.
            Me.StartPosition = FormStartPosition.Manual
        End If

    End Sub


    Public Sub SaveData()
        ' Assumes the first control is a CodeTabs; anything else fails the conversion.
        Dim pan As GalvaVik.Designer.CodeTabs = Me.pnlContent.Controls(0)
        pan.SaveUpdatedCode()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Close()
    End Sub

    Private Sub HelpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub DemoButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Sub InitializeHandlers()
        codeEditor = CType(Me.pnlContent.Controls(0), GalvaVik.Designer.CodeTabs).codeEditor
        RestoreButton = CType(Me.pnlContent.Controls(0), GalvaVik.Designer.CodeTabs).btnReset
    End Sub

    ''' <summary>
    ''' Cancel is enabled exactly when the panel's reset button is. This is rechecked whenever that
    ''' button's enabled state changes or the editor text changes.
    ''' </summary>
    Private Sub RestoreButtonChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestoreButton.EnabledChanged, codeEditor.TextChanged
        If RestoreButton.Enabled Then
            CancelButton.Enabled = True
        Else
            CancelButton.Enabled = False
        End If
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            'Save the size and location
            Call SaveSizeAndLocation()
            ' Refreshes the block editor's property grid for the selected tag. If that throws, the
            ' catch falls back to refreshing the table property page when one exists.
            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.RefreshPropertyGrid(Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertySheet.SelectedTag, Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef)
        Catch ex As Exception
            If Not WorkAreaManager.TablePropPage Is Nothing Then
                WorkAreaManager.TablePropPage.RefreshContents()
            End If
        End Try
    End Sub
End Class
End Namespace
