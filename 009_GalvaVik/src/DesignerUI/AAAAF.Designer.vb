Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AAAAF
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents lblFreeDays As System.Windows.Forms.Label
    Friend WithEvents lblProfessionalDays As System.Windows.Forms.Label

    Friend WithEvents lnkKnowledgeBase As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkOnlineHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkCodeCustomizations As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkTechnicalForums As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkMoreVideos As System.Windows.Forms.LinkLabel

    Friend WithEvents tbxRecent As System.Windows.Forms.Label
    Friend WithEvents tbxHowdoI As System.Windows.Forms.Label
    Friend WithEvents tbxDownload As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Friend components As System.ComponentModel.IContainer

    Friend WithEvents pbxGalvaVik As System.Windows.Forms.PictureBox
    Friend WithEvents btnNewApplication As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents btnViewTrainingVideo As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents lblEdition As System.Windows.Forms.Label
    Friend WithEvents pnlHowDoI As System.Windows.Forms.Panel
    Friend WithEvents pnlRecentApps As System.Windows.Forms.Panel

    Friend WithEvents lblRecent1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRecent2 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRecent3 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRecent4 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRecent5 As System.Windows.Forms.LinkLabel

    Friend WithEvents lblEnterpriseDays As System.Windows.Forms.Label
    Friend WithEvents rbtnTryEnterprise As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnTryProfessional As System.Windows.Forms.RadioButton
    Friend WithEvents pbxHelpEditions As System.Windows.Forms.PictureBox

    Friend WithEvents pnlContents As System.Windows.Forms.Panel
    Friend WithEvents pnlDownload As System.Windows.Forms.Panel
    Friend WithEvents lnkDownloadSampleApps As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkDownloadHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents btnSupport As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents pnlBrowser As System.Windows.Forms.Panel
    Friend WithEvents rbtnTryFree As System.Windows.Forms.RadioButton

    Friend WithEvents lnkMore As System.Windows.Forms.LinkLabel

End Class
End Namespace
