Namespace DesignerUI.TableProperties
Partial Class TablePropertiesKeysRowForeignRow
    Inherits System.Windows.Forms.UserControl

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

    Friend WithEvents PropertiesPageTabPanel As System.Windows.Forms.Panel
    Friend WithEvents QueryTabPage As System.Windows.Forms.TabPage
    Friend WithEvents DisplayTabPage As System.Windows.Forms.TabPage
    Friend WithEvents FormatTabPage As System.Windows.Forms.TabPage
    Friend WithEvents KeysTabPage As System.Windows.Forms.TabPage
    Friend WithEvents ConstraintsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents TablePropertiesTabControl As System.Windows.Forms.TabControl
    Friend WithEvents pnlTableQueryPage As TablePropertiesDisplay
    Friend WithEvents pnlTableDisplayPage As TablePropertiesDisplay
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents lnkKey As System.Windows.Forms.LinkLabel
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents tipNew As InfoTip
    Friend WithEvents lblCompositeKey As System.Windows.Forms.Label
    Friend WithEvents ttButtons As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(TablePropertiesKeysRowForeignRow))
        Me.PropertiesPageTabPanel = New System.Windows.Forms.Panel
        Me.lblKey = New System.Windows.Forms.Label
        Me.btnNew = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnEdit = New System.Windows.Forms.Button
        Me.lnkKey = New System.Windows.Forms.LinkLabel
        Me.tipNew = New GalvaVik.DesignerUI.InfoTip
        Me.lblCompositeKey = New System.Windows.Forms.Label
        Me.components = New System.ComponentModel.Container
        Me.ttButtons = New System.Windows.Forms.ToolTip(Me.components)
        Me.PropertiesPageTabPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ttButtons
        '
        Me.ttButtons.AutomaticDelay = 100
        Me.ttButtons.AutoPopDelay = 10000
        Me.ttButtons.InitialDelay = 100
        Me.ttButtons.ReshowDelay = 20
        '
        'PropertiesPageTabPanel
        '
        Me.PropertiesPageTabPanel.AutoScroll = True
        Me.PropertiesPageTabPanel.Controls.Add(Me.lblKey)
        Me.PropertiesPageTabPanel.Controls.Add(Me.btnNew)
        Me.PropertiesPageTabPanel.Controls.Add(Me.btnDelete)
        Me.PropertiesPageTabPanel.Controls.Add(Me.btnEdit)
        Me.PropertiesPageTabPanel.Controls.Add(Me.lnkKey)
        Me.PropertiesPageTabPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertiesPageTabPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.PropertiesPageTabPanel.Location = New System.Drawing.Point(0, 0)
        Me.PropertiesPageTabPanel.Name = "PropertiesPageTabPanel"
        Me.PropertiesPageTabPanel.Size = New System.Drawing.Size(300, 22)
        Me.PropertiesPageTabPanel.TabIndex = 3
        '
        'lblKey
        '
        Me.lblKey.Location = New System.Drawing.Point(54, 0)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(250, 22)
        Me.lblKey.TabIndex = 5
        Me.lblKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        'btnNew
        '
        Me.btnNew.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnNew.Image = imgInsert
        Me.btnNew.Location = New System.Drawing.Point(0, 2)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(24, 20)
        Me.btnNew.TabIndex = 4
        Me.btnNew.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ttButtons.SetToolTip(Me.btnNew, "Click to create a new virtual foreign key")
        '
        'btnDelete
        '
        Me.btnDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
        Me.btnDelete.Location = New System.Drawing.Point(24, 2)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(24, 20)
        Me.btnDelete.TabIndex = 3
        Me.btnDelete.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'btnEdit
        '
        Me.btnEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnEdit.Image = CType(resources.GetObject("btnEdit.Image"), System.Drawing.Image)
        Me.btnEdit.Location = New System.Drawing.Point(0, 2)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(24, 20)
        Me.btnEdit.TabIndex = 2
        '
        'lnkKey
        '
        Me.lnkKey.Location = New System.Drawing.Point(48, 0)
        Me.lnkKey.Name = "lnkKey"
        Me.lnkKey.Size = New System.Drawing.Size(214, 22)
        Me.lnkKey.TabIndex = 0
        Me.lnkKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tipNew
        '
        Me.tipNew.AutomaticDelay = 100
        Me.tipNew.AutoPopDelay = 30000
        Me.tipNew.InfoText = "Click to create a new virtual foreign key"
        Me.tipNew.InitialDelay = 100
        Me.tipNew.Location = New System.Drawing.Point(32, 5)
        Me.tipNew.Name = "tipNew"
        Me.tipNew.Size = New System.Drawing.Size(24, 20)
        Me.tipNew.TabIndex = 36
        '
        'lblCompositeKey
        '
        Me.lblCompositeKey.Location = New System.Drawing.Point(50, 5)
        Me.lblCompositeKey.Name = "lblCompositeKey"
        Me.lblCompositeKey.Size = New System.Drawing.Size(214, 22)
        '
        'TablePropertiesKeysRowForeignRow
        '
        Me.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Controls.Add(Me.PropertiesPageTabPanel)
        Me.Name = "TablePropertiesKeysRowForeignRow"
        Me.Size = New System.Drawing.Size(300, 26)
        Me.PropertiesPageTabPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
