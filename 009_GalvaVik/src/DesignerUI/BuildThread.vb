' Drives an application build from a worker thread. It asks the main form to run
' ProcessBuildApplicationOnAppwizProp on the UI thread and waits on the event it passed along. In
' every case it then has the main form run ProcessingDone with the status dialog.
Imports GalvaVik.Designer

Namespace DesignerUI

#Region "BuildThread"

    Friend Class BuildThread
        Inherits BaseAppWizardThread
        Private _appwiz As AppWizard
        Private _buildDlg As GalvaVik.Designer.BuildStatusDialog

        Friend Sub New(ByVal appwiz As AppWizard, Optional ByVal buildDlg As GalvaVik.Designer.BuildStatusDialog = Nothing)
            _appwiz = appwiz
            _buildDlg = buildDlg
        End Sub

        Protected Overrides Sub Process()
            Dim res As Boolean = True

            Try
                ' The event starts unsignalled, so WaitOne below blocks this thread until the
                ' event passed in args(2) is set.
                Dim handle As New System.Threading.AutoResetEvent(False)

                Dim args(2) As Object
                args(0) = _buildDlg
                args(1) = _appwiz
                args(2) = handle
                GalvaVik.DesignerUI.Main.MainForm.Instance.Invoke( _
                    GalvaVik.DesignerUI.Main.MainForm.Instance.ProcessBuildApplicationOnAppwizProp, _
                    args)

                handle.WaitOne()
                handle.Close()

            Catch ex As Exception
                ' Errors from Invoke or the wait are traced rather than rethrown, and Finally
                ' still runs ProcessingDone.
                res = False
                System.Diagnostics.Trace.TraceError(ex.ToString())
            Finally
                Dim args1(0) As Object
                args1(0) = _buildDlg
                GalvaVik.DesignerUI.Main.MainForm.Instance.Invoke( _
                    GalvaVik.DesignerUI.Main.MainForm.Instance.ProcessingDone, args1)
            End Try
        End Sub
    End Class

#End Region
End Namespace
