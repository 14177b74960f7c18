Imports Crownwood.DotNetMagic.Controls

Namespace DesignerUI.TableProperties
Partial Friend Class TablePropertiesPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            Dim s As String = Me.GetType.ToString
            EntityChangeEventHandler.RemoveEntityChangeEventDelegate(s)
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
    Friend WithEvents PropertiesPageTabPanel As System.Windows.Forms.Panel
    Friend WithEvents tabctrlPageProperties As Crownwood.DotNetMagic.Controls.TabControl
    Friend WithEvents QueryTab As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents DisplayTab As Crownwood.DotNetMagic.Controls.TabPage
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PropertiesPageTabPanel = New System.Windows.Forms.Panel
        Me.tabctrlPageProperties = New Crownwood.DotNetMagic.Controls.TabControl
        Me.DisplayTab = New Crownwood.DotNetMagic.Controls.TabPage
        Me.QueryTab = New Crownwood.DotNetMagic.Controls.TabPage
        Me.tabctrlPageProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'PropertiesPageTabPanel
        '
        Me.PropertiesPageTabPanel.AutoScroll = True
        Me.PropertiesPageTabPanel.Location = New System.Drawing.Point(0, 0)
        Me.PropertiesPageTabPanel.Name = "PropertiesPageTabPanel"
        Me.PropertiesPageTabPanel.Size = New System.Drawing.Size(1000, 600)
        Me.PropertiesPageTabPanel.TabIndex = 3
        '
        'tabctrlPageProperties
        '
        Me.tabctrlPageProperties.AllowDragReorder = False
        Me.tabctrlPageProperties.BoldSelectedPage = True
        Me.tabctrlPageProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabctrlPageProperties.Location = New System.Drawing.Point(0, 0)
        Me.tabctrlPageProperties.Name = "tabctrlPageProperties"
        Me.tabctrlPageProperties.OfficeDockSides = False
        Me.tabctrlPageProperties.PositionTop = True
        Me.tabctrlPageProperties.SelectedIndex = 0
        Me.tabctrlPageProperties.ShowDropSelect = False
        Me.tabctrlPageProperties.Size = New System.Drawing.Size(500, 500)
        Me.tabctrlPageProperties.Style = CType(2, Crownwood.DotNetMagic.Common.VisualStyle)
        Me.tabctrlPageProperties.TabIndex = 0
        Me.tabctrlPageProperties.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.DisplayTab})
        Me.tabctrlPageProperties.TextTips = True
        '
        'DisplayTab
        '
        Me.DisplayTab.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.DisplayTab.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.DisplayTab.InactiveTextColor = System.Drawing.Color.Black
        Me.DisplayTab.Location = New System.Drawing.Point(1, 24)
        Me.DisplayTab.Name = "DisplayTab"
        Me.DisplayTab.SelectBackColor = System.Drawing.Color.Empty
        Me.DisplayTab.SelectTextBackColor = System.Drawing.Color.Empty
        Me.DisplayTab.SelectTextColor = System.Drawing.Color.Empty
        Me.DisplayTab.Size = New System.Drawing.Size(498, 475)
        Me.DisplayTab.TabIndex = 1
        Me.DisplayTab.Title = "Properties"
        Me.DisplayTab.ToolTip = "Page"
        '
        'QueryTab
        '
        Me.QueryTab.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.QueryTab.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.QueryTab.InactiveTextColor = System.Drawing.Color.Black
        Me.QueryTab.Location = New System.Drawing.Point(0, 0)
        Me.QueryTab.Name = "QueryTab"
        Me.QueryTab.SelectBackColor = System.Drawing.Color.Empty
        Me.QueryTab.Selected = False
        Me.QueryTab.SelectTextBackColor = System.Drawing.Color.Empty
        Me.QueryTab.SelectTextColor = System.Drawing.Color.Empty
        Me.QueryTab.Size = New System.Drawing.Size(500, 475)
        Me.QueryTab.TabIndex = 0
        Me.QueryTab.Title = "Custom Query"
        Me.QueryTab.ToolTip = "Page"
        '
        'TablePropertiesPage
        '
        Me.Name = "TablePropertiesPage"
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Size = New System.Drawing.Size(900, 550)
        Me.tabctrlPageProperties.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
