' Implements the page-style step of the application wizard: three list boxes on a tab control
' (modern, modern grid, classic) let the user pick a theme, and a large preview image follows the
' pick. SelectedTheme is the hub of the step: the list and tab handlers write it, the setter syncs
' the lists and tabs back, and OnValidateStep checks licensing, framework, installed files and
' definition versions before the wizard may leave. ProcessThemeChangeSub, handed out as a
' delegate, applies a committed theme to the application on disk by copying theme files, replacing
' old style folders, writing the web.config pages theme and chart options and saving settings.
' SuccessfulProcessingCleanup then records the theme and raises change events for the other steps.
' The shared flags inInit, ForceChange and AppChangeTheme decide whether a selection change
' prompts the user and whether it changes the theme at all.
#Region "Imports Directives"
Imports GalvaVik.Designer
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Imports GalvaVik.Designer.Logging

Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.Cdf

#End Region

Namespace DesignerUI
''' <summary>
''' Wizard step whose state lives in _currentlySelectedTheme plus the selection of three list boxes;
''' code outside the step reads and writes the theme through SelectedTheme and ChangeTheme rather
''' than through the lists.
''' </summary>
Friend Class PageStyleStep
    Inherits BaseAppWizardStep

#Region "Member variables"

    ''' <summary>
    ''' Location key passed to every Tracking.SaveTrack call in this step, so tracked back, next,
    ''' error and reply entries can be attributed to this step.
    ''' </summary>
    Private Shared myLocation As String = "PageStyleStep"

    'Current set of columns
    Private _currentNumberOfColumns As Integer = 0

    'New project: the initial theme was blank
    'Edit project: the initial theme was the theme of that app
    Private _initialTheme As String = ""

    'True if selected theme is licensed theme
    Private _isCurrentThemeAvl As Boolean = True

    ''' <summary>
    ''' Set by the list and tab handlers whenever they change the theme; OnValidateStep then
    ''' rebuilds Step3's record and table panel templates for the new theme and clears it.
    ''' </summary>
    Private _ThemeChanged As Boolean = False

    Private Const SP_APP As String = "SharePoint Application"
    Private Const WEB_APP As String = "Web Application"

    ''' <summary>
    ''' True while OnShowStep runs; the selection handlers then neither prompt nor change the theme,
    ''' so filling and preselecting the lists in Initialize does not count as a user choice.
    ''' </summary>
    Private inInit As Boolean = False

    ''' <summary>
    ''' Makes GetAllMissingThemeImages act once per instance; it is cleared after the first call
    ''' whether or not anything was missing, declined or downloaded.
    ''' </summary>
    Private _askForDownload As Boolean = True
    ''' <summary>
    ''' Failure budget for one download run, converted with CInt when passed to
    ''' UpdateAllDesignerBigThumbnails; once that many themes have failed, the remaining ones are
    ''' not attempted and are reported as failed.
    ''' </summary>
    Private _maxDownloadFailAllowed As Object = 5

    ''' <summary>
    ''' Theme names checked for missing preview images; if it is still Nothing when
    ''' GetAllMissingThemeImages runs it is filled from _allDesignerThemes, so a caller may set it
    ''' beforehand to check a different set.
    ''' </summary>
    Public OriginalThemeSet As ArrayList

    ''' <summary>
    ''' Default set of theme names used only to seed OriginalThemeSet; the list boxes are built from
    ''' SharedUtils.GetAvailableThemes, not from this array.
    ''' </summary>
    Private _allDesignerThemes As String() = {"Adams", "Alps", "Amarone", "Amarone Grid", "Andes", "Annapurna", "Appalachian", "Baker", _
                                              "Blue Ridge", "Cabernet", "Cabernet 2012", "Cabernet Grid", "Cascade", "Chablis", "Champagne", _
                                              "Champagne Grid", "Chardonnay", "Chardonnay Grid", "Denali", "Diablo", "Eiger", "Elbert", "Everest", _
                                              "Fuji", "Hamilton", "Himalaya", "Inherited", "Inherited2010", "Kilauea", "Kilimanjaro", "Malbec", _
                                              "Malbec Grid", "Mana", "Matterhorn", "McKinley", "Mount Redmond", "Pinot Grigio", "Pinot Grigio Grid", _
                                              "Pompeii", "Rainier", "Riesling", "Riesling Grid", "Rockies", "Sauternes", "Sauternes Grid", "Shasta", _
                                              "Sierra", "Sinai", "Syrah", "Syrah Grid", "Tempranillo", "Tempranillo Grid", "Tequila", "Vanilla", _
                                              "Vinho Verde", "Vinho Verde Grid", "Water", "Water Grid", "White", "Zinfandel", "Zinfandel Grid"}

#End Region

#Region "Constructor"

    ''' <summary>
    ''' IsEditMode is set after InitializeComponent; it later decides which tab pages are enabled,
    ''' whether the SelectedTheme setter locks the theme family, and which copy and chart steps
    ''' ProcessThemeChangeSub runs.
    ''' </summary>
    Friend Sub New(ByVal editMode As Boolean)
        MyBase.New()
        InitializeComponent()
        IsEditMode = editMode
        ' The designer-created step description panel is taken out of the control tree, so this
        ' step shows only the tab control and the preview.
        Me.Controls.Remove(pnlStepDescription)
    End Sub

#End Region

    'default theme is Riesling
    Public Const DEFAULT_THEME As String = "Riesling"

    ''' <summary>
    ''' Signature used to hand ProcessThemeChangeSub to other code; the BuildStatusDialog argument
    ''' may be Nothing, in which case no status messages are shown during the copy.
    ''' </summary>
    Public Delegate Sub ProcessThemeChangeDelegate(ByVal buildDlg As BuildStatusDialog)

#Region "Properties"

    ''' <summary>
    ''' Returns the list box on the visible tab: index 0 gives the modern list, 1 the modern grid
    ''' list, any other index the classic list. Resize, validation focus, the setter and the tab
    ''' handler all act through this, so they always follow whichever tab is current.
    ''' </summary>
    Friend ReadOnly Property lbStyles() As ListBox
        Get
            If Me.TabControl1.SelectedIndex = 0 Then
                Return Me.lbModernStyles
            Else
                If Me.TabControl1.SelectedIndex = 1 Then
                    Return Me.lbModernGridStyles
                Else
                    Return Me.lbClassicStyles
                End If

            End If
        End Get
    End Property

    ''' <summary>
    ''' Hands out ProcessThemeChangeSub as a delegate so whoever drives the build can run the theme
    ''' change, with or without a status dialog.
    ''' </summary>
    Friend ReadOnly Property ProcessThemeChange() As ProcessThemeChangeDelegate
        Get
            Return AddressOf ProcessThemeChangeSub
        End Get
    End Property


    'Theme treated as a physical property of the application
    Friend Property SelectedTheme() As String
        Get
            ' Until a theme is stored, the getter derives one on each read without caching it: the
            ' Theme option of the application settings for the large device size, or the
            ' designer's default theme when that option is Nothing or blank.
            If _currentlySelectedTheme = "" Then 'Page style step is not initialized yet
                Dim appWiz As AppWizard = Wizard
                Dim theme As String = CStr(appWiz.AISettings.GetOptionValue("Theme", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
                If theme Is Nothing OrElse theme.Trim() = "" Then
                    theme = DesignerSettings.Current.Theme
                End If

                Dim found As Boolean = False
                Dim themeName As String
                'check if theme is available
                For Each themeName In SharedUtils.GetAvailableThemeNames(False, SharedUtils.themeFamilyStyle.All)
                    If theme = themeName Then
                        found = True
                        Exit For
                    End If
                Next
                Return theme
            End If
            Return _currentlySelectedTheme
        End Get
        Set(ByVal value As String)
            Dim newFamily As String
            ' In edit mode the theme may not cross between modern and classic families: with a
            ' modern root a non-modern request becomes DEFAULT_THEME, with a classic root a modern
            ' request becomes "Mana". For example, asking for a classic theme while editing a
            ' modern app stores "Riesling".
            If IsEditMode Then
                If SharedUtils.IsModernFamily() Then
                    If Not SharedUtils.IsModernFamily(value) Then
                        value = DEFAULT_THEME ' make sure that we aren't trying to lookup a non-modern theme for a modern theme.
                    End If
                Else
                    If SharedUtils.IsModernFamily(value) Then
                        value = "Mana" ' make sure that we aren't trying to lookup a modern theme from classic root theme family.
                    End If
                End If
            End If

            ' Assigning the value already stored does nothing and leaves ShouldValidate alone; any
            ' real change marks the step so OnValidateStep runs its checks before the wizard can
            ' leave.
            If value = _currentlySelectedTheme Then
                Return
            Else
                ' initiate validation code
                ShouldValidate = True
            End If

            Dim wiz As AppWizard = Wizard

            ' While the wizard is finishing, only the stored value changes; lists, tabs and the
            ' preview are left untouched.
            If wiz.IsFinishRunning Then
                _currentlySelectedTheme = value
            Else

                ' The lists show "SharePoint 2007" and "SharePoint 2010" for the internal names
                ' "Inherited" and "Inherited2010", so the lookup must use the display form.
                newFamily = value
                If newFamily = "Inherited" Then
                    newFamily = "SharePoint 2007"
                ElseIf newFamily = "Inherited2010" Then
                    newFamily = "SharePoint 2010"
                End If

                ' With empty lists, for instance before Initialize has filled them, list syncing
                ' is skipped and the value is stored directly.
                If Me.lbStyles.Items.Count > 0 Then
                    Dim newIndex As Integer
                    newIndex = Me.lbStyles.Items.IndexOf(newFamily)
                    ' When the name is not on the current tab, the tab is switched: from 0 or 1 to
                    ' 2 (2 - 0 and 3 - 1 both give 2), and from 2 to 0 if the modern list holds
                    ' the name, otherwise to 1. For example, a name found only in the modern grid
                    ' list, asked for while the classic tab shows, moves the tab to 1.
                    If newIndex < 0 Then
                        If Me.TabControl1.SelectedIndex = 0 Then
                            Me.TabControl1.SelectedIndex = 2 - Me.TabControl1.SelectedIndex
                        Else
                            If (Me.TabControl1.SelectedIndex = 1) Then
                                Me.TabControl1.SelectedIndex = 3 - Me.TabControl1.SelectedIndex
                            Else
                                Dim listIndex As Integer = -1
                                listIndex = Me.lbModernStyles.Items.IndexOf(newFamily)
                                If (listIndex <> -1) Then
                                    Me.TabControl1.SelectedIndex = Me.TabControl1.SelectedIndex - 2
                                Else
                                    Me.TabControl1.SelectedIndex = Me.TabControl1.SelectedIndex - 1
                                End If
                            End If
                        End If


                        ' If the name is still not on the newly chosen tab, the setter returns
                        ' without storing it, so _currentlySelectedTheme keeps the previous theme
                        ' even though ShouldValidate has already been set.
                        newIndex = Me.lbStyles.Items.IndexOf(newFamily)
                        If newIndex < 0 Then
                            Return
                        End If
                    End If
                    Me.lbStyles.SelectedIndex = newIndex
                End If

                ' Stored only after the list selection is in place; this second lookup uses the
                ' internal name, so it only matches themes whose internal and display names agree.
                _currentlySelectedTheme = value
                If (Me.lbStyles.Items.IndexOf(value) >= 0) Then
                    Me.lbStyles.SelectedIndex = Me.lbStyles.Items.IndexOf(value)
                End If
                ' The preview is looked up by _currentlySelectedTheme, so it has to be refreshed
                ' after the value is stored.
                UpdateBigThumbnail()

            End If
        End Set
    End Property

    ''' <summary>
    ''' Deal with the situation where you want the style copy to happen silently
    ''' with no dialog popping up where the user gets to decide wich if he could not
    ''' change a theme automatically due to read only files.
    ''' </summary>
    ''' <param name="newTheme">The new theme to select</param>
    ''' <remarks></remarks>
    Public Sub ChangeTheme(ByVal newTheme As String)
        ' AppChangeTheme tells the selection handlers the change comes from code: they skip the
        ' confirmation prompt, clear DesignerSettings.PropertyChanged and reset the flag.
        AppChangeTheme = True
        SelectedTheme = newTheme
        ' The theme is read back because the setter may substitute another one in edit mode, or
        ' keep the old one when the name is on no list.
        newTheme = SelectedTheme

        'SharePoint 2007
        If newTheme = "Inherited" Then
            newTheme = "SharePoint 2007"
        ElseIf newTheme = "Inherited2010" Then
            newTheme = "SharePoint 2010"
        End If

        Dim newIndex As Integer
        ' Selects the name in whichever list holds it and shows that tab; ShouldValidate is set
        ' only when a selection actually moves. The modern list is checked first, and only when it
        ' lacks the name are the grid and classic lists tried.
        newIndex = Me.lbModernStyles.Items.IndexOf(newTheme)
        If (newIndex >= 0) Then
            If (Not Me.lbModernStyles.SelectedIndex = newIndex) Then
                ShouldValidate = True
                Me.lbModernStyles.SelectedIndex = newIndex
                Me.TabControl1.SelectedIndex = 0
            End If
        Else
            newIndex = Me.lbModernGridStyles.Items.IndexOf(newTheme)
            If (newIndex >= 0) Then
                If (Not Me.lbModernGridStyles.SelectedIndex = newIndex) Then
                    ShouldValidate = True
                    Me.lbModernGridStyles.SelectedIndex = newIndex
                    Me.TabControl1.SelectedIndex = 1
                End If
            End If

            newIndex = Me.lbClassicStyles.Items.IndexOf(newTheme)
            If (newIndex >= 0) Then
                If (Not Me.lbClassicStyles.SelectedIndex = newIndex) Then
                    ShouldValidate = True
                    Me.lbClassicStyles.SelectedIndex = newIndex
                    Me.TabControl1.SelectedIndex = 2
                End If
            End If

        End If

    End Sub



