Option Explicit On
Option Strict On

Namespace DesignerUI

    Partial Friend Class CodeTelescope
        Inherits System.Windows.Forms.UserControl

        '''<summary>Required by the Windows Form Designer</summary>
        Friend components As System.ComponentModel.IContainer
        Friend WithEvents dbTab As ComponentFactory.Krypton.Navigator.KryptonPage
        Friend WithEvents docTab As ComponentFactory.Krypton.Navigator.KryptonPage
        Friend WithEvents imglistTabImages As System.Windows.Forms.ImageList
        Friend WithEvents mainPanel As System.Windows.Forms.Panel
        Friend WithEvents middlePanel As System.Windows.Forms.Panel
        Friend WithEvents codeTelescopePanel As System.Windows.Forms.Panel
        Friend WithEvents bottomPanel As System.Windows.Forms.Panel
        Friend WithEvents miEditCode As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miInsertCode As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents ContextMenuCode As System.Windows.Forms.ContextMenu
        Friend WithEvents ContextSubMenuCode As System.Windows.Forms.ContextMenu
        Friend WithEvents miDeleteCode As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miPageProperties As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents codeTab As ComponentFactory.Krypton.Navigator.KryptonPage
        Friend WithEvents miCommentOutCode As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents miCodeCustomization As Genghis.Windows.Forms.CoolMenuItem
        Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
        Friend WithEvents browserControlPanel As System.Windows.Forms.Panel
        Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
        Friend WithEvents rightPanel As System.Windows.Forms.Panel
        Friend WithEvents browserControlLabelPanel As System.Windows.Forms.Panel
        Friend WithEvents AxWebBrowser1 As AxSHDocVw.AxWebBrowser
        Friend WithEvents treeViewToolTip As System.Windows.Forms.ToolTip
        Friend WithEvents CustomPalette As ComponentFactory.Krypton.Toolkit.KryptonPalette
        Friend WithEvents lblTreeView As System.Windows.Forms.Label
        Friend WithEvents lblBrowserControl As System.Windows.Forms.Label
        Friend WithEvents btnHelp As System.Windows.Forms.Button
        Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
        Friend WithEvents btnAdvanced As System.Windows.Forms.Button
        Friend WithEvents btnExpand As System.Windows.Forms.Button
        Friend WithEvents btnInsertCode As System.Windows.Forms.Button
        Friend WithEvents tabsPanel As System.Windows.Forms.Panel
        Friend WithEvents treeViewPanel As System.Windows.Forms.Panel
        Friend WithEvents treeViewLabelPanel As System.Windows.Forms.Panel
        Friend WithEvents tabsNavigator As ComponentFactory.Krypton.Navigator.KryptonNavigator

    End Class

End Namespace
