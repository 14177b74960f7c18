Namespace DesignerUI

Partial Class SelfBinder
    Inherits TagBinderBase

    'This control overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.lblSafePath = New System.Windows.Forms.Label
        Me.lblGenPath = New System.Windows.Forms.Label
        Me.lblGenFilePath = New System.Windows.Forms.Label
        Me.lblCBFPath = New System.Windows.Forms.Label
        Me.lblGenFileName = New System.Windows.Forms.Label
        Me.lblCBFLabel = New System.Windows.Forms.Label
        Me.pnlComponentType = New System.Windows.Forms.Panel
        Me.rbtnUserControl = New System.Windows.Forms.RadioButton
        Me.rbtnDatePaginationPanel = New System.Windows.Forms.RadioButton
        Me.rbtnPaginationPanel = New System.Windows.Forms.RadioButton
        Me.rbtnPage = New System.Windows.Forms.RadioButton
        Me.rbtnMenuPanel = New System.Windows.Forms.RadioButton
        Me.rbtnHeaderPanel = New System.Windows.Forms.RadioButton
        Me.rbtnFooterPanel = New System.Windows.Forms.RadioButton
        Me.rbtnButtonPanel = New System.Windows.Forms.RadioButton
        Me.pnlFileInfo = New System.Windows.Forms.Panel
        Me.gbxFileInfo = New ClippedGroupBox
        Me.ttpType = New InfoTip
        Me.gbxCompDef = New ClippedGroupBox
        Me.pnlComponentType.SuspendLayout()
        Me.pnlFileInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblSafePath
        '
        Me.lblSafePath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblSafePath.Location = New System.Drawing.Point(153, 79)
        Me.lblSafePath.Name = "lblSafePath"
        Me.lblSafePath.Size = New System.Drawing.Size(469, 16)
        Me.lblSafePath.TabIndex = 26
        Me.lblSafePath.Text = "<genned Safe path>"
        '
        'lblGenPath
        '
        Me.lblGenPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblGenPath.Location = New System.Drawing.Point(153, 98)
        Me.lblGenPath.Name = "lblGenPath"
        Me.lblGenPath.Size = New System.Drawing.Size(469, 32)
        Me.lblGenPath.TabIndex = 25
        Me.lblGenPath.Text = "<genned Gen path>"
        '
        'lblGenFilePath
        '
        Me.lblGenFilePath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblGenFilePath.Location = New System.Drawing.Point(153, 60)
        Me.lblGenFilePath.Name = "lblGenFilePath"
        Me.lblGenFilePath.Size = New System.Drawing.Size(469, 16)
        Me.lblGenFilePath.TabIndex = 23
        Me.lblGenFilePath.Text = "<genned AS*X path>"
        '
        'lblCBFPath
        '
        Me.lblCBFPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblCBFPath.Location = New System.Drawing.Point(153, 21)
        Me.lblCBFPath.Name = "lblCBFPath"
        Me.lblCBFPath.Size = New System.Drawing.Size(477, 36)
        Me.lblCBFPath.TabIndex = 22
        Me.lblCBFPath.Text = "<CBF path>"
        '
        'lblGenFileName
        '
        Me.lblGenFileName.Location = New System.Drawing.Point(6, 60)
        Me.lblGenFileName.Name = "lblGenFileName"
        Me.lblGenFileName.Size = New System.Drawing.Size(148, 16)
        Me.lblGenFileName.TabIndex = 21
        Me.lblGenFileName.Text = "Generated Files:"
        '
        'lblCBFLabel
        '
        Me.lblCBFLabel.Location = New System.Drawing.Point(5, 21)
        Me.lblCBFLabel.Name = "lblCBFLabel"
        Me.lblCBFLabel.Size = New System.Drawing.Size(148, 16)
        Me.lblCBFLabel.TabIndex = 20
        Me.lblCBFLabel.Text = "Component Binding File:"
        '
        'pnlComponentType
        '
        Me.pnlComponentType.Controls.Add(Me.rbtnUserControl)
        Me.pnlComponentType.Controls.Add(Me.rbtnDatePaginationPanel)
        Me.pnlComponentType.Controls.Add(Me.rbtnPaginationPanel)
        Me.pnlComponentType.Controls.Add(Me.rbtnPage)
        Me.pnlComponentType.Controls.Add(Me.rbtnMenuPanel)
        Me.pnlComponentType.Controls.Add(Me.rbtnHeaderPanel)
        Me.pnlComponentType.Controls.Add(Me.rbtnFooterPanel)
        Me.pnlComponentType.Controls.Add(Me.rbtnButtonPanel)
        Me.pnlComponentType.Location = New System.Drawing.Point(8, 29)
        Me.pnlComponentType.Name = "pnlComponentType"
        Me.pnlComponentType.Size = New System.Drawing.Size(395, 101)
        Me.pnlComponentType.TabIndex = 37
        '
        'rbtnUserControl
        '
        Me.rbtnUserControl.Location = New System.Drawing.Point(175, 28)
        Me.rbtnUserControl.Name = "rbtnUserControl"
        Me.rbtnUserControl.Size = New System.Drawing.Size(156, 19)
        Me.rbtnUserControl.TabIndex = 9
        Me.rbtnUserControl.Text = "Custom ASCX control"
        '
        'rbtnDatePaginationPanel
        '
        Me.rbtnDatePaginationPanel.Location = New System.Drawing.Point(175, 72)
        Me.rbtnDatePaginationPanel.Name = "rbtnDatePaginationPanel"
        Me.rbtnDatePaginationPanel.Size = New System.Drawing.Size(209, 19)
        Me.rbtnDatePaginationPanel.TabIndex = 8
        Me.rbtnDatePaginationPanel.Text = "Date Pagination ASCX control"
        '
        'rbtnPaginationPanel
        '
        Me.rbtnPaginationPanel.Location = New System.Drawing.Point(175, 50)
        Me.rbtnPaginationPanel.Name = "rbtnPaginationPanel"
        Me.rbtnPaginationPanel.Size = New System.Drawing.Size(156, 19)
        Me.rbtnPaginationPanel.TabIndex = 5
        Me.rbtnPaginationPanel.Text = "Pagination ASCX control"
        '
        'rbtnPage
        '
        Me.rbtnPage.Location = New System.Drawing.Point(9, 6)
        Me.rbtnPage.Name = "rbtnPage"
        Me.rbtnPage.Size = New System.Drawing.Size(156, 19)
        Me.rbtnPage.TabIndex = 4
        Me.rbtnPage.Text = "Page (ASPX)"
        '
        'rbtnMenuPanel
        '
        Me.rbtnMenuPanel.Location = New System.Drawing.Point(9, 72)
        Me.rbtnMenuPanel.Name = "rbtnMenuPanel"
        Me.rbtnMenuPanel.Size = New System.Drawing.Size(156, 19)
        Me.rbtnMenuPanel.TabIndex = 3
        Me.rbtnMenuPanel.Text = "Menu ASCX control"
        '
        'rbtnHeaderPanel
        '
        Me.rbtnHeaderPanel.Location = New System.Drawing.Point(9, 50)
        Me.rbtnHeaderPanel.Name = "rbtnHeaderPanel"
        Me.rbtnHeaderPanel.Size = New System.Drawing.Size(156, 19)
        Me.rbtnHeaderPanel.TabIndex = 2
        Me.rbtnHeaderPanel.Text = "Header ASCX control"
        '
        'rbtnFooterPanel
        '
        Me.rbtnFooterPanel.Location = New System.Drawing.Point(9, 28)
        Me.rbtnFooterPanel.Name = "rbtnFooterPanel"
        Me.rbtnFooterPanel.Size = New System.Drawing.Size(156, 19)
        Me.rbtnFooterPanel.TabIndex = 1
        Me.rbtnFooterPanel.Text = "Footer ASCX control"
        '
        'rbtnButtonPanel
        '
        Me.rbtnButtonPanel.Location = New System.Drawing.Point(175, 6)
        Me.rbtnButtonPanel.Name = "rbtnButtonPanel"
        Me.rbtnButtonPanel.Size = New System.Drawing.Size(156, 19)
        Me.rbtnButtonPanel.TabIndex = 0
        Me.rbtnButtonPanel.Text = "Button ASCX control"
        '
        'gbxFileInfo
        '
        Me.gbxFileInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxFileInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxFileInfo.Location = New System.Drawing.Point(-5, 4)
        Me.gbxFileInfo.Name = "gbxFileInfo"
        Me.gbxFileInfo.Size = New System.Drawing.Size(618, 14)
        Me.gbxFileInfo.TabIndex = 27
        '
        'ttpType
        '
        Me.ttpType.AutomaticDelay = 500
        Me.ttpType.AutoPopDelay = 5000
        Me.ttpType.InfoText = "The Page and Panel types provide semi-automatic event hook-ups."
        Me.ttpType.InitialDelay = 500
        Me.ttpType.Location = New System.Drawing.Point(351, 32)
        Me.ttpType.Name = "ttpType"
        Me.ttpType.Size = New System.Drawing.Size(16, 16)
        Me.ttpType.TabIndex = 35
        '
        'gbxCompDef
        '
        Me.gbxCompDef.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxCompDef.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxCompDef.Location = New System.Drawing.Point(0, 8)
        Me.gbxCompDef.Name = "gbxCompDef"
        Me.gbxCompDef.Size = New System.Drawing.Size(616, 14)
        Me.gbxCompDef.TabIndex = 36
        '
        'pnlFileInfo
        '
        Me.pnlFileInfo.Controls.Add(Me.gbxFileInfo)
        Me.pnlFileInfo.Controls.Add(Me.lblCBFLabel)
        Me.pnlFileInfo.Controls.Add(Me.lblGenFileName)
        Me.pnlFileInfo.Controls.Add(Me.lblCBFPath)
        Me.pnlFileInfo.Controls.Add(Me.lblGenFilePath)
        Me.pnlFileInfo.Controls.Add(Me.lblSafePath)
        Me.pnlFileInfo.Controls.Add(Me.lblGenPath)
        Me.pnlFileInfo.Location = New System.Drawing.Point(8, 168)
        Me.pnlFileInfo.Name = "pnlFileInfo"
        Me.pnlFileInfo.Size = New System.Drawing.Size(605, 175)
        Me.pnlFileInfo.TabIndex = 42
        '
        'SelfBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.pnlFileInfo)
        Me.Controls.Add(Me.ttpType)
        Me.Controls.Add(Me.pnlComponentType)
        Me.Controls.Add(Me.gbxCompDef)
        Me.Name = "SelfBinder"
        Me.Size = New System.Drawing.Size(616, 365)
        Me.pnlComponentType.ResumeLayout(False)
        Me.pnlFileInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlFileInfo As System.Windows.Forms.Panel
    Friend WithEvents lblSafePath As System.Windows.Forms.Label
    Friend WithEvents lblGenPath As System.Windows.Forms.Label
    Friend WithEvents lblGenFilePath As System.Windows.Forms.Label
    Friend WithEvents lblCBFPath As System.Windows.Forms.Label
    Friend WithEvents lblGenFileName As System.Windows.Forms.Label
    Friend WithEvents lblCBFLabel As System.Windows.Forms.Label
    Friend WithEvents gbxFileInfo As ClippedGroupBox
    Friend WithEvents ttpType As InfoTip

    'Info about this self component
    Friend WithEvents gbxCompDef As ClippedGroupBox
    Friend WithEvents pnlComponentType As System.Windows.Forms.Panel
    Friend WithEvents rbtnButtonPanel As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnFooterPanel As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnHeaderPanel As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnMenuPanel As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPaginationPanel As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDatePaginationPanel As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnUserControl As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnPage As System.Windows.Forms.RadioButton
End Class

End Namespace
