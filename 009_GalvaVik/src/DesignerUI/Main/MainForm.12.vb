Imports System.Threading
Imports GalvaVik.Designer

Namespace DesignerUI.Main

Partial Friend Class MainForm

#Region " Delegates and event handlers "
    ' Each delegate has the form of the MainForm method it is bound to in the constructor; the
    ' properties in MainForm.2, .8, .11 and .Designer hand them to Invoke/BeginInvoke.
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

    Friend ReadOnly Property EndOpenApplication() As EndOpenApplicationDelegate
        Get
            Return _EndOpenApplication
        End Get
    End Property

End Class

End Namespace
