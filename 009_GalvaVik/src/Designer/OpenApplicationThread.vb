' Opens an application directory through the processing-thread base while the calling thread waits
' for it to finish. The result and the stored UI options are then passed to the main form's
' EndOpenApplication handler. Start turns off table-definition caching, creates the wait handle
' that Process signals in its Finally block, and invokes the end handler only after the wait
' returns. Process keeps its outcome in fields, so the seven constructor flags travel with it to
' the form.
Namespace Designer
    Class OpenApplicationThread
        Inherits BaseProcessingThread

        Friend Sub New(ByVal applicationDirectory As String, ByVal backupDirectory As String, ByVal enableMenus As Boolean, ByVal openApplicationTab As Boolean, ByVal clearAppWizard As Boolean, ByVal usedFolderSelectionDialog As Boolean, ByVal newApp As Boolean)
            MyBase.New()
            _ApplicationDirectory = applicationDirectory
            _BackupDirectory = backupDirectory
            _EnableMenus = enableMenus
            _OpenApplicationTab = openApplicationTab
            _ClearAppWizard = clearAppWizard
            _UsedFolderSelectionDialog = usedFolderSelectionDialog
            _NewApp = newApp
        End Sub

        Friend Overrides Sub Start()

            ' disable table def cache since we need to use 
            ' non-cached version to avoid additional load 
            ' on administrator machine
            CacheUtils.EnabledTableDefCaching = False

            ' wait for the thread to complete
            _Done = New Threading.AutoResetEvent(False)
            ' The handle must exist before the base starts Process, which calls Set on it; WaitOne
            ' returns only after Process has stored _Success and _ProcessingException, so those
            ' fields hold the final result when read below.
            MyBase.Start()
            _Done.WaitOne()
            _Done.Close()

            ' raise done event on UI thread.
            EndOpenApplication.Invoke()

        End Sub

        Protected Overrides Sub Process()
            ' The fields are reset at the start of each run; if OpenApplicationByDirectory returns
            ' False without throwing, _ProcessingException stays Nothing.
            _Success = True
            _ProcessingException = Nothing
            Try
                _Success = ApplicationFunctions.OpenApplicationByDirectory(_ApplicationDirectory, _BackupDirectory, False)
            Catch ex As Exception
                _Success = False
                _ProcessingException = ex
            Finally
                ' release wait 
                _Done.Set()
            End Try
        End Sub

        Public Delegate Sub EndOpenApplicationDelegate()
        ''' <summary>
        ''' Each read returns a new delegate to EndOpenApplicationSub; Start calls it on its own
        ''' thread, and the sub moves the work to the UI thread itself.
        ''' </summary>
        Friend ReadOnly Property EndOpenApplication() As EndOpenApplicationDelegate
            Get
                Return AddressOf EndOpenApplicationSub
            End Get
        End Property

        Private Sub EndOpenApplicationSub()
            ' Control.Invoke runs the form's handler on the UI thread and blocks until it returns;
            ' the arguments must follow the order of that delegate's parameters.
            DesignerUI.Main.MainForm.Instance.Invoke(DesignerUI.Main.MainForm.Instance.EndOpenApplication, _
                                        _Success, _
                                        _ProcessingException, _
                                        _EnableMenus, _
                                        _OpenApplicationTab, _
                                        _ClearAppWizard, _
                                        _UsedFolderSelectionDialog, _
                                        _NewApp)
        End Sub

        Private _ApplicationDirectory As String
        Private _BackupDirectory As String
        Private _EnableMenus As Boolean
        Private _OpenApplicationTab As Boolean
        Private _ClearAppWizard As Boolean
        Private _UsedFolderSelectionDialog As Boolean
        Private _NewApp As Boolean
        Private _Done As Threading.AutoResetEvent
        Private _ProcessingException As Exception
        Private _Success As Boolean

    End Class
End Namespace
