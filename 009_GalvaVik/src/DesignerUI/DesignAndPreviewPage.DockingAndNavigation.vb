' Drives the design-and-preview page's docking panes, the embedded preview browser and the
' preview's device sizing. The Toolbox and Properties panes follow the Checked and Enabled state
' of the main form's View menu items, and objDockingManagerProgrammedHide is held True only while
' the docking manager is being driven from code. Navigation goes NavigateAndInitinThread →
' ReInitializeBrowser → NavigateToURL, which starts the local web server if needed before calling
' VBrowser.Navigate. After a page loads, UpdateSize asks GetDeviceSize for the layout's device
' size, and ForceSize switches between a full-fill browser and a framed small-device view. The two
' areWeAtDestinationURL overloads use stripURL to compare addresses by file name alone, reading
' the shared _URL and _LayoutFileUrl.
#Region " Imports "

Imports System.Web

Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.Cdf.Extensions
Imports GalvaVik.Designer.DesignerGlobals

#End Region ' Imports

Namespace DesignerUI

	Partial Friend Class DesignAndPreviewPage
		Inherits System.Windows.Forms.UserControl

#Region " Docking Panel Displays "

#End Region ' Docking Panel Displays

#Region " Form and UI Events "


#Region " Docking Manager Events "

		''' <summary>
		''' Runs only while either View menu item (Toolbox or Properties) is disabled. It then
		''' disables the docking context-menu entries that could reopen the panes: "show all" and
		''' any entry whose text matches either pane's title, compared case-insensitively. All other
		''' entries are skipped and keep their state.
		''' </summary>
		Private Sub objDockingManager_ContextMenu(ByVal cc As Crownwood.DotNetMagic.Docking.ContentCollection, _
		 ByVal cms As ContextMenuStrip, ByVal cea As System.ComponentModel.CancelEventArgs) _
		 Handles objMainDockingManager.ContextMenu

			If Not Main.MainForm.Instance.miView_Toolbox.Enabled OrElse Not Main.MainForm.Instance.miView_Property.Enabled Then
				For Each item As ToolStripItem In cms.Items
					If StringUtils.InvariantLCase(item.Text) <> "show all" _
							AndAlso StringUtils.InvariantLCase(item.Text) <> StringUtils.InvariantLCase(toolBoxDockingContent.Title) _
							AndAlso StringUtils.InvariantLCase(item.Text) <> StringUtils.InvariantLCase(propertyDockingContent.Title) Then
						Continue For
					End If
					item.Enabled = False
				Next
			End If
		End Sub

#End Region ' Docking Manager Events