#End Region

#Region "Theme images download"

    ''' <summary>
    ''' Asks once whether to download preview images that are missing locally, then reports how many
    ''' of them could not be fetched.
    ''' </summary>
    Friend Sub GetAllMissingThemeImages()
        If _askForDownload Then
            If IsNothing(OriginalThemeSet) Then
                OriginalThemeSet = New ArrayList(_allDesignerThemes)
            End If
            ' The names returned for OriginalThemeSet with the extra flag are the ones the prompt
            ' counts as missing; an empty result ends the method with no dialog.
            Dim missingThemes() As String = SharedUtils.GetAvailableThemeNames(False, SharedUtils.themeFamilyStyle.All, True, OriginalThemeSet)
            If missingThemes.Count() > 0 Then
                Dim failedThemes As ArrayList
                Dim message As String
                Dim answer As DialogResult
                Dim verb As String = "is "
                Dim suffix As String = "."
                ' Wording follows the count: 1 gives "There is 1 missing page layout preview
                ' image.", 3 gives "There are 3 missing page layout preview images.".
                If missingThemes.Count() > 1 Then
                    verb = "are "
                    suffix = "s."
                End If
                Dim oldCursor As Cursor
                message = "There " & verb & CStr(missingThemes.Count()) & " missing page layout preview image" & suffix & vbCrLf & vbCrLf & "Download now?"
                answer = MessageBox.Show(message, "Page Layout Images Are Missing", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                ' Starts empty, so answering No, or an exception thrown during the download run,
                ' leads to no failure message.
                failedThemes = New ArrayList()
                If answer = DialogResult.Yes Then
                    ' The previous cursor is restored in Finally, so the wait cursor never
                    ' outlives the download run.
                    oldCursor = Me.Cursor
                    Try
                        Me.Cursor = Cursors.WaitCursor
                        failedThemes = UpdateAllDesignerBigThumbnails(missingThemes, CInt(_maxDownloadFailAllowed))
                    Catch ex As Exception
                    Finally
                        Me.Cursor = oldCursor
                    End Try
                End If
                ' All failures are reported as a single count with advice to retry or install the
                ' Extended Page Styles.
                If failedThemes.Count > 0 Then
                    suffix = "."
                    If failedThemes.Count > 1 Then
                        suffix = "s."
                    End If
                    message = "Designer was not able to download " & CStr(failedThemes.Count) & " image" & suffix & " Please try again later or install the Extended Page Styles."
                    MessageBox.Show(message, "Page Layout Images Are Missing", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
            _askForDownload = False
        End If
    End Sub

    ''' <summary>
    ''' Downloads one image to fileName and decides success by inspecting the file on disk
    ''' afterwards, not only by whether the transfer ran without error.
    ''' </summary>
    Private Function DownloadRemoteImageFile(ByVal webaddr As String, ByVal fileName As String) As Boolean
        Dim contentLength As Integer
        Dim success As Boolean = False
        ' Raises the process-wide default connection limit before every download; it applies to
        ' HTTP service points created afterwards, not only to this client.
        ServicePointManager.DefaultConnectionLimit = 200
        contentLength = 0
        Try
            ' The client and response stream are disposed by Using even if the copy throws; any
            ' exception only sets success False, and the file check below still has the last word.
            Using client As New CustomWebClient()
                Using responseStream As Stream = client.OpenRead(webaddr)
                    ' A missing or non-numeric Content-Length leaves contentLength at 0, which
                    ' turns the size check below into a plain existence check.
                    Integer.TryParse(client.ResponseHeaders("Content-Length"), contentLength)
                    Dim contentType As String = client.ResponseHeaders("Content-Type")
                    ' Only responses whose Content-Type starts with "image" in any case are
                    ' written; any other response, such as an error page, creates no file.
                    If contentType.StartsWith("image", StringComparison.OrdinalIgnoreCase) Then
                        Using fileStream As FileStream = File.Create(fileName)
                            responseStream.CopyTo(fileStream)
                        End Using
                        success = True
                    Else
                        contentLength = 0
                    End If
                End Using
            End Using
        Catch ex As WebException
            success = False
        Catch ex As Exception
            success = False
        End Try
        ' A file shorter than the advertised length is deleted as a partial download and counts as
        ' failure. For example, Content-Length 20480 with 12000 bytes written deletes the file and
        ' returns False; without a length header any file present at fileName returns True.
        If File.Exists(fileName) Then
            Dim fi As New FileInfo(fileName)
            success = True
            If fi.Length < contentLength Then
                fi.Delete()
                success = False
            End If
        Else
            success = False
        End If
        Return success
    End Function

#End Region

#Region "Override: Public members"
    ''' <summary>
    ''' Prepares the step each time it is shown. InitializeTree chooses the tab before Initialize
    ''' runs, because Initialize reads the selected tab to decide which pages stay enabled in edit
    ''' mode.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        Try
            MyBase.OnShowStep(e)
            inInit = True

            Dim appWiz As AppWizard = Wizard

            InitializeTree()

            Initialize()
            appWiz.lmsg.Visible = False
            appWiz.lblSupportLink.Visible = True

            ' A new app with no theme on the wizard gets DEFAULT_THEME, but only if that theme is
            ' loaded; otherwise the current value stays.
            If appWiz.SelectedTheme = "" Then
                If SharedUtils.IsThemeLoaded(DEFAULT_THEME) Then
                    SelectedTheme = DEFAULT_THEME
                End If
            End If
            ' The preview is refreshed after the lists are filled so it matches the theme
            ' InitializeTree settled on.
            UpdateBigThumbnail()

            Me.TabControl1.Focus()

        Catch ex As Exception
            ' Failures are shown to the user instead of propagating; inInit is cleared in Finally
            ' so the selection handlers work normally again.
            WizardUtils.ShowError(Wizard.Parent, "Application Wizard", ex.Message)
        Finally
            inInit = False
        End Try
    End Sub

    ''' <summary>
    ''' Backing store of SelectedTheme; while it is empty the getter falls back to the application
    ''' and designer settings.
    ''' </summary>
    Private _currentlySelectedTheme As String = ""

    ''' <summary>
    ''' Chooses the tab matching the current theme and pins that theme into _currentlySelectedTheme,
    ''' so later reads no longer come from settings. Any exception is swallowed and leaves the tab
    ''' and field as they were.
    ''' </summary>
    Private Sub InitializeTree()
        Try

            ' Set the selected tree node correctly.
            Try
                Dim appType As SharedUtils.ApplicationProjectType

                ' An empty theme here means the stored value, the app setting and the designer
                ' default are all blank. SharePoint apps then get "Inherited" or "Inherited2010"
                ' by SharePoint type, every other app type gets DEFAULT_THEME; other SharePoint
                ' types leave the field unchanged.
                If Me.SelectedTheme = "" Then
                    ' This is the first time for a given app -- open up a
                    ' view corresponding to the default theme for the 
                    ' current app type
                    'In case of sharepoint, pick the right theme corresponding to the type of share point.
                    Dim appWiz As AppWizard = Wizard
                    appType = appWiz.AISettings.GetAppType()
                    Select Case appType
                        Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                            Select Case appWiz.AISettings.GetSPType()
                                Case SharedUtils.SharePointType.SP2007
                                    Me._currentlySelectedTheme = "Inherited"
                                Case SharedUtils.SharePointType.SP2010
                                    Me._currentlySelectedTheme = "Inherited2010"
                            End Select
                        Case Else
                            Me._currentlySelectedTheme = DEFAULT_THEME
                    End Select

                End If
                ' Modern grid themes go to tab 1, other modern themes to tab 0 and everything else
                ' to the classic tab 2, the same mapping lbStyles uses.
                If SharedUtils.IsModernFamily(Me.SelectedTheme) Then
                    If SharedUtils.IsModernGrid(Me.SelectedTheme) Then
                        ' Show the 'Modern Grid' page
                        Me.TabControl1.SelectedIndex = 1
                    Else
                        Me.TabControl1.SelectedIndex = 0
                    End If

                Else
                    ' Show the 'Classic' node
                    Me.TabControl1.SelectedIndex = 2
                End If
                ' Writing the field directly bypasses the setter, so no list selection, validation
                ' flag or preview update happens here.
                Me._currentlySelectedTheme = Me.SelectedTheme

            Catch ex As Exception
            End Try

        Finally
        End Try
    End Sub


    Protected Overrides Sub OnBack()
        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Back, "")
        MyBase.OnBack()
    End Sub
    ''' <summary>
    ''' The theme is tracked after the base call; OnBack tracks before its base call and with an
    ''' empty value.
    ''' </summary>
    Protected Overrides Sub OnNext()
        MyBase.OnNext()
        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Next, Me.SelectedTheme)
    End Sub
#End Region

#Region "Override: Private members"

    Private Sub RestoreFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsNothing(Me.ParentForm) Then
            Return
        End If
    End Sub
    ''' <summary>
    ''' Fills and preselects the three lists and sizes the step, returning False after tracking and
    ''' showing an error when anything throws. It is called only from OnShowStep, so inInit is True
    ''' throughout and the selection changes made here do not alter the theme.
    ''' </summary>
    Private Function Initialize() As Boolean
        Dim appWiz As AppWizard
        Dim selectedThemeFamily As PageStyleItem = Nothing

        Initialize = True
        Try

            Wizard.Cursor = Cursors.WaitCursor
            Me.SuspendLayout()

            ' In edit mode only the pages of the current family can be used: tabs 0 and 1 for
            ' modern, tab 2 for classic, matching the family lock in the SelectedTheme setter. New
            ' apps enable all three pages.
            Me.pageModern.Enabled = (Not Me.IsEditMode OrElse Me.TabControl1.SelectedIndex = 0 OrElse Me.TabControl1.SelectedIndex = 1)
            Me.pageModernGrid.Enabled = (Not Me.IsEditMode OrElse Me.TabControl1.SelectedIndex = 0 OrElse Me.TabControl1.SelectedIndex = 1)
            Me.pageClassic.Enabled = (Not Me.IsEditMode OrElse Me.TabControl1.SelectedIndex = 2)
            ' Lists are rebuilt only on the first visible show or after ForceInitialize was set,
            ' for example by ShouldEntityChangeForceReinitalize; otherwise existing items and
            ' selections are kept.
            If (Not Me.IsVisibleOnce OrElse Me.ForceInitialize) Then
                If Me.Visible Then
                    Dim theme As String = ""
                    theme = Me.SelectedTheme
                    'Store initial theme when we save it for validate
                    Me._initialTheme = Me.SelectedTheme

                    Dim arThemes_modern() As ThemeProperties
                    If (True) Then
                        Me.lbModernStyles.SuspendLayout()
                        Me.lbModernStyles.Items.Clear()

                        ' One fetch of modern themes feeds two lists split by IsModernGrid, so
                        ' each modern theme appears in exactly one of them.
                        arThemes_modern = SharedUtils.GetAvailableThemes(theme, False, SharedUtils.themeFamilyStyle.Modern)
                        Dim themeModern As ThemeProperties
                        For Each themeModern In arThemes_modern
                            If Not SharedUtils.IsModernGrid(themeModern.ThemeName) Then
                                Me.lbModernStyles.Items.Add(themeModern.ThemeName)
                            End If
                        Next

                        ' Each list resumes layout without forcing it; the step's
                        ' ResumeLayout(True) near the end lays out once for all three.
                        Me.lbModernStyles.ResumeLayout(False)
                    End If

                    If (True) Then
                        Me.lbModernGridStyles.SuspendLayout()
                        Me.lbModernGridStyles.Items.Clear()

                        Dim themeModern As ThemeProperties
                        For Each themeModern In arThemes_modern
                            If SharedUtils.IsModernGrid(themeModern.ThemeName) Then
                                Me.lbModernGridStyles.Items.Add(themeModern.ThemeName)
                            End If
                        Next

                        Me.lbModernGridStyles.ResumeLayout(False)
                    End If

                    If (True) Then
                        Me.lbClassicStyles.SuspendLayout()
                        Me.lbClassicStyles.Items.Clear()

                        ' Classic entries are listed under display names: "Inherited" as
                        ' "SharePoint 2007" and "Inherited2010" as "SharePoint 2010"; the modern,
                        ' classic and tab handlers map them back before assigning SelectedTheme.
                        Dim arThemes() As ThemeProperties = SharedUtils.GetAvailableThemes(theme, False, SharedUtils.themeFamilyStyle.Classic)
                        Dim themeClassic As ThemeProperties
                        For Each themeClassic In arThemes
                            If (themeClassic.ThemeName = "Inherited") Then
                                Me.lbClassicStyles.Items.Add("SharePoint 2007")
                            Else
                                If (themeClassic.ThemeName = "Inherited2010") Then
                                    Me.lbClassicStyles.Items.Add("SharePoint 2010")
                                Else
                                    Me.lbClassicStyles.Items.Add(themeClassic.ThemeName)
                                End If
                            End If
                        Next

                        Me.lbClassicStyles.ResumeLayout(False)
                    End If

                    Dim newFamily As String = Me.SelectedTheme
                    If (newFamily = "Inherited") Then
                        newFamily = "SharePoint 2007"
                    Else
                        If (newFamily = "Inherited2010") Then
                            newFamily = "SharePoint 2010"
                        End If
                    End If
                    ' Every non-empty list gets a selection even when the theme is not on it: the
                    ' first item for the two modern lists, and for the classic list the most
                    ' recently chosen classic theme, or its first item when that is absent.
                    ' Switching tabs later therefore always lands on a selected entry.
                    If Me.lbModernStyles.Items.IndexOf((newFamily)) >= 0 Then
                        Me.lbModernStyles.SelectedIndex = Me.lbModernStyles.Items.IndexOf(newFamily)
                    Else
                        If Me.lbModernStyles.Items.Count > 0 Then
                            Me.lbModernStyles.SelectedIndex = 0
                        End If
                    End If

                    If Me.lbModernGridStyles.Items.IndexOf((newFamily)) >= 0 Then
                        Me.lbModernGridStyles.SelectedIndex = Me.lbModernGridStyles.Items.IndexOf(newFamily)
                    Else
                        If Me.lbModernGridStyles.Items.Count > 0 Then
                            Me.lbModernGridStyles.SelectedIndex = 0
                        End If
                    End If

                    If Me.lbClassicStyles.Items.IndexOf((newFamily)) >= 0 Then
                        Me.lbClassicStyles.SelectedIndex = Me.lbClassicStyles.Items.IndexOf(newFamily)
                    Else
                        If Me.lbClassicStyles.Items.Count > 0 Then
                            Dim classicIndex As Integer = Me.lbClassicStyles.Items.IndexOf(Me._mostRecentClassicTheme)
                            If classicIndex < 0 Then
                                classicIndex = 0
                            End If
                            Me.lbClassicStyles.SelectedIndex = classicIndex
                        End If
                    End If

                    ' Marks the lists as built so later shows skip the rebuild until
                    ' ForceInitialize is set again.
                    Me.IsVisibleOnce = True
                    Me.ForceInitialize = False
                End If
            End If

            appWiz = Wizard
            ' When an existing app is being edited, Finish is enabled from this step.
            If Not appWiz.CreatingNewApp Then
                Me.Wizard.FinishEnabled = True
            End If

            ' Runs the resize logic once so the visible list fits the step before layout resumes.
            MyBase_Resize(Nothing, Nothing)

            Me.ResumeLayout(True)

            If Not IsNothing(selectedThemeFamily) Then
                UpdateThemeMsg(selectedThemeFamily)
            End If

            UpdateBigThumbnail()

        Catch ex As Exception

            Dim message As String
            message = "Failed to display themes. " + ex.Message

            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, message)
            WizardUtils.ShowError(Wizard.Parent, "Application Wizard", message)
            Initialize = False
        Finally
            ' The wait cursor set at the start is reset here in every case, including after an
            ' error.
            Wizard.Cursor = Cursors.Default
        End Try
    End Function


    ''' <summary>
    ''' Fits the visible list and the tab control to their containers. For example, a step 400 high
    ''' with the list's Top at 50 gives a list 332 high, and a parent 500 high and 600 wide gives a
    ''' tab control 486 high and 580 wide placed at (0, 7). Only the list on the current tab is
    ''' resized, because lbStyles follows the selected tab.
    ''' </summary>
    Private Sub MyBase_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        Me.SuspendLayout()

        Dim currentSize As Drawing.Size = Me.lbStyles.Size
        currentSize.Height = Me.Height - Me.lbStyles.Top - 18

        Me.lbStyles.Size = currentSize


        Dim currentTabSize As Drawing.Size = Me.TabControl1.Size
        currentTabSize.Height = Me.TabControl1.Parent.Height - 14
        currentTabSize.Width = Me.TabControl1.Parent.Width - 20

        Me.TabControl1.Size = currentTabSize

        Dim currentTabloc As Drawing.Point = Me.TabControl1.Location
        currentTabloc.X = 0
        currentTabloc.Y = 7

        Me.TabControl1.Location = currentTabloc

        Me.RestoreFocus(Nothing, Nothing)

        Me.lbClassicStyles.Margin = New System.Windows.Forms.Padding(15)
        Me.lbModernGridStyles.Margin = New System.Windows.Forms.Padding(15)
        Me.lbModernStyles.Margin = New System.Windows.Forms.Padding(15)

        Me.ResumeLayout(False)

    End Sub

    Private Sub pbTheme_DoubleClick(ByVal sender As PageStyleItem)
        OnNext()

    End Sub

    Private Function IsThemeMatch(ByVal themeItem As PageStyleItem) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Resets the wizard's message line, then under a Trial license shows that an
    ''' Enterprise-edition theme is unavailable and hides the support link. The theme's Available
    ''' flag becomes _isCurrentThemeAvl, which OnValidateStep consults before letting the user
    ''' leave.
    ''' </summary>
    Private Sub UpdateThemeMsg(ByVal themeItem As PageStyleItem)
        Dim appWiz As AppWizard = Wizard
        appWiz.lblSupportLink.Visible = True
        appWiz.lmsg.Text = ""
        appWiz.lmsg.Visible = False
        Dim productLevel As String = LicenseFeatures.GetProductLevel()
        If productLevel = LicenseFeatures.Levels.Enterprise Then
            appWiz.lblSupportLink.Visible = True
            appWiz.lmsg.Visible = False
        ElseIf productLevel = LicenseFeatures.Levels.Trial AndAlso themeItem.Edition = LicenseFeatures.Levels.Enterprise Then
            appWiz.lmsg.Text = themeItem.ThemeName + " is not available in Trial version GalvaVik Designer."
            appWiz.lblSupportLink.Visible = False
            appWiz.lmsg.Visible = True
        End If
        _isCurrentThemeAvl = themeItem.Available
    End Sub

    ''' <summary>
    ''' Shows the preview of the stored theme: the name is matched case-insensitively against the
    ''' available themes, and when nothing matches the previous image stays.
    ''' </summary>
    Private Sub UpdateBigThumbnail()

        Dim themes() As ThemeProperties = SharedUtils.GetAvailableThemes(Me.SelectedTheme, False, SharedUtils.themeFamilyStyle.All)

        Dim theme As ThemeProperties
        For Each theme In themes
            If String.Equals(theme.ThemeName, Me._currentlySelectedTheme, StringComparison.InvariantCultureIgnoreCase) Then

                Dim imageUrl = theme.ThemeImageURL
                ' Image.FromFile keeps the file open for the image's lifetime, so the replaced
                ' image is disposed to release it; disposing only after the new image is assigned
                ' keeps the picture box from ever holding a disposed image.
                Dim largeImage = Drawing.Image.FromFile(imageUrl)
                Dim oldImage As Drawing.Image = imgPage.Image
                imgPage.Image = largeImage
                If oldImage IsNot Nothing Then
                    oldImage.Dispose()
                End If
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Downloads each theme's preview image to its local path and returns the themes that failed.
    ''' Once failures reach maxfail, every remaining theme is added to the result without an
    ''' attempt: with maxfail 5 and 8 themes whose first 5 fail, themes 6 to 8 are skipped and all 8
    ''' names are returned.
    ''' </summary>
    Private Function UpdateAllDesignerBigThumbnails(ByVal designerThemes() As String, ByVal maxfail As Integer) As ArrayList

        Dim missingListFiles As New ArrayList
        Dim failFlag As Boolean = False
        For Each theme As String In designerThemes

            Dim localpath As Object = SharedUtils.GetThemeThumbnailLocalPath(theme)

            'create the directory in case it did not exist
            Dim fi As FileInfo = New FileInfo(CStr(localpath))
            ' The target folder is created first because File.Create in DownloadRemoteImageFile
            ' does not create directories; this happens even for themes that are then skipped.
            If Not System.IO.Directory.Exists(fi.DirectoryName) Then
                System.IO.Directory.CreateDirectory(fi.DirectoryName)
            End If

            Dim webpath As String = SharedUtils.GetThemeThumbnailRemotePath(theme)
            ' failFlag stays True once set, so skipping continues for every later theme in the
            ' array.
            If failFlag OrElse missingListFiles.Count >= maxfail Then
                failFlag = True
                missingListFiles.Add(theme)
            Else
                Dim bSuccess As Boolean = DownloadRemoteImageFile(webpath, CStr(localpath))
                If bSuccess Then
                    ' A reported success still counts as failed if the file is not present
                    ' afterwards.
                    If File.Exists(CStr(localpath)) Then
                    Else
                        missingListFiles.Add(theme)
                    End If
                Else
                    missingListFiles.Add(theme)
                End If
            End If
        Next

        Return missingListFiles
    End Function

#End Region


#Region "Theme name changed event"

    ''' <summary>
    ''' Applies the selected theme to the application on disk. The main work runs when the theme
    ''' differs from the one the predefined page manager held, or when any required BaseStyles.css
    ''' is missing; it copies theme files, replaces the old style folders, writes the web.config
    ''' pages theme and saves the theme to app settings. Cleanup, project image references and the
    ''' preview refresh run whenever nothing has thrown.
    ''' </summary>
    Private Sub ProcessThemeChangeSub(ByVal buildDlg As BuildStatusDialog)
        Dim columns As List(Of String)
        Dim appType As SharedUtils.ApplicationProjectType
        Dim oldTheme As String
        Dim newTheme As String
        Dim appWiz As AppWizard

        Dim errors As New List(Of String)
        appWiz = Wizard
        Dim predefinedMgr As PredefinedPageManger = appWiz.PredefinedMgr

        ' -----------------------------------------------------------------------------------
        ' Preserve all of the data that we will need before we update the theme. Updating
        ' the theme resets all the data back to default
        ' -----------------------------------------------------------------------------------
        newTheme = Me.SelectedTheme
        ' The old theme and right-to-left flag must be captured before UpdateTheme, which resets
        ' the manager's data to the new theme's defaults.
        oldTheme = predefinedMgr.ApplicationTheme
        Dim initialIsRightToLeftLanguage As Boolean = appWiz.IsRightToLeftLanguage

        ' -----------------------------------------------------------------------------------
        ' OK. Now lets update the theme in the Predefined Manager
        ' -----------------------------------------------------------------------------------
        predefinedMgr.UpdateTheme(newTheme)

        ' For new apps with a menu template of either size, the SetLanguage page's menu is
        ' adjusted; a returned path means that file could not be written and joins the list shown
        ' in the overwrite dialog.
        If Not IsEditMode Then
            If predefinedMgr.MenuBuilder(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large).MenuTemplate IsNot Nothing OrElse predefinedMgr.MenuBuilder(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small).MenuTemplate IsNot Nothing Then
                Dim cdfPath As String = UpdateSetLanguagePageMenu(predefinedMgr)
                If Not (cdfPath Is Nothing OrElse cdfPath.Trim = "") Then
                    errors.Add(cdfPath)
                End If
            End If
        End If

        columns = New List(Of String)
        ' A multi-colour theme keeps one style folder per colour, so each colour's folder is
        ' checked; any other theme has a single folder named after itself.
        If SharedUtils.IsCameleonTheme(newTheme) Then
            columns = SharedUtils.GetCameleonThemeColors(newTheme)

        Else
            columns.Add(newTheme)
        End If

        ' badColumn starts True and turns False as soon as one folder lacks BaseStyles.css; a
        ' False value forces the copy below even when the theme did not change, so missing style
        ' files are restored.
        Dim badColumn As Boolean = True

        For Each column As String In columns
            Dim styleFilePath As String = System.IO.Path.Combine(SharedUtils.GetApplicationCurrentStyleDirectory(column, False), "BaseStyles.css")

            If Not File.Exists(styleFilePath) Then
                badColumn = False
                Exit For
            End If
        Next column

        Dim bOKToOverWriteExistingFiles As Boolean
        Dim initialIsModernFamily As Boolean
        initialIsModernFamily = appWiz.IsRightToLeftLanguage


        If (oldTheme <> newTheme) OrElse (Not badColumn) Then

            ' In edit mode the user is told the style changed and how to see it in the live
            ' preview; a SharePoint theme gets a message naming the theme chosen for the
            ' SharePoint application type.
            If (IsEditMode) Then
                Dim sMsg As String = "Your application’s page style has changed." + ControlChars.CrLf
                If (SharedUtils.IsSharePointTheme(newTheme)) Then
                    If (SharedUtils.IsSharePoint2010Theme(newTheme)) Then
                        sMsg = "Because you have selected the Microsoft SharePoint 2010 application type, your page style will be changed to """ & newTheme & """." & ControlChars.CrLf
                    Else
                        sMsg = "Because you have selected the Microsoft SharePoint application type, your page style will be changed to """ & newTheme & """." & ControlChars.CrLf
                    End If
                End If


                sMsg = sMsg + "To reflect this change in the Live Preview screen:" + ControlChars.CrLf + ControlChars.CrLf +
                    "Step 1:  Run your application in a separate browser (Build, Run Application...)." + ControlChars.CrLf + ControlChars.CrLf +
                    "Step 2:  Press Ctrl-F5 to refresh the Microsoft IIS cache."
                MessageBox.Show(sMsg, "Page Style Change", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Status messages go to the build dialog only when one was passed in.
            If Not IsNothing(buildDlg) Then
                buildDlg.ShowStatusMessage(New StatusMessageEventArgs("Copying page style files...", _
                                                                             StatusMessage.MessageLevel.Information, _
                                                                             StatusMessage.MessagePriority.Normal))
            End If
            ' ------------------------------------------------------------------------------------------------
            ' Grab any 3rd Party stuff out of the old directories so that we can preserve it later
            ' ------------------------------------------------------------------------------------------------
            Dim stlRemember As New ArrayList
            ' Third-party control styles are read from the old theme's folders now, because those
            ' folders may be deleted below; AddNewThirdPartyStyles puts them into the new theme
            ' near the end.
            ApplicationFunctions.RememberThirdPartyControls(stlRemember, oldTheme, initialIsRightToLeftLanguage)

            ' True only in edit mode when the main form reports that read-only files cannot be
            ' overwritten. It is passed to each copy call of this first round, enables the write
            ' probes and, after the overwrite dialog, a second copy round; when False the first
            ' round is the only copy.
            bOKToOverWriteExistingFiles = Not MainForm.Instance.CanOverwriteReadOnlyFiles And IsEditMode

            ' -----------------------------------------------------------------------------------
            ' Now do all the cool code stuff. We really need to be able to make the 
            ' system change and the validation
            ' -----------------------------------------------------------------------------------
            Dim appDir As String = SharedUtils.GetApplicationDirectory()
            'replace images
            Dim lstImages As List(Of String)
            If IsEditMode Then
                lstImages = AppWizardUtils.ReplaceImagesFromProjectTemplate(appDir, bOKToOverWriteExistingFiles)
                If Not (lstImages Is Nothing) AndAlso lstImages.Count > 0 Then
                    errors.AddRange(lstImages)
                End If
            End If

            Dim lstResult As List(Of String)
            ' Each call returns the paths it could not handle; Nothing and an empty list are both
            ' treated as no errors throughout this round.
            lstResult = AppWizardUtils.CopyThemeFiles(appDir, newTheme, True, True, False, False, Nothing, False, bOKToOverWriteExistingFiles, appWiz.IsRightToLeftLanguage.ToString(), True)
            If Not (lstResult Is Nothing) AndAlso lstResult.Count > 0 Then
                errors.AddRange(lstResult)
            End If

            'We need to call it with the new language, always pass in false for CodeOnlyMode.
            lstResult = AppWizardUtils.SetupAppThemeDirection(appDir, newTheme, appWiz.IsRightToLeftLanguage, bOKToOverWriteExistingFiles, False)
            If Not (lstResult Is Nothing) AndAlso lstResult.Count > 0 Then
                errors.AddRange(lstResult)
            End If

            Dim lstCopyResult As List(Of String)
            ' Master pages and header and footer files are carried from the old theme to the new
            ' one, with failed paths gathered for a single dialog.
            lstCopyResult = ProjectUtils.CopyThemeFiles(appDir, oldTheme, newTheme, bOKToOverWriteExistingFiles, True, "Master Pages", "Master Pages")
            If (Not lstCopyResult Is Nothing AndAlso lstCopyResult.Count > 0) Then
                errors.AddRange(lstCopyResult)
            End If

            lstCopyResult = ProjectUtils.CopyThemeFiles(appDir, oldTheme, newTheme, bOKToOverWriteExistingFiles, True, "Header and Footer", "Header and Footer")
            If (Not lstCopyResult Is Nothing AndAlso lstCopyResult.Count > 0) Then
                errors.AddRange(lstCopyResult)
            End If

            Dim stlXSubDirs As New List(Of String)
            ' These are the old theme's style folders, deleted later when the theme changes: one
            ' per colour for a multi-colour theme, otherwise the single current style folder. A
            ' Nothing list for a multi-colour theme aborts the whole change with an exception.
            If SharedUtils.IsCameleonTheme(oldTheme) Then
                stlXSubDirs = SharedUtils.GetCameleonThemeSubDirectories(oldTheme)
                If stlXSubDirs Is Nothing Then
                    ' We should not get this error. We always have to return a valid stlXSubDirs.
                    Dim strErrorMessage As String = "missing theme directories"
                    Throw New Exception(strErrorMessage)
                End If
            Else
                stlXSubDirs.Add(SharedUtils.GetApplicationCurrentStyleDirectory(oldTheme, False))
            End If

            'Here we need to make the call to the webconfig code
            '
            Dim webConfigSettings As New WebConfigSettings(False)
            ' With the protective flag on, the old style folders and web.config are also probed
            ' for write access, so their paths appear in the same dialog.
            If (bOKToOverWriteExistingFiles) Then
                For Each strDir As String In stlXSubDirs
                    lstResult = PageUtils.IsDirectoryWritable(strDir, True, False, False, "save", False)
                    If (Not lstResult Is Nothing AndAlso lstResult.Count > 0) Then
                        errors.AddRange(lstResult)
                    End If
                Next strDir
                If ((Not PageUtils.IsWriteAllowed(webConfigSettings.FilePath, False, False, "saved", False))) Then
                    errors.Add(webConfigSettings.FilePath)
                End If
            End If

            ' Defaults to Yes, so when nothing was collected the second round runs without asking.
            Dim result As DialogResult = DialogResult.Yes
            If errors IsNot Nothing AndAlso errors.Count > 0 Then
                Dim textstring() As String = New String() {""}
                Dim messageDialog As OverwriteMessageBox

                textstring = PageUtils.GetTextForThemeChangeWarning(Nothing)
                ' Duplicates are removed and the list sorted because the same path can be returned
                ' by several copy calls.
                PageUtils.EliminateDuplicatesAndSort(errors)

                Dim buttonNames() As String = {"Overwrite", "", "Cancel"}
                Dim customDialog As New ButtonsForOverwriteMessageBox(buttonNames)
                ' Title and text come from the first two entries of GetTextForThemeChangeWarning;
                ' the reply is tracked by its enum name, for example "Reply Cancel".
                Dim title As String = "Unable to Change Page Style " & textstring(0) & " " & textstring(1)
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, title)
                messageDialog = New OverwriteMessageBox(textstring(0), textstring(1), errors, "Unable to Change Page Style", customDialog)

                result = messageDialog.ShowDialog()
                Dim answer As String = [Enum].GetName(GetType(DialogResult), result)
                Tracking.SaveTrack(myLocation, TrackItem.UserAction.ErrorReply, "Reply " & answer)
            End If

            ' Cancel restores the manager and the step to the old theme and throws, so the caller
            ' sees the change as failed; Yes runs the second round; any other answer jumps to the
            ' label and skips it.
            If bOKToOverWriteExistingFiles Then
                Select Case result
                    Case Windows.Forms.DialogResult.Cancel
                        'Only reset data AFTER we are sure that we won't be trying again.
                        predefinedMgr.UpdateTheme(oldTheme)
                        Me.SelectedTheme = oldTheme
                        Throw New Exception("Unable to change application code language.")
                    Case Windows.Forms.DialogResult.Yes
                    Case Else
                        GoTo FINISH_PROCESS_THEME_CHANGE
                End Select

                If IsEditMode Then
                    ' The second round repeats the copies with the protective argument False, adds
                    ' mobile master pages when the project has mobile pages, then sets the theme
                    ' direction again.
                    AppWizardUtils.ReplaceImagesFromProjectTemplate(appDir, False)
                End If
                AppWizardUtils.CopyThemeFiles(appDir, newTheme, True, True, False, False, Nothing, False, False, "", True)
                ProjectUtils.CopyThemeFiles(appDir, oldTheme, newTheme, False, True, "Master Pages", "Master Pages")
                ProjectUtils.CopyThemeFiles(appDir, oldTheme, newTheme, False, True, "Header and Footer", "Header and Footer")
                If DesignerTreeView.HasMobile() Then
                    ProjectUtils.CopyThemeFiles(appDir, oldTheme, newTheme, False, True, "Mobile Master Pages", "Master Pages")
                End If

                AppWizardUtils.SetupAppThemeDirection(appDir, newTheme, appWiz.IsRightToLeftLanguage, False, False)

                'Now we can delete the current style directories for the page style that we are about to use.
                If oldTheme <> newTheme Then
                    ' Old style folders are deleted only when the theme really changed; a rerun
                    ' for the same theme only restored files and must keep them.
                    For Each directoryToDelete As String In stlXSubDirs
                        If System.IO.Directory.Exists(directoryToDelete) Then
                            'Make sure this directory is writable
                            PageUtils.IsDirectoryWritable(directoryToDelete, True, True, False, "save", False)
                            ' Remove the old Source files for the current style.
                            System.IO.Directory.Delete(directoryToDelete, True)
                        End If
                    Next
                End If
                Dim writeSucceeded As Boolean
                writeSucceeded = PageUtils.IsWriteAllowed(webConfigSettings.FilePath, True, False, "saved", False)
                ' For a multi-colour theme the pages theme is one of its colours: the current
                ' value is kept if it belongs to the family, otherwise the designer's saved colour
                ' if it belongs, otherwise the first colour. For example, with colours {"Blue",
                ' "Green"}, current "Red" and saved "Green", "Green" is written; with no saved
                ' colour, "Blue".
                If SharedUtils.IsCameleonTheme(newTheme) Then
                    Dim themeColors As List(Of String) = SharedUtils.GetCameleonThemeColors(newTheme)
                    If (themeColors Is Nothing) OrElse (themeColors.Count = 0) Then
                        ' The color 'columns' are singly defined by the color based selection that we have 
                        ' already done on the task panel. So, if we need to get the colors, we have definitely 
                        ' previously selected 'color based' classification. So we had better be able to find the colors.
                        Throw New Exception("Multi-color theme does not have color subthemes.")
                    End If
                    Dim strCurrentVersion As String = webConfigSettings.GetSystemSetting("pages", "theme")
                    If (Not String.IsNullOrEmpty(strCurrentVersion) AndAlso themeColors.Contains(strCurrentVersion)) Then
                        ' We dont have to do anything. Its already in Web.config file to a theme within our theme family.
                    Else
                        ' Okay. First get the color from disk and then from the config file. If neither is present, we will
                        ' set a default color from the list of colors
                        Dim strColorFromConfigFile As String = DesignerSettings.Current.CameleonSelectedColor
                        If Not String.IsNullOrEmpty(strColorFromConfigFile) AndAlso themeColors.Contains(strColorFromConfigFile) Then
                            webConfigSettings.SetSystemSetting("pages", "theme", strColorFromConfigFile)
                        Else
                            ' First make the default show as color mode.
                            webConfigSettings.SetSystemSetting("pages", "theme", themeColors(0))
                        End If
                    End If
                Else
                    webConfigSettings.SetSystemSetting("pages", "theme", newTheme)
                End If
                ' web.config is saved before the chart options and theme setting, so it already
                ' names the new theme even if reading the chart file fails.
                webConfigSettings.Save(False)
                If (IsEditMode) Then
                    ' In edit mode chart colours and fonts come from the theme's
                    ' ThemeForCharts.xml; setting XmlResolver to Nothing stops the loader from
                    ' resolving external entities or DTDs.
                    Dim xDocTheme As New XmlDocument()
                    xDocTheme.XmlResolver = Nothing
                    Dim filepath As String = SharedUtils.GetCombinedPath("Design Themes", newTheme, "ThemeForCharts.xml")
                    xDocTheme.Load(filepath)
                    Dim nodeList As XmlNodeList = xDocTheme.DocumentElement.ChildNodes
                    ' read everything in from the theme file:
                    ' dont save it to settings unless everything is ok
                    For Each rootNode As XmlNode In nodeList
                        ' Each child of a recognised root element writes its text to the matching
                        ' chart option, so with several children the last one wins; roots with
                        ' other names are ignored.
                        For Each childNode As XmlNode In rootNode.ChildNodes
                            If rootNode.Name.Equals("BackgroundColor") Then
                                AppInfoSettings.Current.SetOptionValue("BackgroundColor", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            ElseIf rootNode.Name.Equals("FontColor") Then
                                AppInfoSettings.Current.SetOptionValue("FontColor", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration/Fonts", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            ElseIf rootNode.Name.Equals("FontType") Then
                                AppInfoSettings.Current.SetOptionValue("FontType", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration/Fonts", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            ElseIf rootNode.Name.Equals("GridColor") Then
                                AppInfoSettings.Current.SetOptionValue("GridColor", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            ElseIf rootNode.Name.Equals("Color") Then
                                AppInfoSettings.Current.SetOptionValue("Color", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            ElseIf rootNode.Name.Equals("ColorPalette") Then
                                AppInfoSettings.Current.SetOptionValue("ColorPalette", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                            End If
                        Next
                    Next
                End If
                ' The theme is recorded and the app settings saved last, so an exception in any
                ' earlier step leaves the saved theme unchanged.
                AppInfoSettings.Current.SetOptionValue("Theme", newTheme, Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)

                AppInfoSettings.Current.SaveAppSettings()

' Target for answers other than Yes or Cancel: the second round and the settings writes are
' skipped, but third-party styles, the status message and the header update still run.
FINISH_PROCESS_THEME_CHANGE:
            Else
                ' Without the protective flag there is no second copy round; when the theme
                ' changed, the same folder deletion, web.config, chart and settings updates as
                ' above run here. When only missing style files were restored, none of them run.
                If oldTheme <> newTheme Then
                    For Each directoryToDelete As String In stlXSubDirs
                        If System.IO.Directory.Exists(directoryToDelete) Then
                            'Make sure this directory is writable
                            PageUtils.IsDirectoryWritable(directoryToDelete, True, True, False, "save", False)
                            ' Remove the old Source files for the current style.
                            System.IO.Directory.Delete(directoryToDelete, True)
                        End If
                    Next

                    Dim writeSucceeded As Boolean
                    writeSucceeded = PageUtils.IsWriteAllowed(webConfigSettings.FilePath, True, False, "saved", False)
                    If SharedUtils.IsCameleonTheme(newTheme) Then
                        Dim themeColors As List(Of String) = SharedUtils.GetCameleonThemeColors(newTheme)
                        If (themeColors Is Nothing) OrElse (themeColors.Count = 0) Then
                            ' The color 'columns' are singly defined by the color based selection that we have 
                            ' already done on the task panel. So, if we need to get the colors, we have definitely 
                            ' previously selected 'color based' classification. So we had better be able to find the colors.
                            Throw New Exception("Multi-color theme does not have color subthemes.")
                        End If
                        Dim strCurrentVersion As String = webConfigSettings.GetSystemSetting("pages", "theme")
                        If (Not String.IsNullOrEmpty(strCurrentVersion) AndAlso themeColors.Contains(strCurrentVersion)) Then
                            ' We dont have to do anything. Its already in Web.config file to a theme within our theme family.
                        Else
                            ' Okay. First get the color from disk and then from the config file. If neither is present, we will
                            ' set a default color from the list of colors
                            Dim strColorFromConfigFile As String = DesignerSettings.Current.CameleonSelectedColor
                            If Not String.IsNullOrEmpty(strColorFromConfigFile) AndAlso themeColors.Contains(strColorFromConfigFile) Then
                                webConfigSettings.SetSystemSetting("pages", "theme", strColorFromConfigFile)
                            Else
                                ' First make the default show as color mode.
                                webConfigSettings.SetSystemSetting("pages", "theme", themeColors(0))
                            End If
                        End If
                    Else
                        webConfigSettings.SetSystemSetting("pages", "theme", newTheme)
                    End If

                    webConfigSettings.Save(False)

                    If (IsEditMode) Then
                        Dim xDocTheme As New XmlDocument()
                        xDocTheme.XmlResolver = Nothing
                        Dim filepath As String = SharedUtils.GetCombinedPath("Design Themes", newTheme, "ThemeForCharts.xml")
                        xDocTheme.Load(filepath)
                        Dim nodeList As XmlNodeList = xDocTheme.DocumentElement.ChildNodes
                        ' read everything in from the theme file:
                        For Each rootNode As XmlNode In nodeList
                            ' Same chart option mapping as in the branch above, with the last
                            ' child of each root winning.
                            For Each childNode As XmlNode In rootNode.ChildNodes
                                If rootNode.Name.Equals("BackgroundColor") Then
                                    AppInfoSettings.Current.SetOptionValue("BackgroundColor", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                                ElseIf rootNode.Name.Equals("FontColor") Then
                                    AppInfoSettings.Current.SetOptionValue("FontColor", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration/Fonts", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                                ElseIf rootNode.Name.Equals("FontType") Then
                                    AppInfoSettings.Current.SetOptionValue("FontType", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration/Fonts", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                                ElseIf rootNode.Name.Equals("GridColor") Then
                                    AppInfoSettings.Current.SetOptionValue("GridColor", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                                ElseIf rootNode.Name.Equals("Color") Then
                                    AppInfoSettings.Current.SetOptionValue("Color", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                                ElseIf rootNode.Name.Equals("ColorPalette") Then
                                    AppInfoSettings.Current.SetOptionValue("ColorPalette", childNode.InnerText, "GeneralAppOptions/ChartsConfiguration", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                                End If
                            Next
                        Next
                    End If

                    AppInfoSettings.Current.SetOptionValue("Theme", newTheme, Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)


                    AppInfoSettings.Current.SaveAppSettings()
                End If
            End If

            'Add back 3rd Party changes
            'new 3rd party controls will be copied from old theme to new theme.
            'If old theme doesnt have the control then take it from the previous theme 
            ApplicationFunctions.AddNewThirdPartyStyles(stlRemember, newTheme, initialIsModernFamily)


            If Not IsNothing(buildDlg) Then
                buildDlg.ShowStatusMessage(New StatusMessageEventArgs("Page style files copy is completed", _
                                                                             StatusMessage.MessageLevel.Information, _
                                                                             StatusMessage.MessagePriority.Normal))

            End If
            ' The header XML is switched to the new theme only after all theme files are in place.
            AppWizardUtils.UpdateHeaderXML(newTheme) 'old theme to new theme 

        End If
        ' Runs even when no copy was needed, so the step's theme is recorded and change events
        ' fire whenever the theme differs from the one captured in Initialize.
        SuccessfulProcessingCleanup()

        ' If the app-type is not Generic XML - make sure to refresh web references to 
        ' update them to new location of css and js files. Else proxy-building will throw error!
        appType = AppInfoSettings.Current.GetAppType()
        ' Only projects that are not GenericXML have their image references rewritten.
        If appType <> SharedUtils.ApplicationProjectType.GenericXML Then
            Dim vs2005ProjectFile As New VS2005ProjectFile()
            vs2005ProjectFile.UpdateImageReferences()
        End If

        ' When the design-and-preview tab is showing, its tree is refreshed now; otherwise an
        ' existing preview page is only marked dirty.
        If TabInterface.IsDesignAndPreviewTabSelected(False) AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
            MainForm.Instance.CurrentDesignAndPreviewPage.RefreshTree(True, True)
        ElseIf Not MainForm.Instance Is Nothing AndAlso Not MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing Then
            DesignAndPreviewPage.IsDirty = True
        End If
    End Sub
    ''' <summary>
    ''' Renames the "Menu" compositor of the SetLanguage page definition to "MenuV" when the
    ''' large-size menu is not horizontal. Returns the file's path when it cannot be written, so the
    ''' caller can list it; returns Nothing when the file was saved, is absent, has no such
    ''' compositor, or the menu is horizontal.
    ''' </summary>
    Friend Function UpdateSetLanguagePageMenu(ByVal predefinedMgr As PredefinedPageManger) As String
        'If the old menu is Horizontal then no change is needed for SetLanguage cdf.
        If Not predefinedMgr.MenuBuilder(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large).MenuTemplate.IsHorizontalMenu Then
            Dim setLanguageCdfPath As String = ApplicationFunctions.GetSetLanguagePageCdfPath()
            ' A missing SetLanguage definition file is not treated as an error.
            If System.IO.File.Exists(setLanguageCdfPath) Then
                Dim cdfComponent As New ComponentDefinition(setLanguageCdfPath)
                If cdfComponent.IsCompositorExisting("Menu") Then
                    cdfComponent.RenameCompositor("Menu", "MenuV")
                    If (PageUtils.IsWriteAllowed(setLanguageCdfPath, False, True, "saved", False)) Then
                        cdfComponent.PrintToFile(setLanguageCdfPath)
                    Else
                        Return setLanguageCdfPath
                    End If
                End If
            End If
        End If
        Return Nothing  'No error
    End Function

#End Region

#Region "Validation"
    ''' <summary>
    ''' Compares the wizard's theme with the application type chosen in Step6. For a SharePoint app,
    ''' a non-SharePoint theme or a SharePoint theme of the wrong version is replaced by
    ''' "Inherited2010" for the 2010 type or "Inherited" otherwise, and the step is marked for
    ''' validation with the theme counted as available. For example, a 2010 SharePoint app holding
    ''' "Inherited" gets "Inherited2010".
    ''' </summary>
    Friend Function MakeSPThemeCorrect() As Boolean
        Dim appWiz As AppWizard
        Dim ajaxType As Boolean
        Dim microsoftOfficeFlag As Boolean
        Dim bRestrict As Boolean

        appWiz = Wizard

        microsoftOfficeFlag = SharedUtils.IsSharePointTheme(appWiz.SelectedTheme)
        ' ajaxType is True when Step6's application type name equals the type string of a web
        ' application for SharePoint.
        ajaxType = appWiz.Step6.ApplicationTypeName = SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForSharePoint)

        bRestrict = False
        If ajaxType = False AndAlso microsoftOfficeFlag Then
            bRestrict = True
        Else
            If ajaxType Then
                If microsoftOfficeFlag = False Then
                    bRestrict = True
                Else
                    If SharedUtils.IsSharePoint2010Theme(appWiz.SelectedTheme) Then
                        If appWiz.Step6.SharePointTypeName <> SharedUtils.GetSPTypeString(SharedUtils.SharePointType.SP2010) Then
                            bRestrict = True
                        End If
                    Else

                        If appWiz.Step6.SharePointTypeName = SharedUtils.GetSPTypeString(SharedUtils.SharePointType.SP2010) Then
                            bRestrict = True
                        End If
                    End If
                End If
            End If
        End If

        If bRestrict Then

            If ajaxType Then
                Dim themeName As String = ""
                If appWiz.Step6.SharePointTypeName = SharedUtils.GetSPTypeString(SharedUtils.SharePointType.SP2010) Then
                    themeName = "Inherited2010"
                Else
                    themeName = "Inherited"
                End If
                Me.SelectedTheme = themeName
                Me.ShouldValidate = True
                Me._isCurrentThemeAvl = True
            End If
        End If
        ' The result is True in every case, whether or not the theme was replaced.
        Return True
    End Function

    ''' <summary>
    ''' Runs before leaving the step and cancels through e.Cancel, focusing the visible list, on the
    ''' first failed check: license availability, .NET 4.0 or 4.5 with a SharePoint theme, a missing
    ''' theme Images folder, or an incompatible definition file in the theme's Shared folder.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As CancelEventArgs)
        Dim appWiz As AppWizard = Wizard
        'Save'm nomatter what
        If (appWiz IsNot Nothing AndAlso DesignerSettings.Current.SelectedTheme <> Me.SelectedTheme AndAlso appWiz.CreatingNewApp) Then
            DesignerSettings.Current.SelectedTheme = Me.SelectedTheme
            appWiz.AISettings = AppInfoSettings.CreateApplicationSettings()
        End If

        If appWiz.IsFinishRunning Then

        End If

        ' Nothing more to check when no change is pending and the theme is available.
        If Not Me.ShouldValidate And Me._isCurrentThemeAvl Then
            Return
        End If

        If Not Me._isCurrentThemeAvl Then
            ' An unavailable theme passes only if it is loaded and equals the Theme already stored
            ' in the app settings, so an app that already uses it can keep it.
            If Not SharedUtils.IsThemeLoaded(Me.SelectedTheme) OrElse (IsNothing(appWiz.AISettings.GetOptionValue("Theme", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)) = True OrElse Not appWiz.AISettings.GetOptionString("Theme", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large) = Me.SelectedTheme) Then
                GalvaVik.Tools.LicenseManager.ShowFeatureMessage(Me.SelectedTheme + " page style")
                e.Cancel = True
                Me.lbStyles.Focus()
                Return
            End If
        End If

        Dim inherited As Boolean = False
        ' Frameworks 4.0 and 4.5 exclude the two SharePoint themes; the message names the version
        ' when editing and asks for a framework switch when creating.
        If appWiz.AISettings.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_0 OrElse appWiz.AISettings.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v4_5 Then
            inherited = True
        End If


        If inherited Then
            ' Okay. So we selected a web project. See if we are trying to select a SharePoint 
            ' skinned application
            If Me.SelectedTheme.Equals("Inherited") OrElse Me.SelectedTheme.Equals("Inherited2010") Then
                '' So... the framework isnt 3.5 and we are trying to select a SharePoint application.
                Dim errorString As String = ""
                If appWiz.BuildMode = AppWizard.EditMode.EditAppliction Then
                    Dim strFormattedFxVersion As String = "4.0"
                    If (appWiz.AISettings.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_5) Then
                        strFormattedFxVersion = "4.5"
                    End If
                    errorString = "Microsoft SharePoint applications require .NET Framework 3.5, but this " &
                    "application is using .NET " + strFormattedFxVersion + " . Please select a different Page Style."
                Else
                    errorString = "Microsoft SharePoint applications require .NET Framework 3.5.  " +
                    "Please switch to .NET Framework 3.5 first before changing the application type to Microsoft SharePoint."
                End If
                MessageBox.Show(errorString, "Page Style Error", MessageBoxButtons.OK, MessageBoxIcon.Information)

                e.Cancel = True
                Me.lbStyles.Focus()
                Return
            End If
        End If

        ' Every theme needs an Images folder under Design Themes; its absence is reported as an
        ' uninstalled extended or user-defined style, with install steps added when the license
        ' enables additional page styles.
        Dim themeImagesDirectory As String = SharedUtils.GetCombinedPath("Design Themes", SelectedTheme, "Images")
        If System.IO.Directory.Exists(themeImagesDirectory) = False Then
            Dim errorMessage As String = "The application's page style could not be found." & vbCrLf
            errorMessage += "Either this is a user defined page style, or it is an Extended page style" + vbCrLf
            errorMessage += "which has not been installed."
            If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.AdditionalPageStyles) Then
                errorMessage += " To install Extended page styles:" + vbCrLf + vbCrLf
                errorMessage += "Step 1:  Close the application wizard." + vbCrLf + vbCrLf
                errorMessage += "Step 2:  Select Help, Download Extended Page Styles..." + vbCrLf + vbCrLf
                errorMessage += "Step 3:  Run the installer and follow the instructions."
            End If
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorMessage)
            MessageBox.Show(errorMessage, "Extended page style not installed", MessageBoxButtons.OK, MessageBoxIcon.Information)

            e.Cancel = True
            Me.lbStyles.Focus()
            Return
        End If

        Dim sharedStyleSheetdirectory As String = SharedUtils.GetDesignThemesPath(SelectedTheme, "Shared")
        Dim errorCdf As String = "The " & SelectedTheme & " page style you selected is not compatible with this version of GalvaVik Designer."
        Dim cdfFiles() As String

        ' Each XML definition in the Shared folder must pass ComponentDefinition.IsFileOK and give
        ' the same GetVersionInString as SharedUtils.GetVersionMajorMinorBuild; the first bad file
        ' stops validation. A missing Shared folder skips the check.
        If System.IO.Directory.Exists(sharedStyleSheetdirectory) Then
            cdfFiles = System.IO.Directory.GetFiles(sharedStyleSheetdirectory, "*.xml")

            For Each cdfFile As String In cdfFiles
                If Not ComponentDefinition.IsFileOK(New FileInfo(cdfFile)) Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorCdf)
                    MessageBox.Show(errorCdf, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    e.Cancel = True
                    Me.lbStyles.Focus()
                    Return
                End If
                Dim cdf As New ComponentDefinition(cdfFile)
                If cdf.GetVersionInString() <> SharedUtils.GetVersionMajorMinorBuild() Then
                    Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorCdf)
                    MessageBox.Show(errorCdf, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    e.Cancel = True
                    Me.lbStyles.Focus()
                    Return
                End If

            Next
        End If

        ' Panel templates depend on the theme, so Step3's table selection is reinitialised with
        ' the new theme's templates while keeping its checked ones.
        If _ThemeChanged Then


            appWiz.Step3.userDatabaseTableSelection.InitializePanelTypes(PanelTemplateManager.GetStandardRecordAndTableTemplates(SelectedTheme), _
                                                                            appWiz.Step3.userDatabaseTableSelection.GetCheckedTemplates(False), _
                                                                        Nothing)

            _ThemeChanged = False
        End If
        ' Cleared only when every check passed; a cancelled validation returns earlier and leaves
        ' it set, so the checks run again next time.
        Me.ShouldValidate = False
    End Sub

#End Region


#Region "Protected Members"
    ''' <summary>
    ''' Detaches the status callback from the predefined page manager before the base class
    ''' finishes, so that manager stops reporting to this step's status handler.
    ''' </summary>
    Protected Friend Overrides Sub HandleProcessingDone(ByVal success As Boolean, ByVal errors As ArrayList)
        Dim appWiz As AppWizard = Wizard
        appWiz.PredefinedMgr.ReportStatusProc = Nothing
        MyBase.HandleProcessingDone(success, errors)

    End Sub

    ''' <summary>
    ''' Rebuild the lists only for Theme or All changes raised by another step; events this step
    ''' raises itself never force a rebuild, so SuccessfulProcessingCleanup does not retrigger one.
    ''' </summary>
    Protected Overrides Function ShouldEntityChangeForceReinitalize(ByVal sender As Object, ByVal e As EntityChangeEventArgs) As Boolean
        If Not Object.ReferenceEquals(sender, Me) Then
            Select Case e.Type
                Case EntityChangeEventArgs.EntityType.Theme, EntityChangeEventArgs.EntityType.All
                    Return True
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Records the theme after processing: always in the app settings, and in the designer default
    ''' only for non-SharePoint themes. When it differs from the theme captured in Initialize, that
    ''' baseline moves, the panel template cache is cleared, and Theme and PageLayout change events
    ''' are raised so other steps refresh. Errors are tracked, shown and rethrown.
    ''' </summary>
    Protected Overrides Sub SuccessfulProcessingCleanup()

        Try
            Dim appWiz As AppWizard = Wizard
            appWiz.AISettings.SetOptionValue("Theme", Me.SelectedTheme, Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
            If Not SharedUtils.IsSharePointTheme(Me.SelectedTheme) Then
                'need to save it back where DesignerSettings is updated with Theme which will be used as the default theme
                ''in Application Wizard. This is to solve a problem on first opening an application with SharePoint Theme tries to select this theme.
                DesignerSettings.Current.Theme = Me.SelectedTheme
            End If

            If Not Me._initialTheme = Me.SelectedTheme Then
                'Theme has changed important to save it. Whether it gets saved depends on if the app is built or saved.
                'Otherwise it gets lost on subsequent saves/builds from that point on.
                Me._initialTheme = Me.SelectedTheme
                PanelTemplateManager.ClearCache()
                RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Theme, EntityChangeEventArgs.EntityAction.Changed, Me.SelectedTheme, False)
                RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityAction.Changed, "", False) 'Force update of the column step
            End If

        Catch ex As Exception
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
            WizardUtils.ShowError(Wizard.Parent, "Application Wizard", ex.Message)
            Throw ex
        Finally
        End Try
    End Sub

