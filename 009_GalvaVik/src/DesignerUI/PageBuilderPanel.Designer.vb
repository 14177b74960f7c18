Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
Partial Class PageBuilderPanel
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
	    Dim mainForm As Main.MainForm = Main.MainForm.Instance
	    If disposing Then
	        If Not IsNothing(pnlWebBrowserPanel) Then
	            pnlWebBrowserPanel.Dispose()
            End If
        End If
        pnlWebBrowserPanel = Nothing

        htmlSyntaxEditor = Nothing


        If disposing AndAlso Not IsNothing(pnlSourcePanel) Then
            Try
                pnlSourcePanel.Dispose()
            Catch
            End Try
        End If
        pnlSourcePanel = Nothing

	    _editor = Nothing

        If disposing Then
            If Not IsNothing(Splitter1) Then
                Splitter1.Dispose()
            End If
            Me.Controls.Clear()
        End If
        _parentControl = Nothing

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        If Not IsNothing(mainForm) AndAlso mainForm.CurrentPageBuilderPanel Is Me Then
            mainForm.CurrentPageBuilderPanel = Nothing
        End If
    End Sub


    Friend WithEvents pnlWebBrowserPanel As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents pnlSourcePanel As System.Windows.Forms.Panel
    Friend WithEvents htmlSyntaxEditor As SyntaxEditor

#Region "Designer Generated Code"

    'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim Document1 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document()
        Me.pnlWebBrowserPanel = New System.Windows.Forms.Panel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.pnlSourcePanel = New System.Windows.Forms.Panel()
        Me.htmlSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor()
        If IsNothing(htmlSyntaxEditorInstances) Then
            htmlSyntaxEditorInstances = New ArrayList
        End If
        htmlSyntaxEditorInstances.Add(Me.htmlSyntaxEditor)

        Me.pnlSourcePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlWebBrowserPanel
        '
        Me.pnlWebBrowserPanel.AllowDrop = True
        Me.pnlWebBrowserPanel.AutoScroll = True
        Me.pnlWebBrowserPanel.BackColor = System.Drawing.SystemColors.Control
        Me.pnlWebBrowserPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlWebBrowserPanel.Location = New System.Drawing.Point(0, 0)
        Me.pnlWebBrowserPanel.Name = "pnlWebBrowserPanel"
        Me.pnlWebBrowserPanel.Size = New System.Drawing.Size(480, 294)
        Me.pnlWebBrowserPanel.TabIndex = 10
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 291)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(480, 3)
        Me.Splitter1.TabIndex = 11
        Me.Splitter1.TabStop = False
        '
        'pnlSourcePanel
        '
        Me.pnlSourcePanel.AutoScroll = True
        Me.pnlSourcePanel.Controls.Add(Me.htmlSyntaxEditor)
        Me.pnlSourcePanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlSourcePanel.Location = New System.Drawing.Point(0, 294)
        Me.pnlSourcePanel.Name = "pnlSourcePanel"
        Me.pnlSourcePanel.Size = New System.Drawing.Size(480, 90)
        Me.pnlSourcePanel.TabIndex = 13
        '
        'htmlSyntaxEditor
        '
        Me.htmlSyntaxEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.htmlSyntaxEditor.Document = Document1
        Me.htmlSyntaxEditor.Location = New System.Drawing.Point(0, 0)
        Me.htmlSyntaxEditor.Name = "htmlSyntaxEditor"
        Me.htmlSyntaxEditor.Size = New System.Drawing.Size(480, 90)
        Me.htmlSyntaxEditor.TabIndex = 0
        '
        'PageBuilderPanel
        '
        Me.AllowDrop = True
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.pnlWebBrowserPanel)
        Me.Controls.Add(Me.pnlSourcePanel)
        Me.Name = "PageBuilderPanel"
        Me.Size = New System.Drawing.Size(480, 384)
        Me.pnlSourcePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

End Namespace
