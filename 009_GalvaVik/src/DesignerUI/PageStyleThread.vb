' Runs the page-style step of the application wizard by hooking the predefined page manager's
' status reports into a local error list. ReportStatusCallBack keeps only internal-error and
' warning messages. Start clears that list and checks it, and any collected messages, plus an
' exception's message if one is thrown, are shown in an "Application Wizard" error dialog. The
' constructor stores the wizard and the theme-change delegate for later use.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
    Friend Class PageStyleThread

        Private _AppWizard As AppWizard
        Private _ProcessThemeChangeSub As PageStyleStep.ProcessThemeChangeDelegate
        ''' <summary>
        ''' Shared by Start and ReportStatusCallBack. The 100 is only an initial capacity, and the
        ''' list grows past it.
        ''' </summary>
        Private errors As New ArrayList(100) 'list errors to be show at the end of this thread.

        Friend Sub New(ByVal appWizard As AppWizard, ByVal processCodeChangeSub As PageStyleStep.ProcessThemeChangeDelegate)
            _AppWizard = appWizard
            _ProcessThemeChangeSub = processCodeChangeSub
        End Sub
        Friend Sub Start()
            Dim bSuccess As Boolean = True
            ' Cleared on each Start so messages from an earlier run are not shown again.
            errors.Clear()
            Try
                Dim predefinedMgr As PredefinedPageManger = _AppWizard.PredefinedMgr
                ' From here on, the manager's status messages go to ReportStatusCallBack and can
                ' fill the errors list.
                predefinedMgr.ReportStatusProc = New GalvaVik.Designer.SchemaManagement.StatusMessage.ReportStatusCallBack(AddressOf Me.ReportStatusCallBack)
                If errors.Count > 0 Then
                    ' If there were any build errors show them and bail out.
                    WizardUtils.ShowErrors(_AppWizard.Parent, "Application Wizard", errors)
                    bSuccess = False
                    Exit Sub
                End If

            Catch ex As Exception
                ' The exception message is appended after any messages already collected, so the
                ' dialog shows both.
                errors.Add(ex.Message)
                WizardUtils.ShowErrors(_AppWizard.Parent, "Application Wizard", errors)
                bSuccess = False

                Exit Sub
            End Try

        End Sub
        ''' <summary>
        ''' Ignores Nothing and every message type except InternalError and Warning.
        ''' </summary>
        Private Sub ReportStatusCallBack(ByVal message As GalvaVik.Designer.SchemaManagement.StatusMessage)
            If Not message Is Nothing AndAlso _
                (message.Type = GalvaVik.Designer.SchemaManagement.StatusMessage.MessageType.InternalError _
                OrElse message.Type = GalvaVik.Designer.SchemaManagement.StatusMessage.MessageType.Warning) Then
                errors.Add(message.Message)
            End If

        End Sub

    End Class
End Namespace
