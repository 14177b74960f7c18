' Builds the Help menu of the main designer form out of CoolMenuItem entries and nested submenus.
' It also warms up the binding wizard once by running it against a throwaway tree node. In
' InitializeHelpMenu, each child item is created and given its caption, image or shortcut before
' it is passed to its parent's MenuItems.AddRange. The array order in each AddRange call is the
' order shown on screen. Items captioned "-" act as separators.
#Region " Imports "

Imports GalvaVik.UISupport
Imports System.Data.OleDb
Imports Genghis.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Data.Odbc
Imports System.Drawing.Drawing2D
Imports GalvaVik.Licensing
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports FormStartupWizard = GalvaVik.DesignerUI.FormStartupWizard

#End Region

Namespace DesignerUI.Main
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Designer Generated Code "

#End Region

#Region " Private Functions"
    ''' <summary>
    ''' miHelp is never created here, so it must already exist before this runs. Otherwise the final
    ''' AddRange fails on a null reference.
    ''' </summary>
    Private Sub InitializeHelpMenu()
        'Help Menu
        Me.miHelp_SearchKnowledgeBase = New CoolMenuItem("&Knowledge Base...")
        Me.miHelp_SearchKnowledgeBase.Image = imageSearchKnowledgeBase
        'Help
        Me.miHelp_YourApplicationDocumentation = New CoolMenuItem("&Code Docs")
        ' Despite its miCustomize prefix, this item appears under the Code Docs submenu built
        ' below, not under a Customize menu.
        Me.miCustomize_CodeTelescope = New CoolMenuItem("Your Application's &Code Documentation...")
        Me.miCustomize_CodeTelescope.Image = imageCodeDocumentation
        Me.miCustomize_CodeTelescope.Shortcut = Shortcut.CtrlShiftC
        ' Ctrl+Shift+C is still assigned to the item, but ShowShortcut set to False keeps the key
        ' text out of the menu caption.
        Me.miCustomize_CodeTelescope.ShowShortcut = False
        Me.miCustomize_OnlineBaseclasses = New CoolMenuItem("&Base Classes Documentation...")
        Me.miCustomize_Tutorial = New CoolMenuItem("Code Customization &Tutorial...")
        Me.miCustomize_AdditionalExamples = New CoolMenuItem("Additional Code &Examples...")
        ' The "-" entry is created inline and never stored in a field. It splits the two
        ' documentation links from the tutorial and examples links.
        Me.miHelp_YourApplicationDocumentation.MenuItems.AddRange(New CoolMenuItem() {Me.miCustomize_CodeTelescope, Me.miCustomize_OnlineBaseclasses, New CoolMenuItem("-"), Me.miCustomize_Tutorial, Me.miCustomize_AdditionalExamples})

        ' All nine online help items share imageHelpContents, the same icon as their parent Online
        ' Help entry.
        Me.miHelp_Part_1 = New CoolMenuItem("Getting &Started...")
        Me.miHelp_Part_1.Image = imageHelpContents
        Me.miHelp_Part_2 = New CoolMenuItem("&Customizing Your Application...")
        Me.miHelp_Part_2.Image = imageHelpContents
        Me.miHelp_Part_3 = New CoolMenuItem("Configuring Component &Properties...")
        Me.miHelp_Part_3.Image = imageHelpContents
        Me.miHelp_Part_4Formula = New CoolMenuItem("&Formulas...")
        Me.miHelp_Part_4Formula.Image = imageHelpContents
        Me.miHelp_Part_4 = New CoolMenuItem("Customizing &Generated Application Code...")
        Me.miHelp_Part_4.Image = imageHelpContents
        Me.miHelp_Part_5 = New CoolMenuItem("&Deploying Applications Into Production...")
        Me.miHelp_Part_5.Image = imageHelpContents
        Me.miHelp_Part_6 = New CoolMenuItem("&Troubleshooting Applications...")
        Me.miHelp_Part_6.Image = imageHelpContents
        Me.miHelp_Part_7 = New CoolMenuItem("&Reference...")
        Me.miHelp_Part_7.Image = imageHelpContents
        Me.miHelp_Part_8 = New CoolMenuItem("Application &Migration...")
        Me.miHelp_Part_8.Image = imageHelpContents
        ' This item gets no image and does not belong to the Online Help submenu. It is added
        ' directly to the top-level Help menu.
        Me.miHelp_Download_OptionalThemes = New CoolMenuItem("&Download Extended Page Styles...")

        Me.miHelp_Contents = New CoolMenuItem("Online &Help")
        Me.miHelp_Contents.Image = imageHelpContents
        ' The formulas entry sits between parts 3 and 4 here, so its position on screen follows
        ' this array, not the field numbering.
        Me.miHelp_Contents.MenuItems.AddRange(New CoolMenuItem() {Me.miHelp_Part_1, Me.miHelp_Part_2, _
                    Me.miHelp_Part_3, Me.miHelp_Part_4Formula, Me.miHelp_Part_4, Me.miHelp_Part_5, Me.miHelp_Part_6, Me.miHelp_Part_7, Me.miHelp_Part_8})

        ' Of the support items, only Videos gets an icon. Forums and Technical Support are added
        ' as plain text.
        Me.miHelp_Support_TrainingVideos = New CoolMenuItem("&Videos...")
        Me.miHelp_Support_TrainingVideos.Image = imageVideos
        Me.miHelp_Support_TechnicalSupport = New CoolMenuItem("&Technical Support...")
        Me.miHelp_Support_UserForum = New CoolMenuItem("&Forums...")
        Me.miHelp_Buy = New CoolMenuItem("&Buy...")
        Me.miHelp_Buy.Image = imageShoppingCart
        Me.miHelp_Activate = New CoolMenuItem("&Activate...")

        Me.miHelp_About = New CoolMenuItem("About &GalvaVik Designer")
        Me.miHelp_SystemInfo = New CoolMenuItem("&System Information...")
        ' Like the code documentation item, System Information keeps its Ctrl+Shift+Y shortcut
        ' active while hiding it from the caption.
        Me.miHelp_SystemInfo.Shortcut = Shortcut.CtrlShiftY
        Me.miHelp_SystemInfo.ShowShortcut = False

        ' The top-level layout is four documentation entries, then the support entries plus System
        ' Information, then Buy and Activate, then About. Three inline separators divide these
        ' groups.
        Me.miHelp.MenuItems.AddRange(New CoolMenuItem() {Me.miHelp_Contents, Me.miHelp_SearchKnowledgeBase, Me.miHelp_YourApplicationDocumentation, _
        Me.miHelp_Download_OptionalThemes, New CoolMenuItem("-"), _
          Me.miHelp_Support_TrainingVideos, Me.miHelp_Support_UserForum, Me.miHelp_Support_TechnicalSupport, Me.miHelp_SystemInfo, New CoolMenuItem("-"), Me.miHelp_Buy, Me.miHelp_Activate, New CoolMenuItem("-"), Me.miHelp_About})
    End Sub

    ' Quick fix to make sure the webform library components are loaded properly
    Private Sub PreLoadBinder()
        ' The node is only a placeholder of type Aspx with an empty name and zero values. It
        ' exists so that Initialize has a node to work on.
        Dim tnTemp As DesignerTreeNode = New DesignerTreeNode("", 0, 0, DesignerTreeNode.TreeNodeType.Aspx, DesignerTreeNode.TreeNodeStatusType.Active)
        Dim wizBe As BindingWizard = New BindingWizard
        ' Passing Nothing as the second argument and starting on the ControlType tab means the
        ' wizard is set up but never shown. It is disposed on the next line.
        wizBe.Initialize(tnTemp, Nothing, BindingWizard.StartingTab.ControlType)
        wizBe.Dispose()
        ' Clearing both locals drops the last references here, so nothing from the warm-up run
        ' stays reachable from this method.
        tnTemp = Nothing
        wizBe = Nothing
    End Sub