#Region "Docking Methods"

		''' <summary>
		''' Does nothing in live preview or when the design-and-preview tab is not selected. A null
		''' content is ignored, but the programmed-hide flag is still raised and cleared around it.
		''' </summary>
		Friend Sub ShowHideContent(ByVal c As Crownwood.DotNetMagic.Docking.Content, ByVal show As Boolean)

			If ShowLivePreview Then
				Return
			End If

			If Not TabInterface.IsDesignAndPreviewTabSelected(False) Then
				Return
			End If

			objDockingManagerProgrammedHide = True

			If c IsNot Nothing Then
				If show Then
					objMainDockingManager.ShowContent(c)
				Else
					objMainDockingManager.HideContent(c)
				End If
			End If

			objDockingManagerProgrammedHide = False

		End Sub

		''' <summary>
		''' Also unpins an auto-hidden pane so it stays open, then ticks the matching View menu item
		''' by FullTitle. Only the exact titles "Toolbox" and "Properties" update a menu item.
		''' </summary>
		Friend Sub ShowContentAlways(ByVal c As Crownwood.DotNetMagic.Docking.Content)

			If ShowLivePreview Then
				Return
			End If

			If Not TabInterface.IsDesignAndPreviewTabSelected(False) Then
				Return
			End If

			objDockingManagerProgrammedHide = True

			If c IsNot Nothing Then
				objMainDockingManager.ShowContent(c)
				' ShowContent alone leaves an auto-hidden pane collapsed into its side strip, so
				' toggling auto-hide docks it open.
				If c.IsAutoHidden Then
					objMainDockingManager.ToggleContentAutoHide(c)
				End If
			End If

			If c IsNot Nothing AndAlso c.FullTitle = "Toolbox" Then
				Main.MainForm.Instance.miView_Toolbox.Checked = True
			ElseIf c IsNot Nothing AndAlso c.FullTitle = "Properties" Then
				Main.MainForm.Instance.miView_Property.Checked = True
			End If

			objDockingManagerProgrammedHide = False
		End Sub

		''' <summary>
		''' Reapplies each View menu item's Checked state to its pane. In live preview it only
		''' disables both menu items and returns, so the panes are left as they are.
		''' </summary>
		Friend Sub UpdateShowHideContent()

			If ShowLivePreview Then
				Main.MainForm.Instance.miView_Toolbox.Enabled = False
				Main.MainForm.Instance.miView_Property.Enabled = False
				Return
			End If

			If Not TabInterface.IsDesignAndPreviewTabSelected(False) Then
				Return
			End If

			' Any exception from the docking manager is swallowed here.
			Try
				Main.MainForm.Instance.miView_Toolbox.Enabled = True
				Main.MainForm.Instance.miView_Property.Enabled = True
				objDockingManagerProgrammedHide = True
				If Main.MainForm.Instance.miView_Toolbox.Checked AndAlso Main.MainForm.Instance.miView_Property.Checked Then
					objMainDockingManager.ShowContent(toolBoxDockingContent)
					objMainDockingManager.ShowContent(propertyDockingContent)
				ElseIf Not Main.MainForm.Instance.miView_Toolbox.Checked AndAlso Not Main.MainForm.Instance.miView_Property.Checked Then
					objMainDockingManager.HideContent(propertyDockingContent)
					objMainDockingManager.HideContent(toolBoxDockingContent)
				Else
					If Main.MainForm.Instance.miView_Toolbox.Checked Then
						objMainDockingManager.ShowContent(toolBoxDockingContent)
					Else
						objMainDockingManager.HideContent(toolBoxDockingContent)
					End If
					If Main.MainForm.Instance.miView_Property.Checked Then
						objMainDockingManager.ShowContent(propertyDockingContent)
					Else
						objMainDockingManager.HideContent(propertyDockingContent)
					End If
				End If
				objDockingManagerProgrammedHide = False
			Catch ex As Exception
			End Try

		End Sub

		''' <summary>
		''' With enable False, both panes are hidden and their menu items disabled. With True, the
		''' panes are restored through UpdateShowHideContent only when a menu item had been disabled
		''' and the blank panel is not showing. When the blank panel is visible, the block editor is
		''' refreshed instead.
		''' </summary>
		Friend Sub UpdateDockingControls(ByVal enable As Boolean)
			objDockingManagerProgrammedHide = True
			If Not enable Then
				objMainDockingManager.HideContent(propertyDockingContent)
				Main.MainForm.Instance.miView_Property.Enabled = False
				objMainDockingManager.HideContent(toolBoxDockingContent)
				Main.MainForm.Instance.miView_Toolbox.Enabled = False
			Else
				If (Not Main.MainForm.Instance.miView_Toolbox.Enabled OrElse Not Main.MainForm.Instance.miView_Property.Enabled) AndAlso Not BlankPanel.Visible Then
					Main.MainForm.Instance.miView_Toolbox.Enabled = True
					Main.MainForm.Instance.miView_Property.Enabled = True
					UpdateShowHideContent()
				ElseIf BlankPanel.Visible Then
					RefreshBlockEditor(False, Nothing, Nothing, False)
				End If

			End If
			objDockingManagerProgrammedHide = False
		End Sub

#End Region ' Docking Methods


#End Region ' Form and UI Events

#Region " Properties and Member Variables "

#End Region ' Properties and Member Variables

#Region " Page management "

