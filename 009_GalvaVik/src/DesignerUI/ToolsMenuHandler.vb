' Actions behind the Tools menu. Most of them first call FileMenuHandler.Save and stop when it
' returns False, then open a modal dialog or wizard. The application wizard actions call
' MainForm.StartAppWizard in edit mode at a named step. The conversion actions choose by the
' current application type. BindPage is the only one returning a result: True only when the
' binding wizard closes with OK.
Imports GalvaVik.Designer

Namespace DesignerUI

Friend Class ToolsMenuHandler


    ''' <summary>
    ''' Order matters here. The file save, the page property save and StoreStateToFiles all run
    ''' before the wizard opens. If storing state fails, the wizard is disposed, the cursor is
    ''' restored and False is returned without opening the wizard.
    ''' </summary>
    Friend Shared Function BindPage() As Boolean

        ' if page is not saved, we need to save it first

        Dim result As Boolean = False

        If Not FileMenuHandler.Save() Then
            Return False
        End If

        If WorkAreaManager.PagePropPage IsNot Nothing Then
            WorkAreaManager.PagePropPage.Save(True)
        End If


        ' Bind Page
        Dim MainFormOriginalCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        Dim MainForm As DesignerUI.Main.MainForm = DesignerUI.Main.MainForm.Instance
        Dim BindingWiz As New BindingWizard

        ' save current state
        If MainForm.Instance.CurrentStateManager.StoreStateToFiles(True, "") Then
            ' saved!
        Else
            ' abort
            BindingWiz.Dispose()
            Cursor.Current = MainFormOriginalCursor
            Return False
        End If

        Dim CDF As GalvaVik.Designer.Cdf.ComponentDefinition
        CDF = BindingWiz.ComponentBinding

        Dim DropFieldControlName As String = Nothing


        ' The drop field name comes from the design page's selected tree node only when the page
        ' and the selected node exist and live preview is off. Otherwise Nothing is passed to the
        ' wizard.
        If MainForm.Instance IsNot Nothing AndAlso _
            MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing AndAlso _
            MainForm.Instance.CurrentDesignAndPreviewPage.GetSelectedTreeNode() IsNot Nothing AndAlso _
            MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview = False Then
            ' this seems to be a way to get the name of the selected control on the page
            DropFieldControlName = MainForm.Instance.CurrentDesignAndPreviewPage.GetSelectedTreeNode().Text
        End If

        ' State has been saved

        BindingWiz.Open(MainForm.objTreeView.CurrentSelectedNode, DropFieldControlName, BindingWizard.BindingMode.Advanced, BindingWizard.StartingTab.ControlType, False)
        ' The change event targets the CBF file of the node selected in the main tree view and is
        ' raised only when the wizard returns OK. On both outcomes the wizard is then disposed and
        ' the original cursor restored.
        Dim osse As New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.PageBindings, _
                                                         EntityChangeEventArgs.EntityAction.Changed, _
                                                               CType(MainForm.objTreeView.CurrentSelectedNode, DesignerTreeNode).CBFFile, False)
        If BindingWiz.DialogResult = Windows.Forms.DialogResult.OK Then
            result = True
            If MainForm IsNot Nothing Then
                MainForm.MainEntityChangeHandler.RaiseEntityChangeEvent(MainForm, osse)
            End If

        End If

        BindingWiz.Dispose()
        Cursor.Current = MainFormOriginalCursor

        Return result
    End Function


    ''' <summary>
    ''' NeedRebuild is reset before the dialog so only changes made during it count, and isInWizard
    ''' is True only while the dialog is shown. A rebuild runs only when the wizard set NeedRebuild,
    ''' and the flag is reset again afterwards.
    ''' </summary>
    Friend Shared Sub RoleBasedSecurity()
        ' RBS or security - save first
        If Not FileMenuHandler.Save() Then
            Return
        End If
        SecurityWizard.NeedRebuild = False
        Dim SWTD As New SecurityWizardTypeDialog
        SecurityWizard.isInWizard = True

        SWTD.ShowDialog()

        SecurityWizard.isInWizard = False

        ''User may not have completed the security wizard SW normally or Select None, then we need not rebuild as nothing changed 
        ''Meta files are modified after the users proceed exiting so we can wait to rebuild the application until this point
        If SecurityWizard.NeedRebuild Then
            BuildMenuHandler.BuildApplication(False, True, False, False, Nothing, False, Nothing, Nothing, Nothing, False, True, False)
        End If

        SecurityWizard.NeedRebuild = False
    End Sub

    Friend Shared Sub EmailServerSetup()
        ' email  server  setup save first
        If Not FileMenuHandler.Save() Then
            Return
        End If

        Dim EmailDialog As New Global.GalvaVik.Designer.EmailServerSetup()
        EmailDialog.ShowDialog()

    End Sub

    Friend Shared Sub BatchMeisterWizard()
        ' BatchMeister save first
        If Not FileMenuHandler.Save() Then
            Return
        End If

        Dim BatchDialog As New IXVIVAN.BatchMeisterDialog()
        BatchDialog.ShowDialog()
    End Sub

    Friend Shared Sub ConfigureStartPage()
        'Start page config save first
        If Not FileMenuHandler.Save() Then
            Return
        End If

        Dim StartPageConfigDlg As ConfigureStartPageDialog = New ConfigureStartPageDialog
        StartPageConfigDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Every branch only shows a message; no conversion runs from here.
    ''' </summary>
    Friend Shared Sub ConvertToWS()
        Select Case AppInfoSettings.Current.GetAppType
            Case SharedUtils.ApplicationProjectType.WebSite
                MessageBox.Show("Not available.")
            Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet
                MessageBox.Show("Not yet implemented.")
            Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                MessageBox.Show("Not available.")
            Case Else
                MessageBox.Show("Not available.")
        End Select
    End Sub

    ''' <summary>
    ''' Only a WebSite application is converted; every other type just gets a message.
    ''' </summary>
    Friend Shared Sub ConvertToWAP()
        Select Case AppInfoSettings.Current.GetAppType
            Case SharedUtils.ApplicationProjectType.WebSite
                Try
                    ConvertApplications.ConvertWStoWAP()
                Catch ex As Exception
                    ' Only the known conversion error is shown. The stored text is then cleared so
                    ' a later failure is not matched against it. Any other exception is shown too.
                    If ex.Message.Equals(ConvertApplications.WebSiteConversionErrorMsg) Then
                        MessageBox.Show(ex.Message, "Web site conversion failed")
                        ConvertApplications.WebSiteConversionErrorMsg = ""
                    Else
                        MessageBox.Show(ex.Message, "Web site conversion failed")
                    End If

                End Try
            Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet
                MessageBox.Show("Not available.")
            Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                MessageBox.Show("Not yet implemented.")
            Case Else
                MessageBox.Show("Not available.")
        End Select
    End Sub

    ''' <summary>
    ''' A WebSite application is converted with its errors shown in a message box. A
    ''' WebApplicationForDotNet is converted by ConvertWAPToWAPSP. Other types only get a message.
    ''' </summary>
    Friend Shared Sub ConvertToWAPSP()
        Select Case AppInfoSettings.Current.GetAppType
            Case SharedUtils.ApplicationProjectType.WebSite
                Try
                    ConvertApplications.ConvertWSToWAPSP()
                Catch ex As Exception
                    If ex.Message.Equals(ConvertApplications.WebSiteConversionErrorMsg) Then
                        MessageBox.Show(ex.Message, "Web site conversion failed")
                        ConvertApplications.WebSiteConversionErrorMsg = ""
                    Else
                        MessageBox.Show(ex.Message, "Web site conversion failed")
                    End If

                End Try
            Case SharedUtils.ApplicationProjectType.WebApplicationForDotNet
                ConvertApplications.ConvertWAPToWAPSP()
            Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                MessageBox.Show("Not available.")
            Case Else
                MessageBox.Show("Not available.")
        End Select
    End Sub


    ''' <summary>
    ''' A non-empty application name opens the wizard to edit the current application. A Nothing or
    ''' empty name opens it to create a new one.
    ''' </summary>
    Friend Shared Sub ApplicationWizard()

        Dim AppName As String = ApplicationFunctions.GetApplicationName()

        If Not IsNothing(AppName) AndAlso AppName.Length > 0 Then

            DesignerUI.Main.MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction)
        Else
            DesignerUI.Main.MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.NewApplication)
        End If

    End Sub

    ''' <summary>
    ''' Opens the application wizard in edit mode at "Step6". DatabaseSever, Tables and PageStyle
    ''' below do the same at "Step2", "Step3" and "Step1".
    ''' </summary>
    Friend Shared Sub ApplicationInformation()
        DesignerUI.Main.MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction, "Step6", False)
    End Sub


    Friend Shared Sub DatabaseSever()
        DesignerUI.Main.MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction, "Step2", False)
    End Sub

    Friend Shared Sub Tables()
        DesignerUI.Main.MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction, "Step3", False)
    End Sub
    Friend Shared Sub PageStyle()
        DesignerUI.Main.MainForm.Instance.StartAppWizard(False, AppWizard.EditMode.EditAppliction, "Step1", False)
    End Sub


End Class
End Namespace