#End Region

#Region "KeyDown Event"
    ''' <summary>
    ''' Enter moves to the next step and marks the key handled; Escape cancels the wizard; other
    ''' keys pass through untouched.
    ''' </summary>
    Friend Sub GenericEnterHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, lblStepDescription1.KeyDown

        If e.KeyCode = Keys.Enter Then
            Me.OnNext()
            e.Handled = True
            Exit Sub
        End If

        If e.KeyCode = Keys.Escape Then
            CType(Wizard, AppWizard).CancelClicked()
        End If
    End Sub
#End Region

#Region "Confirm Rebuilding of Menus"
    ''' <summary>
    ''' Asks before menus are overwritten when a menu layout file of either size is read-only. A
    ''' session value equal to "YES" in any case skips the prompt; confirming with OK sets
    ''' OverwriteReadonly on both menu builders.
    ''' </summary>
    Private Sub ConfirmRebuildingMenus(ByVal oldTheme As String, ByVal newTheme As String)
        Dim add As String = CStr(SessionState.Item("APP_WIZARD_PAGE_STYLE_ASK_OVERWRITE_MENUS"))
        If (add Is Nothing) OrElse (add.Trim() = "") OrElse Not BaseClasses.Utils.StringUtils.InvariantUCase(add).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("YES")) Then
            'No need to ask user again if he ever said "Don't ask", thus 'add' is not empty in this scenario
            Dim appWiz As AppWizard = Wizard
            If appWiz.PredefinedMgr.MenuBuilder(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large).IsReadonly OrElse appWiz.PredefinedMgr.MenuBuilder(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small).IsReadonly Then

                Dim confirmRebuildMenus As New OverwriteLayoutDlg()
                'Modifying the label to show different buttons
                confirmRebuildMenus.Text = "Confirm Menu Overwrite"
                confirmRebuildMenus.lblErrorMessage.Text = confirmRebuildMenus.lblErrorMessage.Text + "Menus cannot be copied from the " + oldTheme + " page style to the " + newTheme + " page style because the menu layout file of the " + newTheme + " has been modified externally since the last time it was created by the Menu step of the Application Wizard." + ControlChars.CrLf &
                    ControlChars.CrLf & "Click Yes to change the page style to " + newTheme + " and overwrite menu layout file. Click No to change the page style to " + newTheme + " without overwriting page layout file." + ControlChars.CrLf & ControlChars.CrLf & "Are you sure you want to overwrite the menu layout file and lose any changes you might have made?"
                ' The longer message needs room: the label moves up 8 and grows 80, the checkbox
                ' moves down 70, both buttons move down 64 and the dialog grows 60.
                confirmRebuildMenus.lblErrorMessage.Location = New System.Drawing.Point(confirmRebuildMenus.lblErrorMessage.Location.X, confirmRebuildMenus.lblErrorMessage.Location.Y - 8)
                confirmRebuildMenus.lblErrorMessage.Size = New System.Drawing.Size(confirmRebuildMenus.lblErrorMessage.Size.Width, confirmRebuildMenus.lblErrorMessage.Size.Height + 80)
                'Move other buttons and resize the dialog based on the size of the label
                confirmRebuildMenus.cbxAlwaysOverwrite.Location = New System.Drawing.Point(confirmRebuildMenus.cbxAlwaysOverwrite.Location.X, confirmRebuildMenus.cbxAlwaysOverwrite.Location.Y + 70)
                confirmRebuildMenus.btnNo.Location = New System.Drawing.Point(confirmRebuildMenus.btnNo.Location.X, confirmRebuildMenus.btnNo.Location.Y + 64)
                confirmRebuildMenus.btnYes.Location = New System.Drawing.Point(confirmRebuildMenus.btnYes.Location.X, confirmRebuildMenus.btnYes.Location.Y + 64)
                confirmRebuildMenus.Size = New System.Drawing.Size(confirmRebuildMenus.Size.Width, confirmRebuildMenus.Size.Height + 60)
                ' Only OK sets the overwrite flags; any other result leaves the builders
                ' unchanged, but the session value is still written below.
                If confirmRebuildMenus.ShowDialog(Me) = DialogResult.OK Then
                    appWiz.PredefinedMgr.MenuBuilder(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large).OverwriteReadonly = True
                    appWiz.PredefinedMgr.MenuBuilder(GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Small).OverwriteReadonly = True
                End If
                'this insures that we don't ask the user again
                SessionState.Item("APP_WIZARD_PAGE_STYLE_ASK_OVERWRITE_MENUS") = "YES"
                ' After the dialog the session value is "YES", which skips the prompt on later
                ' calls; ticking the checkbox stores "NO" instead.
                If (confirmRebuildMenus.cbxAlwaysOverwrite.Checked) Then
                    SessionState.Item("APP_WIZARD_PAGE_STYLE_ASK_OVERWRITE_MENUS") = "NO"
                End If
            End If

        End If
    End Sub
#End Region

#Region "ListBox Events"
    ''' <summary>
    ''' While creating a new app with edited generation options, a user change first asks for
    ''' confirmation; no prompt appears during initialisation, for a code change marked by
    ''' AppChangeTheme, or when ForceChange marks the restore that follows an earlier No.
    ''' </summary>
    Private Sub lbModernStyles_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbModernStyles.SelectedIndexChanged
        Dim res As DialogResult = DialogResult.None
        Dim appWiz As AppWizard = Wizard

        If Not appWiz Is Nothing AndAlso DesignerSettings.Current.PropertyChanged AndAlso Not ForceChange AndAlso Not inInit AndAlso appWiz.CreatingNewApp AndAlso Not AppChangeTheme Then

            res = MessageBox.Show("You are about to change the page style. Your application generation options will be reset to the option values of the selected page style." + System.Environment.NewLine + System.Environment.NewLine + "Are you sure you want to proceed?", "Application Wizard", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

        End If
        If AppChangeTheme Then
            DesignerSettings.Current.PropertyChanged = False
        End If
        ForceChange = False
        AppChangeTheme = False

        ' No puts the previous theme back in the list; that assignment raises this event again,
        ' and ForceChange makes the second pass skip the prompt and clear the flag.
        If res = Windows.Forms.DialogResult.No Then
            ForceChange = True
            Me.lbModernStyles.SelectedItem = Me.SelectedTheme
            Exit Sub
        End If

        ' Yes clears PropertyChanged, so the next selection change no longer meets the prompt
        ' condition.
        If res = Windows.Forms.DialogResult.Yes Then
            DesignerSettings.Current.PropertyChanged = False
        End If

        ' Only the list on the visible tab acts, and not while a rebuild is pending, so
        ' preselection done by Initialize or the setter does not change the theme.
        If Not Me.inInit Then
            If Me.ForceInitialize Then
                Exit Sub
            End If
            If (Not TabControl1.SelectedIndex = 0) Then
                Exit Sub
            End If
            If Me.lbModernStyles.SelectedIndex >= 0 Then
                Dim chosenTheme As String = CStr(Me.lbModernStyles.SelectedItem)
                ' Display names are mapped back to the internal theme names before assigning
                ' SelectedTheme.
                If chosenTheme = "SharePoint 2007" Then
                    chosenTheme = "Inherited"
                Else
                    If (chosenTheme = "SharePoint 2010") Then
                        chosenTheme = "Inherited2010"
                    End If
                End If
                'Reduce churn if no change from the current value 
                If Me.SelectedTheme = Me.lbModernStyles.SelectedItem Then
                    Exit Sub
                End If
                Me.SelectedTheme = chosenTheme
                ' For a new app the designer's selected theme follows and the app settings are
                ' recreated from it, which is the reset the confirmation prompt warns about.
                If DesignerSettings.Current.SelectedTheme <> Me.SelectedTheme Then
                    DesignerSettings.Current.SelectedTheme = Me.SelectedTheme
                    If Not appWiz Is Nothing AndAlso appWiz.CreatingNewApp Then
                        appWiz.AISettings = AppInfoSettings.CreateApplicationSettings()

                    End If
                End If
                ' Flags OnValidateStep to refresh Step3's templates, remembers this tab's pick and
                ' refreshes the preview.
                _ThemeChanged = True
                Me._mostRecentModernTheme = Me.SelectedTheme
                Me.UpdateBigThumbnail()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the modern list handler, acting only for tab 1; grid items are used as they
    ''' are, with no SharePoint name mapping.
    ''' </summary>
    Private Sub lbModernGridStyles_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbModernGridStyles.SelectedIndexChanged
        Dim res As DialogResult = DialogResult.None
        Dim appWiz As AppWizard = Wizard
        If Not appWiz Is Nothing AndAlso DesignerSettings.Current.PropertyChanged AndAlso Not ForceChange AndAlso Not inInit AndAlso appWiz.CreatingNewApp AndAlso Not AppChangeTheme Then

            res = MessageBox.Show("You are about to change the page style. Your application generation options will be reset to the option values of the selected page style." + System.Environment.NewLine + System.Environment.NewLine + "Are you sure you want to proceed?", "Application Wizard", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

        End If
        If AppChangeTheme Then
            DesignerSettings.Current.PropertyChanged = False
        End If
        ForceChange = False
        AppChangeTheme = False

        If res = Windows.Forms.DialogResult.No Then
            ForceChange = True
            Me.lbModernGridStyles.SelectedItem = Me.SelectedTheme
            Exit Sub
        End If

        If res = Windows.Forms.DialogResult.Yes Then
            DesignerSettings.Current.PropertyChanged = False
        End If
        If Not Me.inInit Then
            If Me.ForceInitialize Then
                Exit Sub
            End If
            If (Not TabControl1.SelectedIndex = 1) Then
                Exit Sub
            End If
            If Me.lbModernGridStyles.SelectedIndex >= 0 Then
                Dim chosenTheme As String = CStr(Me.lbModernGridStyles.SelectedItem)
                'Reduce churn if no change from the current value 
                If Me.SelectedTheme = Me.lbModernGridStyles.SelectedItem Then
                    Exit Sub
                End If
                Me.SelectedTheme = chosenTheme
                If DesignerSettings.Current.SelectedTheme <> Me.SelectedTheme Then
                    DesignerSettings.Current.SelectedTheme = Me.SelectedTheme
                    If Not appWiz Is Nothing AndAlso appWiz.CreatingNewApp Then
                        appWiz.AISettings = AppInfoSettings.CreateApplicationSettings()
                    End If
                End If
                _ThemeChanged = True
                Me._mostRecentModernGridTheme = Me.SelectedTheme
                Me.UpdateBigThumbnail()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the modern handler, acting only for tab 2; a declined prompt restores the
    ''' previous theme under its display name, since "Inherited" themes appear here as "SharePoint
    ''' 2007" or "SharePoint 2010".
    ''' </summary>
    Private Sub lbClassicStyles_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lbClassicStyles.SelectedIndexChanged

        Dim res As DialogResult = DialogResult.None
        Dim appWiz As AppWizard = Wizard

        If Not appWiz Is Nothing AndAlso DesignerSettings.Current.PropertyChanged AndAlso Not ForceChange AndAlso Not inInit AndAlso appWiz.CreatingNewApp AndAlso Not AppChangeTheme Then

            res = MessageBox.Show("You are about to change the page style. Your application generation options will be reset to the option values of the selected page style." + System.Environment.NewLine + System.Environment.NewLine + "Are you sure you want to proceed?", "Application Wizard", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
        End If
        If AppChangeTheme Then
            DesignerSettings.Current.PropertyChanged = False
        End If
        ForceChange = False
        AppChangeTheme = False


        If res = Windows.Forms.DialogResult.No Then
            ForceChange = True
            Dim prevSelectedTheme As String = SelectedTheme
            If prevSelectedTheme = "Inherited" Then
                prevSelectedTheme = "SharePoint 2007"
            Else
                If (prevSelectedTheme = "Inherited2010") Then
                    prevSelectedTheme = "SharePoint 2010"
                End If
            End If
            Me.lbClassicStyles.SelectedItem = prevSelectedTheme
            Exit Sub
        End If

        If res = Windows.Forms.DialogResult.Yes Then
            DesignerSettings.Current.PropertyChanged = False
        End If
        If Not Me.inInit Then
            If Me.ForceInitialize Then
                Exit Sub
            End If
            If (Not TabControl1.SelectedIndex = 2) Then
                Exit Sub
            End If
            If Me.lbClassicStyles.SelectedIndex >= 0 Then
                Dim chosenTheme As String = CStr(Me.lbClassicStyles.SelectedItem)
                If chosenTheme = "SharePoint 2007" Then
                    chosenTheme = "Inherited"
                Else
                    If (chosenTheme = "SharePoint 2010") Then
                        chosenTheme = "Inherited2010"
                    End If
                End If
                'Reduce churn if no change from the current value 
                If Me.SelectedTheme = Me.lbClassicStyles.SelectedItem Then
                    Exit Sub
                End If
                Me.SelectedTheme = chosenTheme
                If DesignerSettings.Current.SelectedTheme <> Me.SelectedTheme Then
                    DesignerSettings.Current.SelectedTheme = Me.SelectedTheme

                    If Not appWiz Is Nothing AndAlso appWiz.CreatingNewApp Then
                        appWiz.AISettings = AppInfoSettings.CreateApplicationSettings()
                    End If
                End If
                _ThemeChanged = True
                _mostRecentClassicTheme = Me.SelectedTheme
                UpdateBigThumbnail()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking an entry in any of the three lists moves to the next step.
    ''' </summary>
    Private Sub lbModernStyles_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lbModernStyles.DoubleClick
        OnNext()
    End Sub

    Private Sub lbModernGridStyles_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lbModernGridStyles.DoubleClick
        OnNext()
    End Sub

    Private Sub lbClassicStyles_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lbClassicStyles.DoubleClick
        OnNext()
    End Sub
#End Region

#Region "TabPage Event"
    ''' <summary>
    ''' Last theme picked on each tab, updated by the handlers; Initialize uses the classic one to
    ''' preselect the classic list when the current theme is not on it.
    ''' </summary>
    Private _mostRecentModernTheme As String = "Riesling"
    Private _mostRecentModernGridTheme As String = "Tequila"
    Private _mostRecentClassicTheme As String = "Mana"

    ''' <summary>
    ''' Switching tabs adopts the theme already highlighted in the newly visible list, under the
    ''' same confirmation rules as the list handlers. A declined prompt moves back to the tab of the
    ''' current theme's family (modern, classic, otherwise modern grid) and reselects it, with
    ''' ForceChange suppressing the prompt on the events this raises.
    ''' </summary>
    Private Sub TabControl1_SelectedPageChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.SelectedPageChanged
        Dim res As DialogResult = DialogResult.None

        Dim appWiz As AppWizard = Wizard

        If Not appWiz Is Nothing AndAlso DesignerSettings.Current.PropertyChanged AndAlso Not ForceChange AndAlso Not inInit AndAlso appWiz.CreatingNewApp AndAlso Not AppChangeTheme Then

            res = MessageBox.Show("You are about to change the page style. Your application generation options will be reset to the option values of the selected page style." + System.Environment.NewLine + System.Environment.NewLine + "Are you sure you want to proceed?", "Application Wizard", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

        End If
        If AppChangeTheme Then
            DesignerSettings.Current.PropertyChanged = False
        End If
        ForceChange = False
        AppChangeTheme = False

        If res = Windows.Forms.DialogResult.No Then
            ForceChange = True
            If SharedUtils.IsModernFamily(Me.SelectedTheme) AndAlso Not SharedUtils.IsModernGrid(Me.SelectedTheme) Then
                TabControl1.SelectedIndex = 0
                Me.lbModernStyles.SelectedItem = Me.SelectedTheme
            Else
                If SharedUtils.IsClassicFamily(Me.SelectedTheme) Then

                    TabControl1.SelectedIndex = 2
                    Dim prevSelectedTheme As String = SelectedTheme
                    If prevSelectedTheme = "Inherited" Then
                        prevSelectedTheme = "SharePoint 2007"
                    Else
                        If (prevSelectedTheme = "Inherited2010") Then
                            prevSelectedTheme = "SharePoint 2010"
                        End If
                    End If
                    Me.lbClassicStyles.SelectedItem = prevSelectedTheme
                Else
                    TabControl1.SelectedIndex = 1
                    Me.lbModernGridStyles.SelectedItem = Me.SelectedTheme
                End If
            End If
            Exit Sub
        End If

        If res = Windows.Forms.DialogResult.Yes Then
            DesignerSettings.Current.PropertyChanged = False
        End If

        ' lbStyles now points at the newly visible list, so moving to the classic tab, for
        ' example, adopts whatever the classic list shows, usually what Initialize preselected
        ' there.
        If Me.lbStyles.SelectedIndex >= 0 Then
            Dim chosenTheme As String = CStr(Me.lbStyles.SelectedItem)
            If chosenTheme = "SharePoint 2007" Then
                chosenTheme = "Inherited"
            Else
                If (chosenTheme = "SharePoint 2010") Then
                    chosenTheme = "Inherited2010"
                End If
            End If
            'Reduce churn if no change from the current value 
            If Me.SelectedTheme = chosenTheme Then
                Exit Sub
            End If
            Me.SelectedTheme = chosenTheme
            If DesignerSettings.Current.SelectedTheme <> Me.SelectedTheme Then
                DesignerSettings.Current.SelectedTheme = Me.SelectedTheme
                If Not appWiz Is Nothing AndAlso appWiz.CreatingNewApp Then
                    appWiz.AISettings = AppInfoSettings.CreateApplicationSettings()
                End If
            End If
            _ThemeChanged = True

            'save the recent theme selection
            If (Me.TabControl1.SelectedIndex = 0) Then
                Me._mostRecentModernTheme = Me.SelectedTheme
            Else
                If (Me.TabControl1.SelectedIndex = 1) Then
                    Me._mostRecentModernGridTheme = Me.SelectedTheme
                Else
                    Me._mostRecentClassicTheme = Me.SelectedTheme
                End If
            End If

            Me.UpdateBigThumbnail()
        End If
    End Sub

#End Region


End Class
End Namespace
