' Drives the live-preview browser through each page load and shows a progress bar while a page
' compiles and refreshes. BeforeNavigate resets the per-navigation flags, resizes the view, makes
' sure a temporary ASPX copy exists and arms the restore-preview timer. AfterNavigate reapplies
' zoom and selects the designer tree node that matches the page the browser moved to.
' DocumentCompleted reads the loaded HTML to decide whether the page is good, cancelled or an
' error page, may refresh once on its own, and settles visibility and the progress bar. The timer
' tick and the progress handlers coordinate through shared flags such as _firstTimerTickDone,
' _documentCompleteTimer, _timerCount and isInKiller.
Imports System.IO
Imports System.Web
Imports System.Management

Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Utils.MiscUtils

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Logging
Imports GalvaVik.DesignerUI.Main
Imports EO.WebBrowser

Namespace DesignerUI

    Partial Friend Class DesignAndPreviewPage
        Inherits System.Windows.Forms.UserControl


        'Changed Aug 28, 2008

        'Changed for Mobile Page changes



#Region "Event Handlers"

#Region "Page Load"
#End Region 'Page Load


#Region "WebBrowser Events"


        ''' <summary>
        ''' Runs when the browser finishes loading a page. It sorts the HTML into a good page, a
        ''' cancelled navigation or an error page, allows at most one automatic refresh for known
        ''' compile glitches, then hides the progress bar and decides whether the browser is shown
        ''' now or by the restore timer.
        ''' </summary>
        Friend Sub AxWebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VBrowser.DocumentCompleted

            ' Completions that arrive while no application is open are ignored, because everything
            ' below reads application settings and tree state.
            If Not ApplicationFunctions.IsApplicationOpen() Then
                Return
            End If

            'Aug 28, 2008
            If Not _docCompleteProcessingRequired AndAlso Not areWeAtDestinationURL() Then
                'DO NOTHING!
                Return
            End If
            ' Past the destination gate above, this re-enables the preview-page context commands
            ' that ProgressBarPopulator disables when a non-build refresh starts.
            ContextManager.EnableDisableForPreviewPage(True)

            Dim absPath As String = VBrowser.GetAbsolutePath()


            _firstTime = False

            ' lastPageHadError is set again below only when an error page forces the small layout.
            lastPageHadError = False


            ' The timer armed in BeforeNavigate is discarded here; a new one is created near the
            ' end only for the deferred large mobile layout case.
            If Not _restorePreviewImageTimer Is Nothing Then
                _restorePreviewImageTimer.Stop()
                _restorePreviewImageTimer.Dispose()
                _restorePreviewImageTimer = Nothing
            End If

            UpdateSize(False)
            PreviewPanel.Visible = True
            lastDeviceSize = GetDeviceSize()
            ' The mobile frame image is visible only for the small device size, and only while the
            ' browser sits inside PreviewPanel.
            Me.MobilePreviewImage.Visible = (GetDeviceSize() = DeviceSizeEnum.Small) AndAlso PreviewPanel.Contains(Me.VBrowser)

            ' In trial mode each completed page other than the nopage.html placeholder or "blank"
            ' is tracked and decrements TrackingLimit. Once the limit is zero or less, the cancel
            ' and error paths below end tracking.
            If Tools.LicenseManager.IsTrial(Nothing) Then
                ' Both paths are converted to forward slashes and trimmed, and the comparison
                ' ignores case, so "Main\bin\nopage.html" matches "main/bin/NOPAGE.html".
                Dim nopageUrl As String = SharedUtils.GetCombinedPath("Main", "bin", "nopage.html").Replace("\", "/").Trim()
                Dim currentPageUrl As String = absPath.Replace("\", "/").Trim()
                If String.Equals(nopageUrl, currentPageUrl, StringComparison.InvariantCultureIgnoreCase) Then
                    Return
                ElseIf String.Equals(currentPageUrl, "blank", StringComparison.InvariantCultureIgnoreCase) Then
                    Return
                End If
                Tracking.SaveTrack("LivePreview", "Completed", absPath)
                DesignerSettings.Current.FirstApplication = True
                TrackingLimit -= 1
            End If

            Try

                _lastNavigatingURL = VBrowser.GetAbsoluteUrl()

                Dim strHtml As String = VBrowser.AxWebBrowser2.WebView.GetHtml()

                Dim index As Integer
                Dim errorImageIndex As Integer
                Dim errorImageIndexMobile As Integer

                Dim HTMLLength = strHtml.Length
                ' A page counts as good only when it has a closing body tag and both the
                ' BatwingImage and BatwingMobileImage markers. A -1 from any of the three searches
                ' falls through to the error screening.
                index = strHtml.IndexOf("</body", StringComparison.InvariantCultureIgnoreCase)
                errorImageIndex = strHtml.IndexOf(BatwingImage, StringComparison.InvariantCultureIgnoreCase)
                errorImageIndexMobile = strHtml.IndexOf(BatwingMobileImage, StringComparison.InvariantCultureIgnoreCase)

                ' _skipFocus is a one-shot flag that is cleared on the first completion after it
                ' was set.
                If _skipFocus Then
                    _skipFocus = False

                End If
                If Not index < 0 AndAlso Not errorImageIndex < 0 AndAlso Not errorImageIndexMobile < 0 Then
                    ' Everything passed, got a good page.

                    Tracking.EndTracking()
                    _refreshingPreviewAfterError = False
                    Return
                End If
                ' From here on the index variables are reused for other markers. A cancel message
                ' is tracked as a user cancel and returns before any error handling.
                errorImageIndex = strHtml.IndexOf(NavigationCancelMsg, StringComparison.InvariantCultureIgnoreCase)
                If Not errorImageIndex < 0 Then
                    Tracking.SaveTrack("LivePreview", TrackItem.UserAction.Cancel, strHtml)
                    If TrackingLimit <= 0 Then
                        Tracking.EndTracking()
                    End If
                    _refreshingPreviewAfterError = False
                    Return
                End If
                ' errorImageIndex now holds the position of the compiler-error heading, and it is
                ' still read by the ErrorInAni test further down.
                errorImageIndex = strHtml.IndexOf("Compiler Error Message:", StringComparison.InvariantCultureIgnoreCase)
                Dim errorImageIndexRunTime As Integer = strHtml.IndexOf(">Server Error in '/", StringComparison.InvariantCultureIgnoreCase)

                ' Screen for 500 page errors
                errorImageIndexMobile = strHtml.IndexOf("Internal Server Error")
                ' Any of the compiler, runtime or 500 markers makes this an error page. When
                ' lastDeviceSize is 0, the layout is forced to Small at zoom 1.0 and the error is
                ' remembered in lastPageHadError.
                If Not errorImageIndex < 0 OrElse Not errorImageIndexRunTime < 0 OrElse Not errorImageIndexMobile < 0 Then

                    ' Catch error, reset the zoom level.
                    If lastDeviceSize = 0 Then
                        ForceSize(DeviceSizeEnum.Small, False)
                        VBrowser.AxWebBrowser2.WebView.Zoom = 1.0
                        lastPageHadError = True
                    End If
                End If
                ' Zoom is restored whether or not an error was found.
                RestoreZoomLevel(False)

                If lastDeviceSize = DeviceSizeEnum.Small AndAlso areWeAtDestinationURL() Then
                    Try


                    Catch ex As Exception

                    End Try

                End If


                ' This is the now shared section of error screening for compiler  errors and runtime errors
                Dim compError As String = ""

                ' Picks the compiler error code for the application's language, which is then
                ' searched for in the page text.
                Select Case ApplicationFunctions.GetApplicationCodeLanguage()
                    Case CodeLanguage.CSharp
                        compError = "CS0433:"
                    Case CodeLanguage.VB
                        compError = "BC30560:"
                End Select
                index = strHtml.IndexOf(compError, StringComparison.InvariantCultureIgnoreCase)

                errorImageIndexMobile = strHtml.IndexOf("System.Collections.Generic.Dictionary`2.Insert(TKey key, TValue value, Boolean add)", StringComparison.InvariantCultureIgnoreCase)
                Dim ErrorInAni As Boolean = False
                ' ErrorInAni is true when the compiler heading and the language-specific code both
                ' appear, or when the Dictionary.Insert stack frame appears on its own.
                If (Not errorImageIndex < 0) AndAlso (Not index < 0) Then
                    ErrorInAni = True
                End If
                If Not errorImageIndexMobile < 0 Then
                    ErrorInAni = True
                End If
                If ErrorInAni Then

                    Dim msg As String = "You may have received a compilation error.  Occasionally, a compilation error is displayed"
                    msg &= " if Live Preview gets refreshed before the application has completed compiling. "
                    msg &= " Press OK to refresh Live Preview.  If you continue to get errors, you can refresh"
                    msg &= " Live Preview manually or run the application in a browser."

                    ' The dialog is modal, so the refresh below starts only after the user presses
                    ' OK.
                    MessageBox.Show(msg, "Refresh required", MessageBoxButtons.OK)

                    ' For live preview, if an error is detected, then instead of showing the error message,
                    ' refresh the preview if the error is an editable control not allowed or a compiler refresh
                    ' error.
                    If Not _refreshingPreviewAfterError Then
                        ' Limits automatic recovery to one try. The first detection sets the flag
                        ' and refreshes the current URL. If the refreshed page shows the error
                        ' again, the flag is cleared and the page is tracked as an error instead
                        ' of refreshing in a loop.
                        _refreshingPreviewAfterError = True
                        RefreshPreview(True, False, VBrowser.GetAbsoluteUrl(), False)
                        Return
                    Else
                        _refreshingPreviewAfterError = False
                    End If

                End If

                ' Every page that was neither good nor cancelled ends here and is tracked as an
                ' error.
                _refreshingPreviewAfterError = False

                Tracking.SaveTrack("LivePreview", TrackItem.UserAction.Error, strHtml)
                If TrackingLimit <= 0 Then
                    Tracking.EndTracking()
                End If

            Catch ex As Exception
                ' If screening throws, only the zoom is restored. The server check and the
                ' progress-bar cleanup after this block still run.
                Try
                    RestoreZoomLevel(False)
                Catch ex2 As Exception
                End Try
            End Try

            ' The switch to IIS is offered only when the development server is not running, the
            ' required framework is installed, IIS is not already selected and IIS is running. The
            ' user is informed first, then the menu handler performs the switch.
            If Not WebServerUtils.WebServerRunning() Then
                If CommonUtils.IsFrameworkInstalled(AppInfoSettings.Current.GetFrameworkFromString()) _
                        AndAlso Not WebServerUtils.UseIIS() AndAlso WebServerUtils.IISRunning() Then


                    Dim msg As String = "Development server could not be launched."
                    msg &= "  We will now switch your application to use Microsoft Internet Information Server (IIS)."
                    Tracking.SaveTrack("LivePreview", TrackItem.UserAction.Error, msg)


                    MessageBox.Show(msg, "Switching web server", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    MainForm.Instance.RunUsingIISMenucode(Nothing, Nothing)
                End If
            End If


            ' Fills and hides the progress bar started by ProgressBarPopulator.
            ProgressBarKiller(False)

            _firstDocumentComplete = False

            ' On a large-size completion of a layout whose URL contains "TableMobile", showing the
            ' browser is deferred to a 10 ms restore timer. Because _documentCompleteTimer and
            ' _firstTimerTickDone are both set, its first tick makes the browser visible, clears
            ' both flags and stops.
            If (Not _firstMobileDocumentComplete AndAlso GetDeviceSize() = DeviceSizeEnum.Large AndAlso _LayoutFileUrl.Contains("TableMobile")) Then
                If Not IsNothing(_restorePreviewImageTimer) Then
                    _restorePreviewImageTimer.Stop()
                    _restorePreviewImageTimer.Dispose()
                    _restorePreviewImageTimer = Nothing
                End If

                ' Assigning a new timer to the field that the Tick handler is bound to through
                ' Handles rewires that handler to the new instance.
                _restorePreviewImageTimer = New Timer
                _documentCompleteTimer = True

                _firstTimerTickDone = True

                _restorePreviewImageTimer.Stop()
                _restorePreviewImageTimer.Interval = 10
                _restorePreviewImageTimer.Start()
            ElseIf Not IsNothing(VBrowser) Then
                ' Otherwise the browser is shown at once when it is at the destination, and it is
                ' placed above the mobile frame image.
                If areWeAtDestinationURL(absPath) Then
                    SetBrowserVisible(True)
                End If

                VBrowser.BringToFront()
                MobilePreviewImage.SendToBack()
            End If
            ' Clearing this flag after a large-size page keeps the deferred-timer branch above
            ' open for the next large completion.
            If lastDeviceSize = DeviceSizeEnum.Large Then
                _firstMobileDocumentComplete = False
            End If

        End Sub

        ''' <summary>
        ''' Runs after each navigation. It pauses the restore timer, reapplies zoom, skips the
        ''' nopage placeholder, translates the URL for IIS, and moves the tree selection to the node
        ''' for the page the user reached in the browser.
        ''' </summary>
        Private Sub AxWebBrowser1_AfterNavigate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VBrowser.AfterNavigate


            ' Finally, re-adjust the zoom percentage after the page re-draw
            ' (If we re-adjust outside of the async callback, then the re-draw happens
            ' first at 100%, then re-draws a second time at the changed percentage.
            ' Instead, we re-adjust inside the asynch callback so that the re-draw
            ' happens once [only at the changed percentage].)
            If Not _restorePreviewImageTimer Is Nothing Then
                _restorePreviewImageTimer.Stop()
            End If
            RestoreZoomLevel(True)


            Dim absolutePath As String = VBrowser.GetAbsolutePath()
            ' Uses the same slash-and-case normalisation as DocumentCompleted to recognise the
            ' placeholder page.
            If InvariantLCase(absolutePath.Replace("\", "/")).Trim() = InvariantLCase(SharedUtils.GetCombinedPath("Main", "bin", "nopage.html").Replace("\", "/")).Trim() Then
                Return
            End If

            _forceBrowserFullRefresh = False

            Dim absURL As String = absolutePath

            ' Under IIS the path carries the virtual directory name. When that differs from the
            ' application folder name, the first occurrence in the lowercased path is replaced
            ' before the tree lookup. For example, folder "C:\Apps\Shop\" with virtual directory
            ' "store" turns "/store/default.aspx" into "/shop/default.aspx".
            If WebServerUtils.UseIIS() Then

                Dim virtualDirectory As String = InvariantLCase(ApplicationFunctions.GetApplicationVirtualDirectory())
                If virtualDirectory IsNot Nothing Then
                    virtualDirectory = virtualDirectory.Trim()
                End If

                Dim appDirectory As String = SharedUtils.GetApplicationDirectory()
                If Not String.IsNullOrEmpty(appDirectory) Then
                    appDirectory = appDirectory.Replace("\", "/")


                    ' The trailing slash is removed so that LastIndexOf finds the separator in
                    ' front of the folder's own name; "c:/apps/shop/" becomes "c:/apps/shop" and
                    ' then "shop".
                    If appDirectory.EndsWith("/") Then
                        appDirectory = appDirectory.Substring(0, appDirectory.Length - 1)
                    End If

                    Dim lastSlash As Integer = appDirectory.LastIndexOf("/")

                    ' A path with no slash, or one only at index 0, is kept whole as the folder
                    ' name.
                    If lastSlash > 0 Then
                        appDirectory = appDirectory.Substring(lastSlash + 1)
                    End If

                    appDirectory = InvariantLCase(appDirectory)
                End If
                If (appDirectory IsNot Nothing) Then
                    appDirectory.Trim()
                End If

                If (virtualDirectory IsNot Nothing) AndAlso (appDirectory IsNot Nothing) AndAlso (Not virtualDirectory = appDirectory) Then

                    absURL = InvariantLCase(absURL)
                    Dim vdirIndex As Integer = absURL.IndexOf(virtualDirectory)

                    If vdirIndex >= 0 Then
                    Dim leftStart As String = absURL.Substring(0, vdirIndex)
                    Dim rightStart As String = absURL.Substring(vdirIndex + virtualDirectory.Length)

                    absURL = leftStart + appDirectory + rightStart
                    End If

                End If
            End If

            Try
                ' Quick-selector pages never change the selection. Other pages are looked up by
                ' their URL-decoded path, and the selection moves only to a node with a different
                ' CBF file whose layout is not the shared PreviewPage.html.
                If Not PagePropertiesPageUtils.IsThisPageQuickSelector(absURL, Me.CompDef) Then


                    Dim newTreeNode As DesignerTreeNode = _
                        MainForm.Instance.objTreeView.FindNodeByRelativeUrl(HttpUtility.UrlDecode(absURL))
                    If newTreeNode IsNot Nothing _
                            AndAlso newTreeNode.CBFFile <> CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode).CBFFile _
                            AndAlso newTreeNode.LayoutFile <> SharedUtils.GetApplicationPath("Shared", "PreviewPage.html", "") Then

                        ' Set before CurrentSelectedNode changes, so that any handling triggered
                        ' by that assignment already sees this path recorded.
                        Me._doNotRefreshPreviewForUrl = absolutePath

                        MainForm.Instance.objTreeView.CurrentSelectedNode = newTreeNode

                        Dim newURL As String = VBrowser.GetAbsoluteUrl()
                        If newURL.Contains("?") Then
                            newURL = newURL.Remove(newURL.IndexOf("?"c))
                        End If

                        Me.txtURL.Text = newURL
                    End If
                End If

            Catch
                ' A failed lookup ends the handler and skips the progress-bar and status-bar
                ' cleanup below.
                Return
            End Try

            Try
                ' The visible progress bar is completed when any one of these holds: the path is
                ' part of _URL, the path contains the application ASPX file name, or the path is
                ' part of DisplayFileURL.
                If Not InvariantLCase(_URL.Replace("\", "/")).Contains(InvariantLCase(absolutePath.Replace("\", "/"))) AndAlso _
                    Not InvariantLCase(absolutePath).Contains(applicationASPXFileName) AndAlso Not InvariantLCase(DisplayFileURL.Replace("\", "/")).Contains(InvariantLCase(absolutePath.Replace("\", "/"))) Then
                ElseIf pbBar1.Visible Then
                    ProgressBarKiller(False)
                End If

                ' Clears only the refresh message that ProgressBarPopulator writes for non-build
                ' refreshes; any other status text is left as it is.
                If Not MainForm.Instance Is Nothing _
                    AndAlso Not MainForm.Instance.objMainStatusBar Is Nothing _
                    AndAlso MainForm.Instance.objMainStatusBar.Text = "Microsoft .NET Framework compilation and page refresh..." Then

                    MainForm.Instance.objMainStatusBar.Text = ""
                End If


            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Handles the restore-preview timer. It acts only when the open stage is "0", an
        ''' application is open, the close stage is "2", and the same destination gate as
        ''' DocumentCompleted passes.
        ''' </summary>
        Private Sub _restorePreviewImageTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _restorePreviewImageTimer.Tick
            If Not (FileMenuHandler._OpenApplicationStage = "0") Then
                Return
            End If
            If Not ApplicationFunctions.IsApplicationOpen() Then
                Return
            End If
            If Not (FileMenuHandler._CloseApplicationStage = "2") Then
                Return
            End If

            If Not _docCompleteProcessingRequired AndAlso Not areWeAtDestinationURL() Then
                'DO NOTHING!
                Return
            End If

            Dim documentCompleteCheck As Boolean

            'Making a copy of boolean var _documentCompleteTimer so that I don't modify its primary value till 
            'the very end of this method.
            documentCompleteCheck = _documentCompleteTimer

            Dim restoredCheck As Boolean = False

            ' For sizes other than Large there is nothing to restore, so the timer stops and the
            ' document-complete request is dropped.
            If GetDeviceSize() <> DeviceSizeEnum.Large Then
                If Not _restorePreviewImageTimer Is Nothing Then
                    _restorePreviewImageTimer.Stop()
                End If
                _documentCompleteTimer = False
                Return

            Else

                Try

                    If (Not IsNothing(VBrowser) AndAlso Not IsNothing(VBrowser.AxWebBrowser2) _
                        AndAlso Not IsNothing(VBrowser.AxWebBrowser2.WebView.GetHtml())) Then

                        ' restoredCheck records that the browser had HTML this tick, which the
                        ' two-tick bookkeeping at the end relies on.
                        restoredCheck = True

                        RestoreZoomLevel(True)

                        If Not documentCompleteCheck Then
                            ' On ticks not armed by DocumentCompleted, this records whether
                            ' "_editor_container" appears past position 0 of the HTML.
                            _skipMobileNesting = VBrowser.AxWebBrowser2.WebView.GetHtml().IndexOf("_editor_container") > 0

                            Try
                                _alreadyMobileAdjusted = True
                            Catch ex As Exception
                            End Try
                        End If


                        ' Only a tick armed by DocumentCompleted shows the browser and brings it
                        ' in front of the mobile frame image.
                        If documentCompleteCheck AndAlso Not IsNothing(VBrowser) Then



                            SetBrowserVisible(True)

                            VBrowser.BringToFront()
                            MobilePreviewImage.SendToBack()
                        End If

                    End If
                Catch ex As Exception
                    ' A failure hands control to ForceRenew and skips the tick bookkeeping below.
                    ForceRenew()
                    Return

                End Try

            End If

            ' BeforeNavigate clears _firstTimerTickDone, so the first tick that restores sets it
            ' and the next tick stops the timer. DocumentCompleted sets the flag before starting
            ' its timer, so its first tick also clears both flags and stops.
            If _firstTimerTickDone Then
                'IF DOCUMENT COMPLETE
                _firstTimerTickDone = False
                _documentCompleteTimer = False

                ' The timer is created if it is missing and then left stopped.
                If _restorePreviewImageTimer Is Nothing Then
                    _restorePreviewImageTimer = New Timer
                End If

                If Not (_restorePreviewImageTimer Is Nothing) Then
                    _restorePreviewImageTimer.Stop()
                End If


            ElseIf restoredCheck Then
                'FIRST TICK OF NAVIGATE
                _firstTimerTickDone = True

            End If
        End Sub


#End Region 'WebBrowser Events


#Region "Hidden Buttons"

        ''' <summary>
        ''' KeyValue 116 is F5. Marking it as an input key keeps it with the browser control.
        ''' Ctrl+F5 clicks Run Current Page, and plain F5 without Shift or Alt clicks Run
        ''' Application; each runs only while its menu item is visible and enabled.
        ''' </summary>
        Private Sub AxWebBrowser1_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles VBrowser.PreviewKeyDown
            If e.KeyValue = 116 Then
                Dim mainFormInstance As MainForm = MainForm.Instance
                If Not IsNothing(mainFormInstance) Then
                    e.IsInputKey = True
                    If e.Control Then
                        ' If you go into the Application Properties dialog via "Edit" from the Dialog window designer,
                        ' you will be put back into the first tab of the page properties and you hit CTRL + F5, the Run current page does not
                        ' run.
                        If mainFormInstance.miBuild_RunCurrentPage.Visible AndAlso mainFormInstance.miBuild_RunCurrentPage.Enabled Then
                            mainFormInstance.miBuild_RunCurrentPage.PerformClick()
                        End If
                    Else
                        If Not e.Shift AndAlso Not e.Alt AndAlso mainFormInstance.miBuild_RunApplication.Visible AndAlso mainFormInstance.miBuild_RunApplication.Enabled Then
                            mainFormInstance.miBuild_RunApplication.PerformClick()
                        End If
                    End If
                End If
            End If

        End Sub


#End Region 'Hidden Buttons


#Region "Context Menu Functions"

#End Region 'Context Menu Functions

#End Region 'Event Handlers


        ''' <summary>
        ''' Runs before each navigation. It consumes the _navigateTo request, prepares the view for
        ''' a possible size change, makes sure the temporary ASPX copy exists and arms the restore
        ''' timer.
        ''' </summary>
        Private Sub AxWebBrowser1_BeforeNavigate(sender As Object, e As BeforeNavigateEventArgs) _
            Handles VBrowser.BeforeNavigate

            ' The numbered log entries mark each step of this handler in the application event
            ' log.
            LogApplicationEvent("2.1. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

            'Another reason=> If the page has compiler errors and all the Live preview is showing is the compile error (and not the error) then Live preview will automatically run again till it figures out the errors are gone. But if the page is dirty (eg. When the page links are all set to an editable control that the page doesn't have) then the error wouldn't go away no matter how many Live preview refreshes are attempted. 
            lastPageHadError = False

            ' The preview image only gets reinitialized because there is no way to clear the 
            ' EuroObject control of its previous page.

            Dim oldDeviceSize As DeviceSizeEnum
            Dim absPath As String = ""               'Brought out for use by timer code
            Dim fileType As String = ""
            Dim navigateTo As Boolean
            Dim drilldown As Boolean = False

            'Aug 28 2008
            navigateTo = _navigateTo
            ' _navigateTo is read once and reset. Document-complete processing is required only
            ' for navigations that were not flagged through it.
            _docCompleteProcessingRequired = Not navigateTo
            _navigateTo = Nothing


            _alreadyMobileAdjusted = Nothing

            LogApplicationEvent("2.2. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

            ' absPath is the page currently shown, before the new one loads. A path containing
            ' "dopostback" in any case counts as a drill-down, which keeps the mobile frame image
            ' from being brought forward.
            If (Not VBrowser.GetAbsolutePath() = "") Then

                LogApplicationEvent("2.3. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

                absPath = VBrowser.GetAbsolutePath()
                drilldown = absPath.ToLowerInvariant().Contains("dopostback")

            End If

            LogApplicationEvent("2.4. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

            ' Leaving the designer master page changes nothing here: the timer and sizes stay as
            ' they are.
            If absPath.Contains(designerMASTERFileName) Then

                Return

            End If

            oldDeviceSize = lastDeviceSize
            If Not drilldown Then
                MobilePreviewImage.BringToFront()
            End If
            ' When the device size changed since the last page, the panel and image stay hidden
            ' until DocumentCompleted makes PreviewPanel visible again.
            If Not (oldDeviceSize = GetDeviceSize()) Then
                PreviewPanel.Visible = False
                MobilePreviewImage.Visible = False
            End If


            LogApplicationEvent("2.5. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)
            UpdateSize(True)
            LogApplicationEvent("2.6. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)
            lastDeviceSize = GetDeviceSize()
            ' The file type is taken from the case-insensitive extension; any other extension
            ' leaves it empty and skips the temp copy.
            If InvariantLCase(absPath).EndsWith(TypeASCX) Then
                fileType = TypeASCX
            ElseIf InvariantLCase(absPath).EndsWith(TypeASPX) Then
                fileType = TypeASPX
            End If

            'this is Temp folder logic, to make design live preview faster
            If fileType = TypeASCX OrElse fileType = TypeASPX Then
                ' The temp ASPX copy is created from the designer source only when the source
                ' exists and the copy does not; an existing copy is not refreshed. The Temp folder
                ' is created first if needed.
                Const SourceFilePath As String = "DesignerUI/Html"
                Dim sourcefile As String = SharedUtils.GetDesignerPath(SourceFilePath, designerASPXFileName)
                _tempASPXFile = SharedUtils.GetApplicationDirectory() & "/Temp/" & applicationASPXFileName
                If File.Exists(sourcefile) Then

                    If Not File.Exists(_tempASPXFile) Then
                        If Not Directory.Exists(SharedUtils.GetApplicationDirectory() & "/Temp") Then
                            Directory.CreateDirectory(SharedUtils.GetApplicationDirectory() & "/Temp")
                        End If
                        LogApplicationEvent("2.7. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)
                        CreateTempASPXFile(sourcefile)
                        LogApplicationEvent("2.8. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

                    End If
                End If

            End If

            LogApplicationEvent("2.9. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

            If _restorePreviewImageTimer IsNot Nothing Then
                LogApplicationEvent("2.10. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

                ' The existing timer is stopped and reused rather than replaced.
                _restorePreviewImageTimer.Stop()
                LogApplicationEvent("2.11. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)
            End If
            LogApplicationEvent("2.12. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

            If _restorePreviewImageTimer Is Nothing Then
                _restorePreviewImageTimer = New Timer
            End If

            ' Starts the two-tick cycle described in the timer handler.
            _firstTimerTickDone = False


            ' The 200 ms restore timer starts for every navigation except a _navigateTo one on a
            ' large device.
            If (Not navigateTo OrElse GetDeviceSize() <> DeviceSizeEnum.Large) Then

                _restorePreviewImageTimer.Interval = 200
                LogApplicationEvent("2.13. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)
                _restorePreviewImageTimer.Start()
                LogApplicationEvent("2.14. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

            End If

            LogApplicationEvent("2.15. Before Navigate: " & e.NewUrl, EventLogEntryType.Information, False)

        End Sub


        ''' <summary>
        ''' _forceRenew takes priority: it is cleared, the browser is reinitialised and _URL is
        ''' reloaded, and errors are ignored. Otherwise each tick adds one step until _timerCount
        ''' passes TOTALSTEPS - 25; the remaining steps are left for ProgressBarKiller to fill.
        ''' </summary>
        Private Sub ProgressTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _progressTimer.Tick

            If _forceRenew Then
                _forceRenew = False
                Try
                    ReInitializeBrowser()
                    NavigateToURL(_URL)
                Catch
                End Try

                Return
            End If

            Const limit As Double = TOTALSTEPS - 25
            If _timerCount > limit Then
                _progressTimer.Stop()
                _progressTimer.Dispose()
            Else
                _timerCount = _timerCount + 1
                pbBar1.PerformStep()
            End If

        End Sub

        ''' <summary>
        ''' A one-shot timer: after its delay it stops, hides the bar, resets it to 1 and disposes
        ''' itself.
        ''' </summary>
        Private Sub KillerTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _killerTimer.Tick

            _killerTimer.Stop()
            pbBar1.Visible = False
            pbBar1.Value = 1

            _killerTimer.Dispose()
        End Sub

        ''' <summary>
        ''' Shows a progress bar just under the URL box and starts the step timer. Calls from other
        ''' threads are re-sent through Invoke with the same arguments. A build run uses green and
        ''' the paused state, and a refresh uses blue and the normal state and also disables the
        ''' preview commands.
        ''' </summary>
        Friend Sub ProgressBarPopulator(ByVal isDirty As Boolean, Optional ByVal fromBuild As Boolean = False, Optional ByVal timeMultiplier As Double = 0)


            Dim r As Point
            If (pbBar1.InvokeRequired OrElse txtURL.InvokeRequired) Then

                Dim d As New ProgressBarPopulatorThreadCallBack(AddressOf ProgressBarPopulator)
                Invoke(d, isDirty, fromBuild, timeMultiplier)
            Else
                r = txtURL.Location

                Try
                    If fromBuild = True Then
                        pbBar1.ForeColor = Color.LightSeaGreen
                        ' Setting the bar's native state is only attempted on Windows version 6 or
                        ' later.
                        If Environment.OSVersion.Version.Major >= 6 Then
                            CSharpUtilities.MenuManagers.Win32API.SetState(pbBar1.Handle, CSharpUtilities.MenuManagers.Win32API.PBST_PAUSED)
                        End If
                        MainForm.Instance.objMainStatusBar.Text = "Generating and building application..."
                    Else
                        pbBar1.ForeColor = Color.Blue
                        If Environment.OSVersion.Version.Major >= 6 Then
                            CSharpUtilities.MenuManagers.Win32API.SetState(pbBar1.Handle, CSharpUtilities.MenuManagers.Win32API.PBST_NORMAL)
                        End If
                        MainForm.Instance.objMainStatusBar.Text = "Microsoft .NET Framework compilation and page refresh..."
                        ContextManager.EnableDisableForPreviewPage(False)
                    End If
                Catch ex As Exception
                End Try

                ' The bar sits directly below txtURL, matches its width and is 7 pixels high.
                r.Y = r.Y + txtURL.Height


                pbBar1.Location = r
                pbBar1.Size = New Size(txtURL.Width, 7)

                pbBar1.Visible = True

                pbBar1.Minimum = 1
                pbBar1.Maximum = TOTALSTEPS
                pbBar1.Step = 1
                pbBar1.Value = 1

                If _progressTimer Is Nothing Then
                    _progressTimer = New Timer
                End If

                If Not timeMultiplier = 0 Then
                    ' A non-zero multiplier spreads roughly 35000 × multiplier × 1.5 ms over all
                    ' steps; a multiplier of 2 gives 105000 / TOTALSTEPS ms per step, about 105 s
                    ' for a full bar. Otherwise dirty pages step at 210 and clean pages at 140 ms,
                    ' both scaled by SizeMultiplier.
                    _progressTimer.Interval = CInt(35000 * timeMultiplier * 1.5 / TOTALSTEPS)
                ElseIf (isDirty) Then
                    _progressTimer.Interval = CInt(210 * SizeMultiplier)
                Else
                    _progressTimer.Interval = CInt(140 * SizeMultiplier)
                End If

                LogApplicationEvent("Start " & pbBar1.ForeColor.ToKnownColor.ToString & " progress bar", EventLogEntryType.Information, False)
                _timerCount = 0
                _progressTimer.Start()


            End If
        End Sub


        ''' <summary>
        ''' Completes the progress bar unless a build is in progress. isInKiller stops re-entry
        ''' while the bar is being filled, and Finally clears it even if an exception occurs.
        ''' </summary>
        Friend Sub ProgressBarKiller(Optional ByVal abort As Boolean = False)
            LogApplicationEvent("Kill " & pbBar1.ForeColor.ToKnownColor.ToString & " progress bar", EventLogEntryType.Information, False)

            If isInKiller Then
                Return
            End If


            If BuildProgressEventHandler.BuildInProgress Then
                Return
            End If

            isInKiller = True

            Try

                If _progressTimer IsNot Nothing AndAlso _progressTimer.Enabled Then
                    _progressTimer.Stop()
                End If

                If _killerTimer IsNot Nothing AndAlso _killerTimer.Enabled Then
                    _killerTimer.Stop()
                End If

                If Not abort Then
                    ' The loop runs only when the count is below TOTALSTEPS, so counting up to
                    ' exactly TOTALSTEPS ends it.
                    If _timerCount < TOTALSTEPS Then
                        While _timerCount <> TOTALSTEPS
                            pbBar1.PerformStep()
                            _timerCount = _timerCount + 1
                        End While
                    End If

                    ' A 2-second killer timer is started, and the bar is also hidden at once; the
                    ' timer later repeats the hide and reset and disposes itself.
                    If _killerTimer Is Nothing Then _killerTimer = New Timer
                    _killerTimer.Interval = 2000
                    _killerTimer.Start()

                    pbBar1.Visible = False
                    pbBar1.Value = 1
                Else
                    pbBar1.Visible = False
                    pbBar1.Value = 1
                End If
            Catch ex As Exception
                pbBar1.Visible = False
                pbBar1.Value = 1
            Finally
                isInKiller = False
            End Try


        End Sub


#Region " Windows Form Designer generated code "

#End Region 'Windows Form Designer generated code

    End Class

End Namespace
