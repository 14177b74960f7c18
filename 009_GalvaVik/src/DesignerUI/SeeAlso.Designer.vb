Namespace DesignerUI
Partial Class SeeAlso
    Inherits System.Windows.Forms.UserControl

#Region "UI Items"
    Friend WithEvents UserCollapsiblePanel As System.Windows.Forms.Panel
    Friend WithEvents tbxSeeAlso As System.Windows.Forms.TextBox
    Friend WithEvents lnkMovingApps As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkNoSeeApp As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkAdvancedPageLayout As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkViewSourceCode As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkGenDoc As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkAddSecurity As System.Windows.Forms.LinkLabel

#End Region

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SeeAlso))
        Me.UserCollapsiblePanel = New System.Windows.Forms.Panel()
        Me.tbxSeeAlso = New System.Windows.Forms.TextBox()
        Me.lnkMovingApps = New System.Windows.Forms.LinkLabel()
        Me.lnkNoSeeApp = New System.Windows.Forms.LinkLabel()
        Me.lnkAdvancedPageLayout = New System.Windows.Forms.LinkLabel()
        Me.lnkViewSourceCode = New System.Windows.Forms.LinkLabel()
        Me.lnkGenDoc = New System.Windows.Forms.LinkLabel()
        Me.lnkAddSecurity = New System.Windows.Forms.LinkLabel()
        Me.UserCollapsiblePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'UserCollapsiblePanel
        '
        Me.UserCollapsiblePanel.BackColor = System.Drawing.Color.AliceBlue
        Me.UserCollapsiblePanel.Controls.Add(Me.lnkMovingApps)
        Me.UserCollapsiblePanel.Controls.Add(Me.lnkNoSeeApp)
        Me.UserCollapsiblePanel.Controls.Add(Me.lnkAdvancedPageLayout)
        Me.UserCollapsiblePanel.Controls.Add(Me.lnkViewSourceCode)
        Me.UserCollapsiblePanel.Controls.Add(Me.lnkGenDoc)
        Me.UserCollapsiblePanel.Controls.Add(Me.lnkAddSecurity)
        Me.UserCollapsiblePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.UserCollapsiblePanel.Location = New System.Drawing.Point(0, 0)
        Me.UserCollapsiblePanel.Name = "UserCollapsiblePanel"
        Me.UserCollapsiblePanel.Size = New System.Drawing.Size(216, 192)
        Me.UserCollapsiblePanel.TabIndex = 8
        '
        'tbxSeeAlso
        '
        Me.tbxSeeAlso.BackColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.tbxSeeAlso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxSeeAlso.Dock = System.Windows.Forms.DockStyle.Top
        Me.tbxSeeAlso.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxSeeAlso.Location = New System.Drawing.Point(0, 0)
        Me.tbxSeeAlso.Margin = New System.Windows.Forms.Padding(5)
        Me.tbxSeeAlso.Name = "tbxSeeAlso"
        Me.tbxSeeAlso.Size = New System.Drawing.Size(261, 15)
        Me.tbxSeeAlso.TabIndex = 5
        Me.tbxSeeAlso.Text = "See Also:"
        Me.tbxSeeAlso.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lnkMovingApps
        '
        Me.lnkMovingApps.AutoSize = True
        Me.lnkMovingApps.Location = New System.Drawing.Point(16, 160)
        Me.lnkMovingApps.Name = "lnkMovingApps"
        Me.lnkMovingApps.Size = New System.Drawing.Size(181, 16)
        Me.lnkMovingApps.TabIndex = 8
        Me.lnkMovingApps.TabStop = True
        Me.lnkMovingApps.Text = "Moving applications into production"
        '
        'lnkNoSeeApp
        '
        Me.lnkNoSeeApp.AutoSize = True
        Me.lnkNoSeeApp.Location = New System.Drawing.Point(16, 136)
        Me.lnkNoSeeApp.Name = "lnkNoSeeApp"
        Me.lnkNoSeeApp.Size = New System.Drawing.Size(141, 16)
        Me.lnkNoSeeApp.TabIndex = 7
        Me.lnkNoSeeApp.TabStop = True
        Me.lnkNoSeeApp.Text = "Can’t see your application?"
        '
        'lnkAdvancedPageLayout
        '
        Me.lnkAdvancedPageLayout.AutoSize = True
        Me.lnkAdvancedPageLayout.Location = New System.Drawing.Point(16, 40)
        Me.lnkAdvancedPageLayout.Name = "lnkAdvancedPageLayout"
        Me.lnkAdvancedPageLayout.Size = New System.Drawing.Size(175, 16)
        Me.lnkAdvancedPageLayout.TabIndex = 2
        Me.lnkAdvancedPageLayout.TabStop = True
        Me.lnkAdvancedPageLayout.Text = "Advanced page layout and editing"
        '
        'lnkViewSourceCode
        '
        Me.lnkViewSourceCode.AutoSize = True
        Me.lnkViewSourceCode.Location = New System.Drawing.Point(16, 64)
        Me.lnkViewSourceCode.Name = "lnkViewSourceCode"
        Me.lnkViewSourceCode.Size = New System.Drawing.Size(151, 16)
        Me.lnkViewSourceCode.TabIndex = 4
        Me.lnkViewSourceCode.TabStop = True
        Me.lnkViewSourceCode.Text = "View application source code"
        '
        'lnkGenDoc
        '
        Me.lnkGenDoc.AutoSize = True
        Me.lnkGenDoc.Location = New System.Drawing.Point(16, 88)
        Me.lnkGenDoc.Name = "lnkGenDoc"
        Me.lnkGenDoc.Size = New System.Drawing.Size(186, 16)
        Me.lnkGenDoc.TabIndex = 5
        Me.lnkGenDoc.TabStop = True
        Me.lnkGenDoc.Text = "Generate application documentation"
        '
        'lnkAddSecurity
        '
        Me.lnkAddSecurity.AutoSize = True
        Me.lnkAddSecurity.Location = New System.Drawing.Point(16, 112)
        Me.lnkAddSecurity.Name = "lnkAddSecurity"
        Me.lnkAddSecurity.Size = New System.Drawing.Size(123, 16)
        Me.lnkAddSecurity.TabIndex = 6
        Me.lnkAddSecurity.TabStop = True
        Me.lnkAddSecurity.Text = "Add role-based security"
        '
        'SeeAlso
        '
        Me.Controls.Add(Me.UserCollapsiblePanel)
        Me.Name = "SeeAlso"
        Me.Size = New System.Drawing.Size(216, 192)
        Me.UserCollapsiblePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
