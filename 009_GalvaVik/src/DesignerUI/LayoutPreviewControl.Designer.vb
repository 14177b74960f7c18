Namespace DesignerUI

    Partial Friend Class LayoutPreviewControl
        Inherits System.Windows.Forms.UserControl

        Friend components As System.ComponentModel.IContainer
        Friend WithEvents txtURL As System.Windows.Forms.TextBox
        Friend WithEvents lblURL As System.Windows.Forms.Label
        Friend WithEvents lblPageSection As System.Windows.Forms.Label
        Friend WithEvents pbBar1 As System.Windows.Forms.ProgressBar
        Friend WithEvents btnPreview As System.Windows.Forms.Button
        Friend WithEvents btnStop As System.Windows.Forms.Button
        Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents pageObjectTree As System.Windows.Forms.TreeView
        Friend WithEvents indicator As Global.AO
        Friend WithEvents MainPanel As System.Windows.Forms.Panel
        Friend WithEvents DockingPanel As System.Windows.Forms.Panel
        Friend WithEvents BlockEditPanel As System.Windows.Forms.Panel
        Friend WithEvents PreviewPanel As System.Windows.Forms.Panel
        Friend WithEvents BreadCrumbCF As ComponentFactory.Krypton.Toolkit.KryptonBreadCrumb
        Friend WithEvents DropdownPanel As System.Windows.Forms.Panel
        Friend WithEvents KryptonManager As ComponentFactory.Krypton.Toolkit.KryptonManager
        Friend WithEvents DropDownNavigationList As AAAAAAX
        Friend WithEvents VBrowser As VisualBrowserControl
        Friend WithEvents pnlToolStrip As System.Windows.Forms.Panel
        Friend WithEvents pnlTopControl As System.Windows.Forms.Panel
        Friend WithEvents pnlTopLiveControl As System.Windows.Forms.Panel
        Friend WithEvents btnToolStrip As System.Windows.Forms.ToolStrip
        Friend WithEvents btnZoomStrip As System.Windows.Forms.ToolStrip
        Friend WithEvents tbbSep3 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents blockEditor As AAV
        Friend WithEvents BlankPanel As System.Windows.Forms.Panel
        Friend WithEvents BlankPanelLinkMessage As System.Windows.Forms.LinkLabel
        Friend WithEvents PreviewTitleBar As Crownwood.DotNetMagic.Controls.TitleBar

    End Class

End Namespace