#Region " Tabs handling "

		''' <summary>
		''' Number of *.xml files anywhere under the application directory, searched recursively. It
		''' is cached in _appSize and recounted only while the cache is zero or
		''' BuildMenuHandler.firstTime is set.
		''' </summary>
		Private ReadOnly Property AppSize() As Integer
			Get

				If _appSize = 0 Or BuildMenuHandler.firstTime Then
					Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(SharedUtils.GetApplicationDirectory())

					Dim fileLength As Integer = di.GetFiles("*.xml", System.IO.SearchOption.AllDirectories).Length
					_appSize = fileLength
				End If
				Return _appSize

			End Get
		End Property

		''' <summary>
		''' Grows with application size above 100 XML files; "/" is floating division here. For
		''' example, 100 files gives 1.0, 250 gives (2.5 + 1) / 2 = 1.75, and 300 gives 2.0. At 100
		''' or fewer files it stays 1.0.
		''' </summary>
		Private ReadOnly Property SizeMultiplier() As Double
			Get
				Dim multiplier As Double = 1.0
				If (AppSize > 100) Then
					multiplier = (AppSize / 100 + 1) / 2
				End If
				Return multiplier
			End Get
		End Property

		''' <summary>
		''' Called from a worker thread, it re-enters itself on the UI thread through Invoke. On the
		''' UI thread it stops and renews the browser, puts it back into PreviewPanel and reruns the
		''' top panel's resize handler so the new browser gets its size. Exceptions on either path
		''' are swallowed.
		''' </summary>
		Private Sub ReInitializeBrowser()

			If Not TabInterface.IsDesignAndPreviewTabSelected(False) Then
				Return
			End If

			If PreviewPanel.InvokeRequired Then
				Try

					Dim d As New ReInitializeBrowserCallBack(AddressOf ReInitializeBrowser)
					Me.Invoke(d, Nothing)

				Catch ex As Exception
				End Try
			Else
				Try

					VBrowser._Stop()
					VBrowser.RenewBrowser()

					PreviewPanel.Controls.Add(VBrowser)
					pnlTopLiveControl_Resize(pnlTopLiveControl, Nothing)

				Catch ex As Exception
				End Try
			End If

		End Sub

		''' <summary>
		''' Returns False after posting a status message when the framework version the application
		''' targets is not installed. Otherwise it starts the web server only if it is not already
		''' running, and the result is whether it is running afterwards.
		''' </summary>
		Private Function StartWebServerThread() As Boolean

			Dim whichFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()

			If whichFramework = DesignerSettings.WhichFrameworkVersion.v4_5 AndAlso Not CommonUtils.IsFramework45Installed() Then
				StatusMessage.Show(StatusMessage.MessageLevel.Information, ".NET Framework Not Installed. You need to install .NET Framework 4.5 before you can run the application.", StatusMessage.MessagePriority.Normal, False)
				Return False
			End If

			If whichFramework = DesignerSettings.WhichFrameworkVersion.v4_0 AndAlso (Not CommonUtils.IsFramework40Installed() AndAlso Not CommonUtils.IsFramework45Installed()) Then
				Dim message As String = ""
				If CommonUtils.IsFramework45Installed() Then
					message &= "Before you can run this application, you must run the Application Wizard to change the application to the .NET Framework 4.5"
				Else
					message = "The .NET Framework 4.0 is not installed. You need to install the correct .NET Framework before you can run this application."
				End If
				StatusMessage.Show(StatusMessage.MessageLevel.Information, message, StatusMessage.MessagePriority.Normal, False)
				Return False
			End If

			If whichFramework = DesignerSettings.WhichFrameworkVersion.v3_5 AndAlso Not CommonUtils.IsFramework35Installed() Then
				StatusMessage.Show(StatusMessage.MessageLevel.Information, ".NET Framework Not Installed. You need to install .NET Framework 3.5 before you can run the application.", StatusMessage.MessagePriority.Normal, False)
				Return False
			End If


			If Not WebServerUtils.IsWebserverRunning() Then
				' Okay to start webserver.
				WebServerUtils.WebServerStart(False)
			End If

			If WebServerUtils.IsWebserverRunning() Then
				Return True
			Else
				Return False
			End If
		End Function

#End Region ' Tabs handling


#Region " Page loading, unloading and preserving state between roundtrips"


		''' <summary>
		''' Navigation that first rebuilds the browser; it does nothing unless the
		''' design-and-preview tab is selected.
		''' </summary>
		Private Sub NavigateAndInitinThread()
			If Not TabInterface.IsDesignAndPreviewTabSelected(False) Then
				Return
			End If

			ReInitializeBrowser()

			NavigateToURL(_URL)

		End Sub

		''' <summary>
		''' Navigates to _URL while reusing the current browser instance.
		''' </summary>
		Private Sub NavigateinThread()
			NavigateToURL(_URL)
		End Sub

		''' <summary>
		''' Never changes VBrowser's own visibility. The browser is hidden by raising
		''' MobilePreviewImage above it in z-order and shown by sending the image behind. Returns
		''' True only when VBrowser exists and no exception occurred; on an exception the browser is
		''' renewed and False is returned.
		''' </summary>
		Private Function SetBrowserVisible(ByVal visible As Boolean) As Boolean
			Dim result As Boolean = False
			Try
				If Not IsNothing(VBrowser) Then
					If visible Then
						MobilePreviewImage.SendToBack()
					Else
						MobilePreviewImage.BringToFront()
					End If
					result = True
				End If
			Catch ex As Exception
				VBrowser.RenewBrowser()
				result = False
			End Try
			Return result
		End Function

		''' <summary>
		''' Sets _forceRenew and replaces any running restore timer with a fresh one firing every
		''' 200 ms. The old timer is stopped and disposed before the reference is reused.
		''' </summary>
		Private Sub ForceRenew()
			_forceRenew = True
			If Not _restorePreviewImageTimer Is Nothing Then
				_restorePreviewImageTimer.Stop()
				_restorePreviewImageTimer.Dispose()
				_restorePreviewImageTimer = Nothing
			End If
			_restorePreviewImageTimer = New Timer
			_restorePreviewImageTimer.Interval = 200 ' Mofidy only if you want to change the interval time of delay timing
			_restorePreviewImageTimer.Start()
		End Sub

		''' <summary>
		''' Resets the error and renew flags and marks a navigation as started before anything else.
		''' The Finally block clears _forceReinitialize even on the early return when the tab is not
		''' selected. Any failure is logged and ends in ForceRenew.
		''' </summary>
		Private Sub NavigateToURL(ByVal URL As String)
			lastPageHadError = False

			_forceRenew = False
			_navigateTo = True
			Dim navigationUrl As String = ""
			Try
				If Not TabInterface.IsDesignAndPreviewTabSelected(False) Then
					Return
				End If

				System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

				' Store flag by ignoring the _focus... events whenever user uses the browser
				_skipFocus = areWeAtDestinationURL(_lastNavigatingURL)

				' ProcessUrl produces the address actually given to the browser; the unprocessed
				' URL is what gets logged.
				navigationUrl = ProcessUrl(URL)

				' This stops the Top Live Control from popping up all the time, among other things.
				Main.MainForm.Instance.ChangingAppExplorerNode = False

				' Timing issues: Http webserver sometimes still are not running when we try to navigate and causes a popup that
				' looks scary to the users but which is innocuous.  Look like this condition occurs
				' more very large applications (with many xml files).
				If ((Not WebServerUtils.UseIIS()) AndAlso (Not WebServerUtils.IsWebserverRunning())) Then
					' With the built-in server, this waits up to five one-second polls (about 5 s,
					' blocking the calling thread) for it to report running. Navigation proceeds
					' even if it never does.
					WebServerUtils.WebServerStart(False)
					Dim attempts As Integer = 5
					While ((attempts > 0) AndAlso (Not WebServerUtils.WebServerRunning()))
						Threading.Thread.Sleep(1000)
						attempts = attempts - 1
					End While
				End If

				VBrowser.Navigate(navigationUrl)

				System.Windows.Forms.Cursor.Current = Cursors.Default
				Logging.Tracking.SaveTrack(myLocation, "NavigateToURL", URL)
			Catch ex As Exception
				Logging.Tracking.SaveTrack(myLocation & ":NavigateToURL", Logging.TrackItem.UserAction.Error, ex.Message)
				If Not _restorePreviewImageTimer Is Nothing Then
					_restorePreviewImageTimer.Stop()
					_restorePreviewImageTimer.Dispose()
					_restorePreviewImageTimer = Nothing
				End If
				ForceRenew()
			Finally
				_forceReinitialize = False
			End Try
		End Sub

#End Region ' Page loading, unloading and preserving state between roundtrips

#Region " Sizes changing"

		''' <summary>
		''' A page that ended in error is always shown full size. Otherwise the master page of
		''' _LayoutFileUrl decides the size.
		''' </summary>
		Friend Function GetDeviceSize() As DeviceSizeEnum
			' Error case, show the full-sized browser
			Dim deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large
			If lastPageHadError Then
				Return deviceSize
			End If
			' Successful request, check for a specific masterpage value, if any
			deviceSize = PageBuilder.PageUtils.GetMasterPageDeviceSize(_LayoutFileUrl, True)
			Return deviceSize
		End Function

		''' <summary>
		''' Hiding the browser before a size change stops the old layout from being seen mid-resize.
		''' When VBrowser is not inside PreviewPanel, the full-size layout is applied and
		''' lastDeviceSize is recorded as Large whatever size was requested.
		''' </summary>
		Private Sub ForceSize(ByVal deviceSize As DeviceSizeEnum, Optional ByVal hideIfDifferentDeviceSize As Boolean = True)
			Dim ex As Exception

			' Hide if different device size, before adjusting the size
			If (hideIfDifferentDeviceSize) AndAlso (deviceSize <> lastDeviceSize) Then
				Try
					If Not IsNothing(VBrowser) Then
						SetBrowserVisible(False)
					End If
				Catch ex
				End Try
			End If

			If Not PreviewPanel.Contains(VBrowser) Then
				' Special case where VBrowser's Parent is the DockingPanel
				PreviewPanel.BackColor = _originalBackgroundColor
				DockingPanel.BackColor = _originalBackgroundColor
				PreviewPanel.BorderStyle = BorderStyle.None
				PreviewPanel.Location = New Point(0, 0)
				PreviewPanel.Dock = DockStyle.Fill
				MobilePreviewImage.Visible = False
				lastDeviceSize = DeviceSizeEnum.Large
				Return
			End If

			Try
				' Dock the browser in the panel first, so sizes work properly
				VBrowser.Dock = DockStyle.Fill
			Catch ex
			End Try

			' Small gives a framed, undocked panel inside the mobile preview image on a black
			' background. Both are placed relative to pnlTopLiveControl. Every other size fills
			' the docking panel.
			Select Case deviceSize
				Case DeviceSizeEnum.Small
					PreviewPanel.BackColor = Color.Black
					DockingPanel.BackColor = Color.Black
					MobilePreviewImage.Visible = PreviewPanel.Contains(VBrowser)
					PreviewPanel.BorderStyle = BorderStyle.Fixed3D
					PreviewPanel.Dock = DockStyle.None

					MobilePreviewImage.Size = GetMobilePreviewImageSize()
					MobilePreviewImage.Location = GetMobilePreviewImageLocation(pnlTopLiveControl)

					PreviewPanel.ClientSize = GetMobilePreviewPanelClientSize()
					PreviewPanel.Location = GetMobilePreviewPanelLocation(pnlTopLiveControl)

					' Real browser size (mobile emulated)
					pnlTopLiveControl_Resize(pnlTopLiveControl, Nothing)

				Case Else
					MobilePreviewImage.Visible = False
					PreviewPanel.BackColor = _originalBackgroundColor
					DockingPanel.BackColor = _originalBackgroundColor
					PreviewPanel.BorderStyle = BorderStyle.None
					PreviewPanel.Location = New Point(0, 0)
					PreviewPanel.Dock = DockStyle.Fill
			End Select
			lastDeviceSize = deviceSize
		End Sub

		Private Sub UpdateSize(Optional ByVal hideIfDifferentDeviceSize As Boolean = True)

			ForceSize(GetDeviceSize(), hideIfDifferentDeviceSize)

		End Sub

