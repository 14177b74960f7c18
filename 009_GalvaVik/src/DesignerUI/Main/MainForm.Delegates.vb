Imports System.Threading
Imports GalvaVik.Designer

Namespace DesignerUI.Main

Partial Friend Class MainForm

#Region " Delegates and event handlers "
    ' Each delegate has the form of the MainForm method it is bound to in the constructor; the
    ' properties in MainForm.Members, .DockingAndStatus, .ExitAndAppWizard and .Designer hand them
    ' to Invoke/BeginInvoke.
    Friend Delegate Sub LockDesignerUIDelegate()
    Friend Delegate Sub UnLockDesignerUIDelegate()
    Friend Delegate Sub RefreshTreeDelegate()
    Friend Delegate Sub RunApplicationDelegate()
    Friend Delegate Sub SubscriptionRenewalDelegate()
    Friend Delegate Sub RunCurrentPageDelegate()
    Friend Delegate Sub BuildApplicationDelegate(ByRef done As AutoResetEvent, ByRef owner As Form, ByRef buildDlg As Designer.BuildStatusDialog)
    Friend Delegate Sub AddStatusMessageDelegate(ByVal args As StatusMessageEventArgs())
    Friend Delegate Sub StatusMessageShowHandler(ByVal e() As StatusMessageEventArgs)
    Friend Delegate Sub ProcessingDoneDelegate(ByVal buildDlg As BuildStatusDialog)
    Friend Delegate Sub ClearAppWizardDelegate()
    Friend Delegate Sub ObjectRefreshDelegate(ByVal changed As Boolean, ByVal renamed As Boolean, ByVal deleted As Boolean, ByRef done As AutoResetEvent)
    Friend Delegate Sub ProcessBuildApplicationOnAppwizDelegate(ByRef buildDlg As BuildStatusDialog, ByVal appwiz As AppWizard, ByVal wait As AutoResetEvent)
    Friend Delegate Sub CloseStatusDialogDelegate()
    Friend Delegate Sub RaiseBuildCompleteEventDelegate(ByVal sender As Object, ByVal args As BuildCompleteEventArgs)
    Friend Delegate Sub RaiseBuildStartEventDelegate()
    Friend Delegate Sub EndOpenApplicationDelegate(ByVal success As Boolean, ByVal openApplicationEx As System.Exception, ByVal enableMenus As Boolean, ByVal openApplicationTab As Boolean, ByVal clearAppWizard As Boolean, ByVal usedFolderSelectionDialog As Boolean, ByVal newApp As Boolean)

    Friend Delegate Sub CloseStatusDialogEventHandler()
    Friend Delegate Sub BuildCompleteEventHandler(ByVal sender As Object, ByVal args As BuildCompleteEventArgs)
    Friend Delegate Sub BuildStartEventHandler()
    Friend Delegate Sub CBFHasChangedEventHandler()
#End Region

    ' Which of the Save and Delete commands EnableOrDisableButtons turns on.
    Friend Structure ToolbarEnableState
        Friend Save As Boolean
        Friend Delete As Boolean
    End Structure

    ' The page views of the View menu; MWRefreshState restores the view the settings hold.
    Friend Enum ViewMenuStateEnum
        DesignModeState = 1
        TablesAndFieldsState = 2
        LivePreviewState = 3
        MWRefreshState = 4
    End Enum

    ''' <summary>
    ''' Checks the View menu item of the given view, and only that one of the three, and has the
    ''' toolbar buttons mirror the menu.
    ''' </summary>
    Friend Sub SetTabAndViewMenuState(ByVal state As ViewMenuStateEnum)
        If state = ViewMenuStateEnum.MWRefreshState Then
            If DesignerSettings.Current.ViewTablesAndFields Then
                state = ViewMenuStateEnum.TablesAndFieldsState
            ElseIf DesignerSettings.Current.ViewLivePreview Then
                state = ViewMenuStateEnum.LivePreviewState
            Else
                state = ViewMenuStateEnum.DesignModeState
            End If
        End If
        miView_DesignMode.Checked = (state = ViewMenuStateEnum.DesignModeState)
        miView_TablesAndFields.Checked = (state = ViewMenuStateEnum.TablesAndFieldsState)
        miView_LivePreview.Checked = (state = ViewMenuStateEnum.LivePreviewState)
        tbbDesignMode.Checked = tbbDesignMode.Enabled And miView_DesignMode.Checked
        tbbTableAndFields.Checked = tbbTableAndFields.Enabled And miView_TablesAndFields.Checked
        tbbLivePreview.Checked = tbbLivePreview.Enabled And miView_LivePreview.Checked
    End Sub

    ' Size and location of the property dialog and of the floating code tabs, kept while the
    ' designer runs, as for the other dialogs (PageBuilderTableWizardSize...).
    Private _propertyDialogTableWizardSize As Size
    Private _propertyDialogWizardLocation As Point
    Private _codeTabsFloatTableWizardSize As Size
    Private _codeTabsFloatWizardLocation As Point

    Friend Property PropertyDialogTableWizardSize() As Size
        Get
            Return _propertyDialogTableWizardSize
        End Get
        Set(ByVal Value As Size)
            _propertyDialogTableWizardSize = Value
        End Set
    End Property

    Friend Property PropertyDialogWizardLocation() As Point
        Get
            Return _propertyDialogWizardLocation
        End Get
        Set(ByVal Value As Point)
            _propertyDialogWizardLocation = Value
        End Set
    End Property

    Friend Property CodeTabsFloatTableWizardSize() As Size
        Get
            Return _codeTabsFloatTableWizardSize
        End Get
        Set(ByVal Value As Size)
            _codeTabsFloatTableWizardSize = Value
        End Set
    End Property

    Friend Property CodeTabsFloatWizardLocation() As Point
        Get
            Return _codeTabsFloatWizardLocation
        End Get
        Set(ByVal Value As Point)
            _codeTabsFloatWizardLocation = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the given HTML as the browser's document.
    ''' </summary>
    Friend Shared Sub WriteToIEDoc(ByVal browser As AxSHDocVw.AxWebBrowser, ByVal html As String)
        browser.DocumentText = html
    End Sub

    ''' <summary>
    ''' Drops the script that prints a documentation page as soon as it is loaded.
    ''' </summary>
    Friend Shared Function RemovePrintScript(ByVal html As String) As String
        Return html.Replace("jQuery(document).ready(function() { window.print(); });", "")
    End Function

    ''' <summary>
    ''' Empties the output area.
    ''' </summary>
    Friend Sub ClearMessage()
        CType(objOutputArea, System.Windows.Forms.TextBoxBase).Clear()
    End Sub

    ''' <summary>
    ''' The Code Customization Wizard needs the definition file of the node selected in the tree.
    ''' </summary>
    Friend Sub EnableOrDisableCustomizationWizardButton()
        Dim node As DesignerTreeNode = TryCast(objTreeView.CurrentSelectedNode, DesignerTreeNode)
        miCustomize_CodeCustomizationWizard.Enabled = node IsNot Nothing AndAlso System.IO.File.Exists(node.CBFFile)
    End Sub

    Friend ReadOnly Property EndOpenApplication() As EndOpenApplicationDelegate
        Get
            Return _EndOpenApplication
        End Get
    End Property

End Class

End Namespace