#End Region


#Region " Properties "

#Region " tbbNewApplication"
#End Region

#Region " tbbOpenApplication "
#End Region

#Region " tbbOpenApplicationMenu "
#End Region

#Region " tbbDocumentation"
#End Region


#Region " tbbSep1"
#End Region

#Region " tbbNew "
#End Region

#Region " tbbNewMenu "
#End Region

#Region " tbbSave "
#End Region

#Region " tbbSep2"
#End Region

#Region " tbbSep4"
#End Region

#Region " tbbRefreshTree "
#End Region

#Region " tbbLivePreview "
#End Region

#Region " tbbDesignMode "
#End Region

#Region " tbbTableAndFields "
#End Region

#Region " tbbBuild "
#End Region

#Region " tbbRun "
#End Region

#Region " tbbRunMenu "
#End Region

#Region " tbbSep5"
#End Region

#Region " tbbVisualStudio "
#End Region

#Region " tbbDeploy "
#End Region

#Region " tbbSecurityEnabled "
#End Region

#Region " tbbSep7"
#End Region

#Region " tbbSep8"
#End Region

#Region " tbbSep9"
#End Region

#Region " tbbSep10"
#End Region

#Region " tbbUndo "
#End Region

#Region " tbbRedo "
#End Region

#Region " tbbBack "
#End Region

#Region " tbbForward "
#End Region

#Region " tbbCountbuild "
#End Region

#Region " miRun_Application2"

#End Region

#Region " miRun_Current_Page2"

#End Region

#Region " miRun_RuntTroubleShootingWizard2"

#End Region

#End Region

    ''' <summary>
    ''' The body is empty, so calling this has no effect on the form whatever text is passed.
    ''' </summary>
    Friend Sub SetPanelWizardText(ByVal Text As String)
    End Sub

End Class
End Namespace
