' Builds the form's main menu bar in code. InitializeMainMenu creates the top-level items, calls
' one initializer per menu to fill them, and then installs the finished menu on the form.
' InitializeFileMenu fills the File menu with a New submenu, open, close, save, recent
' applications and exit entries, and gives some of them images and keyboard shortcuts. The menu
' items are form fields shared between these methods, so a parent item has to exist before an
' initializer adds children to it.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.IO
Imports FileNames = GalvaVik.FileNames
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles
Imports DragNDrop = GalvaVik.CSharpUtilities.DragAndDropUtilities
Imports GalvaVik.DBMD
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports GalvaVik.Logging
Imports Genghis.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.ComponentDefinitionModel
Imports CodeHelper = GalvaVik.CodeGen.CodeHelper
Imports Constants = GalvaVik.ComponentDefinitionModel.Constants
Imports Evaluator = GalvaVik.CodeGen.Evaluator
Imports GalvaVik.CodeGen
Imports Utilities = GalvaVik.Utilities
Imports System.Collections.Generic
Imports System.Management
Imports GalvaVik.Source

Namespace DesignerUI.Main

    Partial Friend Class MainForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' The top-level fields are assigned first, because the Initialize*Menu calls below add
        ''' their children to these same fields.
        ''' </summary>
        Private Sub InitializeMainMenu()
            Dim mainMenu = New CoolMainMenu()
            miFile = New CoolMenuItem("&File")
            miEdit = New CoolMenuItem("&Edit")
            miView = New CoolMenuItem("&View")
            miTools = New CoolMenuItem("&Tools")
            miDatabase = New CoolMenuItem("S&ynchronize Database Schema")
            miCustomize = New CoolMenuItem("&Customize")
            miBuild = New CoolMenuItem("&Build")
            miHelp = New CoolMenuItem("&Help")

            ' Only six of the eight items created above are placed on the bar; miDatabase and
            ' miCustomize are not added here.
            mainMenu.MenuItems.AddRange(New CoolMenuItem() { _
                miFile, _
                miEdit, _
                miView, _
                miTools, _
                miBuild, _
                miHelp _
            })

            InitializeFileMenu()
            InitializeEditMenu()
            InitializeViewMenu()
            InitializeToolsMenu()
            InitializeCustomizeMenu()
            InitializeDatabaseMenu()
            InitializeBuildMenu()
            InitializeHelpMenu()

            ' This call comes after InitializeFileMenu, so the Recent Applications item already
            ' exists when the handler runs.
            FileMenuHandler.UpdateRecentApplications()

            ' allocate an edit menu manager
            Me.editManager = New GalvaVik.CSharpUtilities.MenuManagers.EditMenuManager(Me.miEdit, CType(Me, System.Windows.Forms.Form))

            ' Set the Main Menu
            Me.Menu = mainMenu
        End Sub

        ''' <summary>
        ''' Builds the File menu bottom-up: each submenu and item is created before the AddRange
        ''' call that attaches it to its parent.
        ''' </summary>
        Private Sub InitializeFileMenu()
            ' Menu miFile_New

            ' Menu item miFile_New_Application
            miFile_New = New CoolMenuItem("&New")
            ' An ampersand in a caption marks the following letter as the access key, so
            ' "&Application..." is reached with A.
            Me.miFile_New_Application = New CoolMenuItem("&Application...")
            miFile_New_Application.Image = imageNewApplication
            miFile_New_Application.Shortcut = Shortcut.CtrlShiftN
            Me.miFile_New_Page = New CoolMenuItem("&Page")
            miFile_New_Page.Image = imageCreatePages
            Me.miFile_New_DatabaseConnection = New CoolMenuItem("&Database Server Connection...")
            ' The "-" entry splits the page and application items from the database connection
            ' item.
            miFile_New.MenuItems.AddRange(New CoolMenuItem() { _
                miFile_New_Application, _
                miFile_New_Page, _
                New CoolMenuItem("-"), _
                miFile_New_DatabaseConnection _
            })

            miFile_OpenApplication = New CoolMenuItem("&Open Application...")
            miFile_OpenApplication.Shortcut = Shortcut.CtrlO
            miFile_OpenApplication.Image = imageOpen

            miFile_CloseApplication = New CoolMenuItem("&Close Application")
            miFile_CloseApplication.Shortcut = Shortcut.CtrlW

            miFile_Save = New CoolMenuItem("&Save")
            miFile_Save.Image = imageSave
            miFile_Save.Shortcut = Shortcut.CtrlS
            miFile_RecentApplications = New CoolMenuItem("&Recent Applications")

            miFile_Exit = New CoolMenuItem("E&xit")

            ' The entries form four groups separated by "-" items: creating or opening, then
            ' closing or saving, then recent applications, then Exit.
            miFile.MenuItems.AddRange(New CoolMenuItem() { _
                miFile_New, _
                miFile_OpenApplication, _
                New CoolMenuItem("-"), _
                miFile_CloseApplication, _
                miFile_Save, _
                New CoolMenuItem("-"), _
                miFile_RecentApplications, _
                New CoolMenuItem("-"), _
                miFile_Exit _
            })
        End Sub

        ' End Menu miBuild

#Region "Menu About"

#End Region
    End Class
End Namespace
