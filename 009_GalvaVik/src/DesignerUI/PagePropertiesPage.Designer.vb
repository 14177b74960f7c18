Namespace DesignerUI

    Partial Friend Class PagePropertiesPage
        Inherits System.Windows.Forms.UserControl

        'UserControl overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                EntityChangeEventHandler.RemoveEntityChangeEventDelegate(Me.GetType.ToString)
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents tabctrlPageProperties As PagePropertiesPageVirtualTC
        Friend WithEvents tabpageGeneral As Crownwood.DotNetMagic.Controls.TabPage
        Friend WithEvents pnlPageProperties As System.Windows.Forms.Panel
        Friend WithEvents imagelistTabImages As System.Windows.Forms.ImageList

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PagePropertiesPage))
            Me.pnlPageProperties = New System.Windows.Forms.Panel
            Me.imagelistTabImages = New System.Windows.Forms.ImageList(Me.components)
            Me.tabpageGeneral = New Crownwood.DotNetMagic.Controls.TabPage
            Me.tabctrlPageProperties = New GalvaVik.DesignerUI.PagePropertiesPageVirtualTC
            Me.pnlPageProperties.SuspendLayout()
            Me.tabctrlPageProperties.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlPageProperties
            '
            Me.pnlPageProperties.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlPageProperties.Location = New System.Drawing.Point(0, 0)
            Me.pnlPageProperties.Name = "pnlPageProperties"
            Me.pnlPageProperties.Size = New System.Drawing.Size(536, 485)
            Me.pnlPageProperties.TabIndex = 3
            '
            'imagelistTabImages
            '
            Me.imagelistTabImages.ImageStream = CType(resources.GetObject("imagelistTabImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.imagelistTabImages.TransparentColor = System.Drawing.Color.Transparent
            Me.imagelistTabImages.Images.SetKeyName(0, "")
            Me.imagelistTabImages.Images.SetKeyName(1, "")
            Me.imagelistTabImages.Images.SetKeyName(2, "")
            '
            'tabpageGeneral
            '
            Me.tabpageGeneral.ImageIndex = 2
            Me.tabpageGeneral.InactiveBackColor = System.Drawing.SystemColors.ControlLight
            Me.tabpageGeneral.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
            Me.tabpageGeneral.InactiveTextColor = System.Drawing.Color.Black
            Me.tabpageGeneral.Location = New System.Drawing.Point(0, 25)
            Me.tabpageGeneral.Name = "tabpageGeneral"
            Me.tabpageGeneral.SelectBackColor = System.Drawing.Color.Empty
            Me.tabpageGeneral.Selected = False
            Me.tabpageGeneral.SelectTextBackColor = System.Drawing.Color.Empty
            Me.tabpageGeneral.SelectTextColor = System.Drawing.Color.Empty
            Me.tabpageGeneral.Size = New System.Drawing.Size(536, 460)
            Me.tabpageGeneral.TabIndex = 4
            Me.tabpageGeneral.Title = "F&iles"
            Me.tabpageGeneral.ToolTip = "View list of related files"
            Me.tabpageGeneral.Visible = False
            '
            'tabctrlPageProperties
            '
            Me.tabctrlPageProperties.AllowDragReorder = False
            Me.tabctrlPageProperties.BoldSelectedPage = True
            Me.tabctrlPageProperties.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tabctrlPageProperties.Name = "tabctrlPageProperties"
            Me.tabctrlPageProperties.SelectedIndex = 0
            Me.tabctrlPageProperties.TextTips = True
            '
            'PagePropertiesPage
            '
            Me.Controls.Add(Me.pnlPageProperties)
            Me.Name = "PagePropertiesPage"
            Me.Size = New System.Drawing.Size(536, 485)
            Me.Dock = System.Windows.Forms.DockStyle.Fill
            Me.pnlPageProperties.ResumeLayout(False)
            Me.tabctrlPageProperties.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