#End Region ' Sizes changing

#Region "Navigation and UI related to it"

		''' <summary>
		''' The first Replace turns any IGNOREWIDTH: back into WIDTH: so the second can mark every
		''' width uniformly without producing IGNOREIGNOREWIDTH:. A new WIDTH is then appended. For
		''' example, portrait full size gives "IGNOREWIDTH: 500px;WIDTH: 860px;" from "WIDTH:
		''' 500px;". Landscape uses 1370 (full) or 1132 px.
		''' </summary>
		Private Sub AdjustWidthForMobile(ByRef style As String, ByVal fullSize As Boolean)
			Dim width As Integer = 320
			style = style.Replace("IGNOREWIDTH:", "WIDTH:")
			style = style.Replace("WIDTH:", "IGNOREWIDTH:")
			If _isPortraitMobilePreview Then
				If (fullSize) Then
					width = 860
				Else
					width = 739
				End If
			Else
				If (fullSize) Then
					width = 1370
				Else
					width = 1132
				End If
			End If
			style = style & "WIDTH: " & width.ToString() & "px;"
		End Sub

		Private Sub AdjustMobilePageStyles(ByVal collection As HtmlElementCollection)
			Exit Sub
		End Sub

		''' <summary>
		''' Rewrites the markup of INPUT and A elements in place; other tags are untouched.
		''' </summary>
		Private Sub AdjustWebPageStyles(ByVal collection As HtmlElementCollection)
			If IsNothing(collection) Then
				Return
			End If

			Dim i As Integer
			Dim element As HtmlElement
			For i = 0 To collection.Count - 1
				element = collection.Item(i)

				If element.TagName = "INPUT" OrElse element.TagName = "A" Then
					Dim elementHtml As String = element.OuterHtml

					' change google map links to open in the same window
					If elementHtml.Contains("window.open(this.href") Then
						If elementHtml.Contains("maps.google.com/") OrElse elementHtml.Contains("maps.googleapis.com/") Then
							elementHtml = elementHtml.Replace("onclick=", "IGNOREonclick=")
							element.OuterHtml = elementHtml
							Continue For
						End If
					End If

					' The test requires "="window.open" after position 0, so a match at the very
					' start is skipped. Elements without "return false;" are left unchanged.
					If elementHtml.IndexOf("=""window.open") > 0 Then
						Dim closeIndex As Integer
						Dim pos As Integer = elementHtml.IndexOf("=""window.open")
						closeIndex = elementHtml.IndexOf("return false;")
						If closeIndex >= 0 Then
							' Splices a handle onto the popup so it can be reloaded. Example:
							' onclick="window.open('x');return false;" becomes
							' onclick="window.LANRODEXPopupWin=window.open('x');window.setTimeout('window.LANRODEXPopupWin.location.reload();',
							' 1720);return false;". Substring(pos + 2) starts just after the
							' opening quote.
							elementHtml = elementHtml.Substring(0, pos + 1) & """window.LANRODEXPopupWin=" & elementHtml.Substring(pos + 2, closeIndex - pos - 2) & "window.setTimeout('window.LANRODEXPopupWin.location.reload();', 1720);" & elementHtml.Substring(closeIndex)

							' For this selector, focus calls are redirected to the stored popup
							' handle.
							If elementHtml.IndexOf("LargeListSelector") >= 0 Then
								elementHtml = elementHtml.Replace(".focus();", ";window.LANRODEXPopupWin.focus();")
							End If

							element.OuterHtml = elementHtml
						End If
					End If
				End If

			Next

		End Sub

		''' <summary>
		''' Large layouts get zoom 1.0 and all others 0.35. With makeMinimalChanges, nothing is
		''' touched if the zoom is already at the target. In the small case, _skipMobileNesting
		''' becomes True when the page HTML contains "_editor_container" after its first character.
		''' Any failure renews the browser.
		''' </summary>
		Private Sub RestoreZoomLevel(Optional ByVal makeMinimalChanges As Boolean = False)
			Try
				Dim webViewZoomFactor As Double = 1.0
				If Not IsNothing(VBrowser) AndAlso Not IsNothing(VBrowser.AxWebBrowser2) Then
					webViewZoomFactor = VBrowser.AxWebBrowser2.WebView.ZoomFactor
					If GetDeviceSize() = DeviceSizeEnum.Large Then
						If makeMinimalChanges AndAlso webViewZoomFactor = 1.0 Then
							Return
						End If
						VBrowser.AxWebBrowser2.WebView.ZoomFactor = 1.0
					Else
						If makeMinimalChanges AndAlso webViewZoomFactor = 0.35 Then
							Return
						End If
						Dim jsCode As String = ""

						VBrowser.AxWebBrowser2.WebView.ZoomFactor = 0.35
						_skipMobileNesting = False
						If Not IsNothing(VBrowser.AxWebBrowser2.WebView.GetHtml()) Then
							_skipMobileNesting = VBrowser.AxWebBrowser2.WebView.GetHtml().IndexOf("_editor_container") > 0
						End If
						Try
							_alreadyMobileAdjusted = True
						Catch ex As Exception
						End Try
					End If
				End If
			Catch ex As Exception
				ForceRenew()
			End Try

		End Sub

		Private Sub stripURL(ByRef url As String)

			If IsNothing(url) Then
				url = ""
				Return
			End If

			url = HttpUtility.UrlDecode(url)

			' Replace '.master', '.ascx', '.aspx' suffixes by '.xml'
			url = url.Replace(".master", ".xml")
			url = url.Replace(".ascx", ".xml")
			url = url.Replace(".aspx", ".xml")
			url = url.Replace("/", "\")

			' Strip the query string, then keep the file name only
			Dim indexOf As Integer
			indexOf = url.IndexOf("?")
			If indexOf >= 0 Then
				url = url.Substring(0, indexOf)
			End If
			' Also cuts at "&", for URLs that carry parameters without a "?".
			indexOf = url.IndexOf("&")
			If indexOf >= 0 Then
				url = url.Substring(0, indexOf)
			End If
			indexOf = url.LastIndexOf("\")
			If indexOf >= 0 Then
				url = url.Substring(indexOf + 1)
			End If
		End Sub

		''' <summary>
		''' Check if we are at destination URL
		''' </summary>
		''' <returns></returns>
		''' <remarks>
		''' Returns True only when the layout file URL matches the
		''' requested URL we set using _URL, _LayoutFileUrl,
		''' or when the page was redirected to the sign-in page
		''' or to Default.xml.
		''' </remarks>
		Private Function areWeAtDestinationURL() As Boolean
			Dim layoutURL As String = _LayoutFileUrl
			Dim currentURL As String = _URL

			Dim signInURL As String = ""
			Dim mobileSignInURL As String = ""
			' If a sign-in page cannot be looked up, its value stays empty and the method carries
			' on.
			Try
				signInURL = ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Large)
				mobileSignInURL = ApplicationFunctions.GetSignInPage(DeviceSizeEnum.Small)
			Catch ex As Exception
			End Try

			stripURL(layoutURL)
			stripURL(currentURL)
			stripURL(signInURL)
			stripURL(mobileSignInURL)

			' Ignore Default.xml since several things could redirect there
			If (currentURL.ToLowerInvariant = "default.xml") Then
				' Lowercased, so "/Shared/" also matches. For example, a _URL of
				' ".../Default.aspx" counts as arrived, while ".../Shared/Default.aspx" falls
				' through to the normal comparisons.
				If Not _URL.ToLowerInvariant.IndexOf("/shared/") >= 0 Then
					Return True
				End If
			End If

			' Redirected URL.
			If layoutURL.ToLowerInvariant = signInURL.ToLowerInvariant OrElse layoutURL.ToLowerInvariant = mobileSignInURL.ToLowerInvariant Then
				Return True
			End If

			' Finally, compare the two URLs.
			Return (layoutURL.ToLowerInvariant = currentURL.ToLowerInvariant)
		End Function

		''' <summary>
		''' Names beginning "_temp" or equal to "blank" always count as arrived. Because url2 is
		''' passed ByVal, stripping it here leaves the caller's string unchanged.
		''' </summary>
		Private Function areWeAtDestinationURL(ByVal url2 As String) As Boolean
			Dim layoutURL As String = _LayoutFileUrl
			stripURL(layoutURL)
			stripURL(url2)

			If url2.ToLowerInvariant.StartsWith("_temp") OrElse url2.ToLowerInvariant = "blank" Then
				Return True
			End If

			Return (layoutURL.ToLowerInvariant = url2.ToLowerInvariant)
		End Function

#End Region ' Navigation and UI related to it

#End Region

		Friend Sub DockingPanel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DockingPanel.Click
		End Sub

	End Class

End Namespace
