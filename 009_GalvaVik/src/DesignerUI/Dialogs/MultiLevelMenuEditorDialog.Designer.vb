Namespace DesignerUI.Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiLevelMenuEditorDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Document1 As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MultiLevelMenuEditorDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Ok_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.xmlEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor
        Me.Description = New System.Windows.Forms.Label
        Me.userDescriptionTip = New GalvaVik.DesignerUI.InfoTip
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Ok_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(501, 615)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Ok_Button
        '
        Me.Ok_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Ok_Button.Location = New System.Drawing.Point(3, 3)
        Me.Ok_Button.Name = "Ok_Button"
        Me.Ok_Button.Size = New System.Drawing.Size(67, 23)
        Me.Ok_Button.TabIndex = 0
        Me.Ok_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'xmlEditor
        '
        Me.xmlEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xmlEditor.Document = Document1
        Me.xmlEditor.Location = New System.Drawing.Point(12, 39)
        Me.xmlEditor.Name = "xmlEditor"
        Me.xmlEditor.Size = New System.Drawing.Size(630, 561)
        Me.xmlEditor.TabIndex = 1
        '
        'Description
        '
        Me.Description.AutoSize = True
        Me.Description.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Description.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Description.Location = New System.Drawing.Point(12, 17)
        Me.Description.Name = "Description"
        Me.Description.Size = New System.Drawing.Size(55, 13)
        Me.Description.TabIndex = 2
        Me.Description.Text = "Configure "
        '
        'userDescriptionTip
        '
        Me.userDescriptionTip.AutomaticDelay = 100
        Me.userDescriptionTip.AutoPopDelay = 30000
        Me.userDescriptionTip.InfoText = "Your application will have a multi-level menu to navigate between its web pages. " & _
            " You may change the order of the menu items, add new ones, edit menu text and UR" & _
            "Ls, and delete menu items."
        Me.userDescriptionTip.InitialDelay = 100
        Me.userDescriptionTip.Location = New System.Drawing.Point(253, 14)
        Me.userDescriptionTip.Name = "userDescriptionTip"
        Me.userDescriptionTip.Size = New System.Drawing.Size(16, 16)
        Me.userDescriptionTip.TabIndex = 19
        '
        'MultiLevelMenuEditorDialog
        '
        Me.AcceptButton = Me.Ok_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(659, 656)
        Me.Controls.Add(Me.Description)
        Me.Controls.Add(Me.userDescriptionTip)
        Me.Controls.Add(Me.xmlEditor)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MultiLevelMenuEditorDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Multi-Level Menu"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Ok_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents xmlEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents Description As System.Windows.Forms.Label
    Friend WithEvents userDescriptionTip As GalvaVik.DesignerUI.InfoTip
End Class
End Namespace
