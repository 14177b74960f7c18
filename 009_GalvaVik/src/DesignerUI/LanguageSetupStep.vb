' Lets the user choose which message languages a generated application ships with, the culture
' used to format dates and numbers, and the text direction, as one step of the application wizard.
' Available languages come from ResxManager's UI culture list and resource library, filtered by
' the codes in Languages.xml. The user moves them between lbxLanguages and lbxSelectedLanguages
' with buttons, double-clicks and the Insert and Delete keys. SelectedLanguages holds ResourceObj
' entries in the same order as the rows of lbxSelectedLanguages, and row 0 is the default
' language, marked by the defaultString suffix. A change of default passes through
' DefaultLanguageChanged, which re-derives text direction and formatting culture. OnShowStep
' builds the lists once, and edits set ShouldValidate so that OnValidateStep checks the cultures
' and the multi-lingual license.
Option Explicit On

Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Management
Imports System.Xml
Imports ListItem = System.Web.UI.WebControls.ListItem
Imports TSWizards
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Globalization
Imports System.Resources
Imports GalvaVik.Tools
Imports GalvaVik.Designer.Logging

Namespace DesignerUI
Partial Friend Class LanguageSetupStep
    Inherits BaseAppWizardStep

    Private _deafaultRes As ResourceObj
    Private _Errors As ArrayList
    ''' <summary>
    ''' Suffix appended to the text of row 0 of lbxSelectedLanguages to mark the default language,
    ''' e.g. "French (France)" is shown as "French (France) DEFAULT". The add and remove handlers
    ''' strip it before comparing or moving rows and put it back on whichever row ends up first.
    ''' </summary>
    Friend Const defaultString As String = " DEFAULT"
    Private _resourceCounter As Hashtable
    ''' <summary>
    ''' Location tag passed to Tracking.SaveTrack for every event this step records; being Shared,
    ''' it is the same for all instances.
    ''' </summary>
    Private Shared myLocation As String = "LanguageSetupStep"

    Private Property ErrorList() As ArrayList
        Get
            Return _Errors
        End Get
        Set(ByVal Value As ArrayList)
            _Errors = Value
        End Set
    End Property

    ''' <summary>
    ''' Ordered ResourceObj list of the chosen message languages; entry i must match row i of
    ''' lbxSelectedLanguages, because remove and set-default index both by the same position, and
    ''' entry 0 is the default. The getter creates an empty list on demand, so it never returns
    ''' Nothing even after the setter stored Nothing.
    ''' </summary>
    Friend Property SelectedLanguages() As ArrayList
        Get
            If _SelectedLanguages Is Nothing Then
                _SelectedLanguages = New ArrayList
            End If
            Return _SelectedLanguages
        End Get
        Set(ByVal Value As ArrayList)
            _SelectedLanguages = Value
        End Set
    End Property

    ''' <summary>
    ''' True only with two or more selected languages; zero or one gives False.
    ''' </summary>
    Friend ReadOnly Property MultiLingual() As Boolean
        Get
            If (SelectedLanguages.Count > 1) Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Value of the chosen item in cbFormatting. If the step has never been shown, OnShowStep runs
    ''' first so that the combo box is populated before it is read; a Nothing item yields "".
    ''' </summary>
    Friend ReadOnly Property Formatting() As String
        Get
            If Not Me.IsVisibleOnce Then
                Me.OnShowStep(Nothing)
            End If

            Dim item As ListItem = CType(Me.cbFormatting.Items(Me.cbFormatting.SelectedIndex), ListItem)
            If Not (item Is Nothing) Then
                Return item.Value
            End If
            Return ""
        End Get
    End Property

    Friend Property MultiLangButtonWasClicked() As Boolean
        Get
            Return _MultiLangButtonWasClicked
        End Get
        Set(ByVal Value As Boolean)
            _MultiLangButtonWasClicked = Value
        End Set
    End Property

    ''' <summary>
    ''' Messages with everything from the last dot removed, e.g. "fr-FR.Author" gives "fr-FR"; a
    ''' value without a dot is returned unchanged.
    ''' </summary>
    Friend ReadOnly Property MessagesWithoutAuthor() As String
        Get
            Dim messageCulture As String = Me.Messages
            ' Remove author name from selected culture.
            If messageCulture.IndexOf(".", StringComparison.InvariantCulture) >= 0 Then
                Return messageCulture.Substring(0, messageCulture.LastIndexOf(".", StringComparison.InvariantCulture))
            Else
                Return messageCulture
            End If
        End Get
    End Property

    ''' <summary>
    ''' Value of row 0 of lbxSelectedLanguages, the default language id as built by
    ''' GenerateSelectedLanguagesList (a culture name, optionally followed by "." and an author).
    ''' Shows the step first if needed and returns "" when nothing is selected.
    ''' </summary>
    Friend ReadOnly Property Messages() As String
        Get
            If Not Me.IsVisibleOnce Then
                Me.OnShowStep(Nothing)
            End If
            If lbxSelectedLanguages.Items.Count > 0 Then
                Dim item As ListItem = CType(lbxSelectedLanguages.Items(0), ListItem)
                Return item.Value
            End If
            Return ""
        End Get
    End Property

    Friend ReadOnly Property IsRightToLeftLanguage() As Boolean
        Get
            Return rbRightToLeft.Checked
        End Get
    End Property

    ''' <summary>
    ''' When an existing application is being edited, _shouldGreyOutSomeFields is set so that
    ''' InitializeUIFields reads the text direction from the application's theme. The two InfoTips
    ''' are created before InitializeComponent and configured afterwards in InitializeUI.
    ''' </summary>
    Friend Sub New(ByVal editMode As Boolean, ByVal isCreatingNewApp As Boolean)
        MyBase.New()
        If isCreatingNewApp Then
            Me._shouldGreyOutSomeFields = False
        Else
            Me._shouldGreyOutSomeFields = True
        End If
        Me.userMessagesTip = New InfoTip
        Me.UserFormattingTip = New InfoTip
        InitializeComponent()
        Me._previousLanguageCode = ""
        Me.IsEditMode = editMode
        InitializeUI()
    End Sub

    ''' <summary>
    ''' Set True by btnAdd_Click and btnRemove_Click; within this class only the property setter can
    ''' clear it again.
    ''' </summary>
    Private _MultiLangButtonWasClicked As Boolean = False
    ''' <summary>
    ''' Guards InitializeLanguages so the language lists are built only once per instance, even
    ''' though OnShowStep runs on every visit.
    ''' </summary>
    Private _LanguagesInitialized As Boolean = False
    Private _SelectedLanguages As ArrayList
    Private _FreezeFormatting As Boolean = False
    ''' <summary>
    ''' Two-letter prefix of the last default language, e.g. "ar" for "ar-SA", recorded by
    ''' InitializeUIFields and SetDefaultLanguage.
    ''' </summary>
    Private _previousLanguageCode As String = ""
    ''' <summary>
    ''' Set to a formatting culture value by InitializeUIFields and to the chosen lbxLanguages value
    ''' by SetDefaultLanguage. InitializeLanguages falls back to it to seed SelectedLanguages when
    ''' ResxManager provides none.
    ''' </summary>
    Private _previousCulture As String = ""
    ''' <summary>
    ''' Id of the default language that was last handled. DefaultLanguageChanged re-derives
    ''' direction and formatting only when row 0's value differs from it, so repeated calls with the
    ''' same default leave the user's manual changes alone.
    ''' </summary>
    Private _previousUICulture As String = ""
    ''' <summary>
    ''' True while PopulateCultureLists fills cbFormatting, so that the SelectedIndexChanged events
    ''' it raises do not mark the step for validation.
    ''' </summary>
    Private _initializing As Boolean = False
    Private _defaultLanguage As String
    Private _switchingLanguageDirection As Boolean = False
    Private _resourceLibrary As ArrayList

    Private Function GetResourceLibrary() As ArrayList
        Return ResxManager.Instance.ResourceLibrary
    End Function

    ''' <summary>
    ''' Linear search of the resource library for the first entry whose ExtendedName equals xname
    ''' exactly; returns Nothing when none matches.
    ''' </summary>
    Private Function GetResourceFromLibrary(ByVal xname As String) As ResourceObj
        Dim libary As ArrayList = GetResourceLibrary()
        For Each res As ResourceObj In libary
            If xname = res.ExtendedName Then
                Return res
            End If
        Next
        Return Nothing
    End Function

    Private _previousCheckedValueOfInternalCompiler As Boolean

    ''' <summary>
    ''' True while editing an existing application, set by the constructor and again by
    ''' SuccessfulProcessingCleanup. While it is True, InitializeUIFields takes the theme-based
    ''' direction path and then populates the cultures; it clears the flag after that first
    ''' initialization.
    ''' </summary>
    Private _shouldGreyOutSomeFields As Boolean = False

    ''' <summary>
    ''' Configures both info tips with the same timing (100 ms to appear, 30 s on screen), an image
    ''' from the form's resources, and text that uses &lt;br&gt; as line breaks. It also empties
    ''' SelectedLanguages, so every instance starts with no languages chosen.
    ''' </summary>
    Private Sub InitializeUI()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(LanguageSetupStep))
        Me.SuspendLayout()

        Me.SelectedLanguages.Clear()

        Me.UserFormattingTip.AutomaticDelay = 100
        Me.UserFormattingTip.AutoPopDelay = 30000
        Me.UserFormattingTip.Image = DirectCast(resources.GetObject("UserFormattingTip.Image"), System.Drawing.Image)
        Me.UserFormattingTip.InfoText = ""
        Me.UserFormattingTip.InitialDelay = 100

        Me.userMessagesTip.AutomaticDelay = 100
        Me.userMessagesTip.AutoPopDelay = 30000
        Me.userMessagesTip.Image = DirectCast(resources.GetObject("userMessagesTip.Image"), System.Drawing.Image)
        Me.userMessagesTip.InfoText = ""
        Me.userMessagesTip.InitialDelay = 100

        Dim tipMsg As String
        tipMsg = "Formatting for a country and language is used to format dates, times, currency, and numbers" & _
                 "<br>" & _
                 "when running your generated application. Both a language and a country are required."

        UserFormattingTip.InfoText = tipMsg

        tipMsg = "Resource files are used to look up localized messages at application run-time. <br>" & _
                 "A language is required but a country is optional. <br>" & _
                 "If you select a language and country other than those ""Translation provided courtesy of"", <br>" & _
                 "you will need to translate the messages to that language."
        Me.userMessagesTip.InfoText = tipMsg
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Runs on every visit. Languages are initialized before the UI fields because
    ''' InitializeUIFields reads row 0 of lbxSelectedLanguages to pick the text direction. Any
    ''' exception is tracked and shown instead of propagating, and the Finally block restores the
    ''' cursor in both cases.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        Try
            MyBase.OnShowStep(e)

            Wizard.Cursor = Cursors.WaitCursor

            'All this should be done here BEFORE you set ShouldValidate to True!!!
            'The reason that the ShouldValidate flag is used instead of calling OnValidateStep() directly is that calling OnValdateStep() when going BACK does not work because at that point we are not on this step.
            'Therefore, OnValidateStep() would be called with what ever step the code is currently on.

            InitializeLanguages()

            InitializeUIFields()

            Dim discreetWizard As AppWizard = CType(Wizard, AppWizard)

            lbxLanguages.Focus()
            ' Clears the selection so that only the English row chosen below, or the fallback,
            ' stays highlighted.
            lbxLanguages.SelectedItem = Nothing

            'If Forward navigation then default is the en_us only
            If lbxLanguages.Items.Count > 0 Then
                ' FindStringExact matches the display text, so a language already moved to the
                ' selected list is not found here. The order is English (United States), then
                ' English (United Kingdom), then row 0.
                Dim indexEngish As Integer = lbxLanguages.FindStringExact("English (United States)")
                If indexEngish < 0 Then
                    indexEngish = lbxLanguages.FindStringExact("English (United Kingdom)")
                    If indexEngish < 0 Then
                        indexEngish = 0
                    End If
                End If
                lbxLanguages.SelectedIndex = indexEngish
            End If

            ' Set only after initialization, so the first-show branch of InitializeUIFields runs
            ' once. Formatting and Messages check this flag to decide whether they must call
            ' OnShowStep themselves.
            IsVisibleOnce = True

            If Not discreetWizard.CreatingNewApp Then
                Wizard.FinishEnabled = True
            End If
            TracingUtils.LogTracingMessage("Application Wizard:" & Me.Name & ": Finished Initialization Successfully.", False, 1)
        Catch ex As Exception
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, ex.Message)
            WizardUtils.ShowError(Wizard.Parent, "Application Wizard", ex.Message)
        Finally
            Wizard.Cursor = Cursors.Default
        End Try
    End Sub

    Private Property PreviousCheckedValueOfInternalCompiler() As Boolean
        Get
            Return _previousCheckedValueOfInternalCompiler
        End Get
        Set(ByVal Value As Boolean)
            _previousCheckedValueOfInternalCompiler = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the text direction and, on the first show, fills the formatting cultures. For an
    ''' existing application the direction comes from its theme when the theme stylesheet exists,
    ''' otherwise left-to-right is used if neither button is checked. For a new application it
    ''' follows the default language.
    ''' </summary>
    Private Sub InitializeUIFields()

        _FreezeFormatting = True

        If Me._shouldGreyOutSomeFields Then
            Dim discreetWizard As AppWizard = CType(Me.Wizard, AppWizard)
            If Not discreetWizard.CreatingNewApp Then

                ' Path of BaseStyles.css in the style directory of the application's current Theme
                ' option for the Large device size; whether this file exists decides whether the
                ' theme is asked for its direction.
                Dim filePath As String = Path.Combine(SharedUtils.GetApplicationCurrentStyleDirectory(AppInfoSettings.Current.GetOptionString("Theme", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large), False), "BaseStyles.css")

                If File.Exists(filePath) Then
                    rbRightToLeft.Checked = SharedUtils.IsAppThemeRightToLeft(SharedUtils.GetApplicationDirectory(), Nothing)
                    rbLeftToRight.Checked = Not rbRightToLeft.Checked
                Else
                    ' Only fills in a default when neither button is checked, so a direction the
                    ' user already picked survives a later visit.
                    If Not rbRightToLeft.Checked AndAlso Not rbLeftToRight.Checked Then
                        rbLeftToRight.Checked = True
                    End If
                End If

            Else
                If Not rbRightToLeft.Checked AndAlso Not rbLeftToRight.Checked Then
                    rbLeftToRight.Checked = True
                End If
            End If
        Else
            ' New application not in edit mode: on the first show the direction always starts as
            ' left-to-right, and the default language may change it below.
            If Not MyBase.IsEditMode AndAlso Not MyBase.IsVisibleOnce Then
                rbLeftToRight.Checked = True
            End If
        End If

        If Not MyBase.IsEditMode OrElse Me._shouldGreyOutSomeFields Then


            If Not MyBase.IsVisibleOnce Then

                ' _initializing suppresses the ShouldValidate side effect of cbFormatting changes
                ' while the combo box is filled and its default chosen.
                _initializing = True
                If cbFormatting.Items.Count = 0 Then
                    Call PopulateCultureLists()
                End If
                _initializing = False
                If Not IsEditMode Then
                    If Me.cbFormatting.SelectedIndex >= 0 Then
                        _previousCulture = cbFormatting.Items(cbFormatting.SelectedIndex).Value
                    End If
                    If Me.lbxSelectedLanguages.Items.Count > 0 Then
                        ' Direction follows the first two characters of the default language id,
                        ' e.g. "he-IL.Author" gives "he", which IsLanguageRTL treats as
                        ' right-to-left; the id must be at least two characters long.
                        Dim langCode As String = lbxSelectedLanguages.Items(0).Value.Substring(0, 2)
                        Me.rbRightToLeft.Checked = Me.IsLanguageRTL(langCode)
                        Me.rbLeftToRight.Checked = Not rbRightToLeft.Checked
                        Me._previousLanguageCode = langCode
                        Me._previousUICulture = lbxSelectedLanguages.Items(0).Value
                    End If
                End If

                ' Cleared so that later visits in the same mode no longer take the theme-based
                ' path or refill the cultures.
                _shouldGreyOutSomeFields = False
            End If


        End If


        If lbxLanguages.Visible Then
            lbxLanguages.Focus()
        End If

        _FreezeFormatting = False

    End Sub

    Private Sub InitializeCompilerUI(ByVal language As System.Management.CodeLanguage)


    End Sub

    ''' <summary>
    ''' Fills cbFormatting with the ResxManager cultures whose value appears in Languages.xml, in
    ''' list order. Row 0 is chosen first, then the designer's session culture replaces it if
    ''' present, otherwise the current thread culture if present.
    ''' </summary>
    Private Sub PopulateCultureLists()
        Try
            Me.cbFormatting.SuspendLayout()
            Me.cbFormatting.Items.Clear()
            Dim templist As New SortedList

            Dim culture As CultureInfo = Nothing
            Dim displayName As String = ""
            Dim ietfName As String = ""

            For Each item As OptionValuePair In ResxManager.Instance.CulturesList
                If IsWin7Language(item.value) Then
                    Me.cbFormatting.Items.Add(New ListItem(item.display, item.value))
                End If
            Next

            Me.cbFormatting.SelectedIndex = 0

            ' FindValue returns -1 for a missing or blank session entry, so the search then falls
            ' through to the current culture.
            Dim index As Integer = FindValue(cbFormatting, CType(SessionState.Item("DesignerCulture"), String))
            If index > -1 Then
                Me.cbFormatting.SelectedIndex = index
            Else
                index = FindValue(cbFormatting, System.Globalization.CultureInfo.CurrentCulture.Name)
                If index > -1 Then
                    Me.cbFormatting.SelectedIndex = index
                End If
            End If
        Finally
            Me.cbFormatting.ResumeLayout(True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the credit or translation notice in lblAuthorInfo for a selected language id. The
    ''' resource's own culture is compared with the culture its author declared, and a blank label
    ''' is shown when the library has no resource for the id.
    ''' </summary>
    Private Sub UpdateAuthorInformation(ByVal uiCulture As String)
        Dim resource As ResourceObj = ResxManager.Instance.GetResourceFromLibrary(uiCulture)
        If IsNothing(resource) Then
            Me.lblAuthorInfo.Text = ""
            Exit Sub
        End If

        Dim results As String = ""

        Dim needsTranslationExact As Boolean = False
        Dim needsTranslationTryAndMatch As Boolean = False

        Dim ourCulture As CultureInfo = resource.Culture
        ' ourCuiture2Letter holds the full culture name and ourRegion the text after its fourth
        ' character, e.g. "pt-BR" gives "BR"; ourCuiture3Letter holds the two-letter ISO language,
        ' "pt".
        Dim ourCuiture2Letter As String = ourCulture.Name
        Dim ourCuiture3Letter As String = ourCulture.TwoLetterISOLanguageName
        Dim ourRegion As String = ""
        If ourCuiture2Letter.Length > 2 Then ourRegion = ourCuiture2Letter.Substring(3)

        Dim author As String = resource.GetAuthor.Trim()
        Dim company As String = resource.GetCompany.Trim
        Dim authorCulture As String = resource.GetAuthorCulture.Trim()

        Dim authorCultureDisplayLanguage As String = ""
        Dim authorCultureDisplayRegion As String = ""

        ' The author culture is split the same way: its first two characters are the language and
        ' anything from index 3 is the region, e.g. "es-MX" gives "es" and "MX". A non-empty value
        ' must have at least two characters.
        If (authorCulture <> "") Then
            authorCultureDisplayLanguage = authorCulture.Substring(0, 2)
            If authorCulture.Length > 3 Then
                authorCultureDisplayRegion = authorCulture.Substring(3)
            End If
        End If

        ' Runs only when the author culture differs, ignoring case, from the full uiCulture id. A
        ' differing language, e.g. resource de-DE with author culture fr-FR, needs a full
        ' translation. The same language with a differing declared region, e.g. es-ES with es-MX,
        ' needs only adjustment, and so does a "CHT" region when uiCulture lacks "-CHT".
        If (authorCulture.ToUpper(CultureInfo.InvariantCulture) <> uiCulture.ToUpper(CultureInfo.InvariantCulture)) Then
            If (ourCuiture3Letter.ToUpper(CultureInfo.InvariantCulture) <> authorCultureDisplayLanguage.ToUpper(CultureInfo.InvariantCulture)) Then
                needsTranslationExact = True
            ElseIf (authorCultureDisplayRegion <> "") AndAlso (ourRegion.ToUpper(CultureInfo.InvariantCulture) <> authorCultureDisplayRegion.ToUpper(CultureInfo.InvariantCulture)) Then
                needsTranslationTryAndMatch = True
            ElseIf (Not uiCulture.Contains("-CHT")) AndAlso (ourRegion.ToUpper(CultureInfo.InvariantCulture) = "CHT") Then
                needsTranslationTryAndMatch = True
            End If
        End If

        ' The credit lists the author, then the company on a new line, or only the company when
        ' there is no author; a heading is added only when either is present.
        If (author <> "") Then
            results = author
            If (company <> "") Then results &= vbCrLf & company
        Else
            results = company
        End If

        If (results <> "") Then
            results = "Translation provided courtesy of: " & vbCrLf & results & vbCrLf
        End If

        ' A full translation replaces the credit text outright. The EN branch is reached only with
        ' an empty language code and a uiCulture starting with "EN": "EN" and "EN-US" then need
        ' nothing more, while any other English variant gets the adjustment note.
        If needsTranslationExact Then
            If ourCuiture3Letter <> "" OrElse Not uiCulture.ToUpper.StartsWith("EN") Then
                results = "Requires translation from English."
            Else
                If uiCulture.ToUpper = "EN" OrElse uiCulture.ToUpper = "EN-US" Then
                    needsTranslationTryAndMatch = False
                Else
                    needsTranslationTryAndMatch = True
                End If
            End If
        End If

        ' Looks up the supported UI culture named exactly uiCulture and takes the text between the
        ' parentheses of its display name, e.g. "French (Canada)" gives "Canada". The note about
        ' country-specific changes is appended whether or not a match is found.
        If needsTranslationTryAndMatch Then
            Dim displayMatchExactRegion As String = ""
            Dim matchCulture As CultureInfo

            'Try to find an exact matching region in iana names - there is a known difference
            Dim suppportedUICultures As CultureInfo() = G10NRoutines.GetSupportedUICultures()
            matchCulture = Nothing
            For Each matchCulture In suppportedUICultures
                If Not IsNothing(matchCulture) Then
                    If matchCulture.Name = uiCulture Then
                        displayMatchExactRegion = matchCulture.DisplayName
                        Dim locstart As Integer = displayMatchExactRegion.IndexOf("(", StringComparison.InvariantCulture)
                        If locstart >= 0 Then
                            displayMatchExactRegion = displayMatchExactRegion.Substring(locstart + 1)
                        End If
                        locstart = displayMatchExactRegion.IndexOf(")", StringComparison.InvariantCulture)
                        If locstart >= 0 Then
                            displayMatchExactRegion = displayMatchExactRegion.Substring(0, locstart)
                        End If
                        Exit For
                    End If
                End If
            Next

            results &= vbCrLf & "Translation may require minor changes for use in a specific country."
        End If

        ' Each entry in the list is bounded by pipes, and an author matches either by name alone
        ' or as "language.name" using the author culture's language. For a listed author the
        ' credit is replaced by a translation notice, or cleared when both the author culture and
        ' uiCulture are en-US.
        If author <> "" Then
            ' Authors (or Authors with authorCultureDislayLanguage that match uiCulture) authorCodes that are allowed default translations.
            Dim authorList As String = "|af.Pieter Voorbeeld|" & _
                "Juan Ejemplo, Ana Muestra, Lucia Prueba, Carmen Modelo|" & _
                "Ahmet Ornek|" & _
                "Jens Eksempel|" & _
                "Matti Esimerkki|" & _
                "Dan Dugma|" & _
                "Ivan Primjer|" & _
                "John Sample|" & _
                "Ola Nordmann|" & _
                "Joao Exemplo|" & _
                "Somchai Tuayang|" & _
                "Wei Shili|" & _
                "John Sample|"
            ' Wrapping the searched text in pipes prevents partial matches, e.g. a shorter name
            ' that is only a substring of a listed one.
            If authorList.Contains("|" & author & "|") OrElse authorList.Contains("|" & authorCultureDisplayLanguage & "." & author & "|") Then
                If authorCulture = "en-US" AndAlso uiCulture = "en-US" Then
                    results = ""
                ElseIf needsTranslationExact Then
                    results = "Requires translation from English."
                Else
                    results = "May require some translation from English."
                End If
            End If
        End If

        lblAuthorInfo.Text = results
    End Sub

    ''' <summary>
    ''' Index of the first ListItem whose Value equals val exactly and case-sensitively; -1 for
    ''' Nothing, blank or no match. Every item must be a ListItem, or the loop's cast fails.
    ''' </summary>
    Private Function FindValue(ByVal combobx As ComboBox, ByVal val As String) As Integer
        If val Is Nothing OrElse val.Trim = "" Then
            Return -1
        End If
        Dim Found As Boolean = False
        Dim current As Integer = 0
        For Each valueItem As ListItem In combobx.Items
            If valueItem.Value.Equals(val) Then
                Found = True
                Exit For
            End If
            current += 1
        Next
        If Not Found Then
            Return -1
        End If
        Return current
    End Function


    ''' <summary>
    ''' Same search for a list box. With noAuthor, each item value is cut at its first dot before
    ''' the comparison, e.g. "de-DE.Author" matches "de-DE"; a dot at position 0 is kept.
    ''' </summary>
    Private Function FindValue(ByVal listbx As ListBox, ByVal val As String, Optional ByVal noAuthor As Boolean = False) As Integer
        If val Is Nothing OrElse val.Trim = "" Then
            Return -1
        End If
        Dim Found As Boolean = False
        Dim current As Integer = 0
        For Each valueItem As ListItem In listbx.Items
            Dim val2 As String = valueItem.Value
            If noAuthor Then
                Dim pos As Integer = val2.IndexOf(".")
                If pos > 0 Then
                    val2 = val2.Substring(0, pos)
                End If
            End If
            If val2.Equals(val) Then
                Found = True
                Exit For
            End If
            current += 1
        Next
        If Not Found Then
            Return -1
        End If
        Return current
    End Function

    Protected Overrides Sub OnBack()
        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Back, "")
        MyBase.OnBack()
    End Sub

    ''' <summary>
    ''' The base navigation runs first; afterwards the display text of each highlighted row in
    ''' lbxSelectedLanguages, not of every row, is recorded.
    ''' </summary>
    Protected Overrides Sub OnNext()
        MyBase.OnNext()
        Dim SelectedColumns As New List(Of String)()
        Dim tempView As Object
        For Each tempView In Me.lbxSelectedLanguages.SelectedItems
            SelectedColumns.Add(tempView.ToString())
        Next
        Tracking.SaveTrack(myLocation, TrackItem.UserAction.Next, SelectedColumns)

    End Sub

    ''' <summary>
    ''' IsValidated is set first, so a visit that changed nothing and returns early still counts as
    ''' valid. Otherwise all errors are collected and shown together, and cancelling the event stops
    ''' the wizard from moving on.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As CancelEventArgs)
        Dim errorList As New ArrayList(10)
        Dim result As String = ""
        Dim discreetWizard As AppWizard = CType(Wizard, AppWizard)

        IsValidated = True

        If Not Me.ShouldValidate Then
            'We always want to do the IsValidated check
            Return
        End If

        ' Currently this page is error free, but the ShowErrors call must be here
        '  since some other page may need to flip back to the app info page.
        Dim UpdateOutOfSync As Boolean = False

        Wizard.Cursor = Cursors.WaitCursor
        ' Reading Formatting and Messages can itself call OnShowStep if this step was never shown.
        result = AppWizardUtils.ValidateCultureFormatting(Formatting)
        If result <> "" Then
            errorList.Add(result)
        End If

        result = AppWizardUtils.ValidateCultureMessages(Messages)
        If result <> "" Then
            errorList.Add(result)
        End If

        ' btnAdd_Click already refuses a second language without the feature; this also catches
        ' more than one language restored from earlier wizard state.
        If (SelectedLanguages.Count > 1) AndAlso Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiLingual) Then
            result = "The Multi-lingual feature is not available in this GalvaVik Designer product edition."
            errorList.Add(result)
        End If

        If errorList.Count > 0 Then
            Tracking.SaveTrack(myLocation, TrackItem.UserAction.Error, errorList)
            WizardUtils.ShowErrors(Me.Wizard.Parent, "Application Wizard", errorList)
            discreetWizard.Cursor = Cursors.Default
            IsValidated = False
            e.Cancel = True 'This will cause the wizard to not call OnBack() or OnNext()
        End If
    End Sub

    ''' <summary>
    ''' After a new application has been processed successfully, the step is switched into edit mode
    ''' and shown again with _shouldGreyOutSomeFields set. The direction is then re-read from the
    ''' generated theme; the lists are not rebuilt because _LanguagesInitialized stays True.
    ''' </summary>
    Protected Overrides Sub SuccessfulProcessingCleanup()

        Dim discreetWizard As AppWizard = CType(Wizard, AppWizard)
        If discreetWizard.Mode = AppWizard.EditMode.NewApplication Then
            IsVisibleOnce = False
            IsEditMode = True
            _shouldGreyOutSomeFields = True
            discreetWizard.Mode = AppWizard.EditMode.EditAppliction
            OnShowStep(Nothing)

        End If
    End Sub

    Protected Friend Overrides Sub HandleProcessingDone(ByVal success As Boolean, ByVal errors As ArrayList)
        ' This method is called when the processing work for this step is done' because the wizard is
        ' advancing backwards or forwards. When success is set, the current step can perform
        ' any post-processing before continuing (cleanup). If the current step determines that the
        ' wizard should not proceed then return false.
        MyBase.HandleProcessingDone(success, errors)
    End Sub


    ''' <summary>
    ''' Case-sensitive prefix test on a lowercase code. It works both for a two-letter code and for
    ''' a full id such as "fa-IR.Author", e.g. "ur-PK" gives True and "en-US" gives False.
    ''' </summary>
    Private Function IsLanguageRTL(ByVal language As String) As Boolean
        If language.StartsWith("ar") Then Return True
        If language.StartsWith("di") Then Return True 'Dinka
        If language.StartsWith("fa") Then Return True
        If language.StartsWith("he") Then Return True
        If language.StartsWith("pa") Then Return True 'Punjabi
        If language.StartsWith("sy") Then Return True 'Syriac
        If language.StartsWith("ur") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Any user change of formatting culture after initialization makes the next OnValidateStep do
    ''' its checks.
    ''' </summary>
    Private Sub cbFormatting_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbFormatting.SelectedIndexChanged
        If Not _initializing Then
            ShouldValidate = True
        End If
    End Sub

    ''' <summary>
    ''' Called after every add, remove or set-default. When row 0 holds a new id, the direction
    ''' follows IsLanguageRTL and cbFormatting moves to the matching culture. The culture is matched
    ''' exactly without the author part, otherwise by language with "en" mapped to "en-US", e.g.
    ''' "pt-BR.X" tries "pt-BR", then the first value "pt" or one starting with "pt-".
    ''' </summary>
    Private Sub DefaultLanguageChanged()
        If Not _initializing Then
            ShouldValidate = True
            Dim uiCulture As String = ""
            If Me.lbxSelectedLanguages.Items.Count > 0 Then
                uiCulture = Me.lbxSelectedLanguages.Items(0).Value

                If Me._previousUICulture <> uiCulture Then
                    Me._previousUICulture = uiCulture

                    Me.rbRightToLeft.Checked = Me.IsLanguageRTL(uiCulture)
                    Me.rbLeftToRight.Checked = Not rbRightToLeft.Checked

                    Dim index As Integer = -1
                    Dim culture As String = uiCulture
                    If (culture.Contains(".")) Then
                        culture = culture.Substring(0, culture.IndexOf("."))
                    End If
                    Dim i As Integer = 0
                    For Each item As ListItem In Me.cbFormatting.Items
                        If item.Value = culture Then
                            index = i
                            Exit For
                        End If
                        i += 1
                    Next
                    If (index < 0) Then
                        ' Cutting is done only when the dash is past position 0, so a value
                        ' starting with "-" keeps its text.
                        If (culture.IndexOf("-") >= 1) Then
                            culture = culture.Substring(0, culture.IndexOf("-"))
                        End If
                        If (culture = "en") Then
                            culture = "en-US"
                        End If
                        i = 0
                        For Each item As ListItem In Me.cbFormatting.Items
                            If item.Value = culture OrElse item.Value.StartsWith(culture & "-") Then
                                index = i
                                Exit For
                            End If
                            i += 1
                        Next
                    End If
                    If index >= 0 Then
                        cbFormatting.SelectedIndex = index
                    End If

                    ' While the advanced fields are still hidden, clicking the button reveals
                    ' them, so that the user sees the direction and formatting that were just
                    ' changed; the button hides itself, so this happens at most once.
                    If Me.btnAdvanced.Visible Then
                        btnAdvanced.PerformClick()
                        btnSetDefault.Focus()
                    End If
                End If
            End If
        End If

        ' Reached on every call, whether or not the default changed or _initializing is set.
        ShouldValidate = True

    End Sub

    Private Sub rbRightToLeft_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbRightToLeft.CheckedChanged
        ShouldValidate = True
    End Sub

    Private Sub rbLeftToRight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbLeftToRight.CheckedChanged
        ShouldValidate = True
    End Sub

    ''' <summary>
    ''' Chooses a row in lbxLanguages for the designer's session UI culture: first "culture.author"
    ''' using the author of the application's resx, then the culture with authors ignored, then the
    ''' current culture with authors ignored. The chosen value and its two-letter prefix are
    ''' recorded for later fallbacks.
    ''' </summary>
    Private Sub SetDefaultLanguage()
        Dim pDefaultRes As String = CommonUtils.GetApplicationResxPath

        Dim author As String = ""
        If pDefaultRes <> "" And File.Exists(pDefaultRes) Then
            Dim res As New ResourceObj(pDefaultRes, True)
            author = res.GetAuthor().Trim
        End If

        Dim index As Integer
        If author <> "" Then
            index = FindValue(lbxLanguages, CStr(SessionState.Item("DesignerUICulture") & "." & author))
        Else
            index = -1
        End If
        If index < 0 Then
            index = FindValue(lbxLanguages, CType(SessionState.Item("DesignerUICulture"), String), True)
        End If
        If index > -1 Then
            lbxLanguages.SelectedIndex = index
        Else
            index = FindValue(lbxLanguages, System.Globalization.CultureInfo.CurrentCulture.Name, True)
            If index > -1 Then
                lbxLanguages.SelectedIndex = index
            End If
        End If
        If lbxLanguages.SelectedIndex >= 0 Then
            _previousCulture = lbxLanguages.Items(lbxLanguages.SelectedIndex).Value
            Me._previousLanguageCode = lbxLanguages.Items(lbxLanguages.SelectedIndex).Value.Substring(0, 2)
        Else
            _previousCulture = ""
            _previousLanguageCode = ""
        End If
    End Sub

    ''' <summary>
    ''' Builds lbxLanguages once. For each UI culture in Languages.xml, every library resource whose
    ''' value, without its author part, equals that culture becomes its own row, one per author; a
    ''' culture without resources is added under its own display name. SelectedLanguages is then
    ''' seeded, or reused from earlier state, and the default row is marked.
    ''' </summary>
    Private Sub InitializeLanguages()
        If Not _LanguagesInitialized Then

            Me.lbxLanguages.SuspendLayout()
            Me.lbxLanguages.Items.Clear()
            Me.lbxLanguages.Sorted = True
            Dim NewIndex As Integer


            Dim resourceItem As OptionValuePair

            Dim sortedResources As SortedList = ResxManager.Instance.GetSortedResourceLibrary()
            For Each resourceItem In ResxManager.Instance.UICulturesList
                Dim key As String
                Dim keyFound As Boolean = False
                For Each key In sortedResources.Keys
                    Dim value As String = CType(sortedResources(key), String)
                    Dim compareValue As String = value
                    If compareValue.Contains(".") Then
                        compareValue = compareValue.Substring(0, compareValue.IndexOf("."))
                    End If
                    If compareValue = resourceItem.value Then
                        keyFound = True
                        If Not IsWin7Language(resourceItem.value) Then
                            ' This Continue For skips to the next resource key of the inner loop;
                            ' keyFound is already True, so the culture is not added again by the
                            ' fallback below.
                            Continue For
                        End If
                        Dim listItemC As New ListItem(key, value)
                        NewIndex = lbxLanguages.Items.Add(listItemC)
                        ' Rows are pre-highlighted only when lbxSelectedLanguages already has
                        ' rows, matching SelectedLanguages entries by ResourceObj.Text.
                        If (Not Me.SelectedLanguages Is Nothing AndAlso lbxSelectedLanguages.Items.Count > 0) Then
                            Dim resource As New ResourceObj(listItemC.Value, False)
                            For Each sr As ResourceObj In Me.SelectedLanguages
                                If sr.Text = resource.Text Then
                                    lbxLanguages.SetSelected(NewIndex, True)
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Next
                If Not keyFound Then
                    If Not IsWin7Language(resourceItem.value) Then
                        Continue For
                    End If
                    Dim item As New ListItem(resourceItem.display, resourceItem.value)
                    NewIndex = lbxLanguages.Items.Add(item)
                    If (Not Me.SelectedLanguages Is Nothing AndAlso lbxSelectedLanguages.Items.Count > 0) Then
                        Dim resource As New ResourceObj(item.Value, False)
                        For Each sr As ResourceObj In Me.SelectedLanguages
                            If sr.Text = resource.Text Then
                                lbxLanguages.SetSelected(NewIndex, True)
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next resourceItem


            ' With nothing chosen yet, ResxManager's selected languages are used. If that is also
            ' empty, the culture SetDefaultLanguage found becomes the only entry, then the
            ' designer's culture is moved to the top and labelled as default.
            If (Me.SelectedLanguages Is Nothing OrElse Me.SelectedLanguages.Count = 0) Then
                ResxManager.Instance.RefreshSelectedLanguages()
                Me.SelectedLanguages = ResxManager.Instance.SelectedLanguages
                SetDefaultLanguage()
                If Me.SelectedLanguages.Count = 0 AndAlso ((Not Me._previousCulture Is Nothing) AndAlso Me._previousCulture.Trim <> "") Then
                    Me.SelectedLanguages.Add(New ResourceObj(Me._previousCulture, False))
                End If
                If Me.SelectedLanguages.Count > 0 Then
                    GenerateSelectedLanguagesList()

                    InitializeDefaultLanguage()
                    SetDefaultLable()
                End If
            Else
                ' set the UI according to the previous state of the wizard
                GenerateSelectedLanguagesList()
                SetDefaultLable()
            End If

            ' Highlighting row 0 raises lbxSelectedLanguages' SelectedIndexChanged, which fills
            ' the author information for the default language.
            If Me.lbxSelectedLanguages.Items.Count > 0 Then
                Me.lbxSelectedLanguages.SetSelected(0, True)
                For x As Integer = 0 To Me.lbxLanguages.Items.Count - 1
                    If Me.lbxSelectedLanguages.Items(0).Value = Me.lbxLanguages.Items(x).Value Then
                        Me.lbxLanguages.SetSelected(x, True)
                    End If
                Next
            End If

            ' Activate the UI change only done once
            _LanguagesInitialized = True
            Me.lbxLanguages.ResumeLayout()

        End If
    End Sub

    ''' <summary>
    ''' Moves every highlighted row of lbxLanguages into lbxSelectedLanguages and appends its
    ''' ResourceObj to SelectedLanguages, keeping both in step. A row already present is highlighted
    ''' instead of added. Without the multi-lingual feature nothing can be added once one language
    ''' is selected.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If (lbxLanguages.SelectedIndices.Count = 0) Then Exit Sub
        If Me.lbxSelectedLanguages.Items.Count > 0 AndAlso Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.MultiLingual) Then
            GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.MultiLingual)
            Exit Sub
        End If

        Me.lbxLanguages.SuspendLayout()
        Me.lbxSelectedLanguages.SuspendLayout()

        Me.lbxSelectedLanguages.SelectedIndex = -1
        Dim nextIndex, adaptedCntr As Integer
        Dim alreadyFirst As Boolean
        Dim existSelectedItems As New List(Of Integer)()
        Dim removedSelectedItems As New List(Of Integer)()
        Me.lbxSelectedLanguages.SuspendLayout()
        _MultiLangButtonWasClicked = True
        Dim lastSelected As Integer = 0
        Dim sitem As String = ""
        ' Highlighted selected rows whose text is absent from lbxLanguages are collected here and
        ' unhighlighted after the move.
        For Each lastSelected In Me.lbxSelectedLanguages.SelectedIndices
            sitem = Me.lbxSelectedLanguages.Items(lastSelected).ToString()
            If Me.lbxLanguages.FindStringExact(sitem) < 0 Then
                removedSelectedItems.Add(lastSelected)
            End If
        Next
        For Each lastSelected In Me.lbxLanguages.SelectedIndices
            existSelectedItems.Add(lastSelected)
        Next
        ' The last highlighted index is kept so the same position is highlighted again after the
        ' moved rows are removed, letting the user keep adding down the list.
        lastSelected = Me.lbxLanguages.SelectedIndices(Me.lbxLanguages.SelectedIndices.Count - 1)

        'workaround -we need this index later for setting
        'the next default selected item.

        alreadyFirst = False 'so we can set the default language to the default default language in the list

        'undo default case
        If lbxSelectedLanguages.Items.Count > 0 Then
            ' The default suffix is removed first so that the Contains check compares plain text;
            ' it is appended again below to whatever row is then first.
            Dim firstItem As ListItem = CType(lbxSelectedLanguages.Items(0), ListItem)
            If firstItem.Text.IndexOf(defaultString, StringComparison.InvariantCulture) <> -1 Then
                'remove default text and set it later
                firstItem.Text = firstItem.Text.Substring(0, firstItem.Text.IndexOf(defaultString, StringComparison.InvariantCulture))
                lbxSelectedLanguages.Items(0) = firstItem
            End If
        End If

        adaptedCntr = 0
        Dim resourceItem As ListItem
        For Each resourceItem In Me.lbxLanguages.SelectedItems
            Dim res As New ResourceObj(resourceItem.Value, False)
            ' Separator rows and rows with an empty value are never moved.
            If resourceItem.Value = "--------------------------------------------------------------------" _
               OrElse resourceItem.Value = "" Then
                ' Skip over non-language separating lines
            Else
                'Can't use any object property but you can make a new one
                Dim newResourceItem As New ListItem(resourceItem.Text, resourceItem.Value)
                ' ListItem equality compares both Text and Value, so a language is added only when
                ' no row with identical text and value exists.
                If Me.lbxSelectedLanguages.Items.Contains(newResourceItem) Then
                    nextIndex = Me.lbxSelectedLanguages.FindStringExact(resourceItem.Text)
                    Me.lbxSelectedLanguages.SelectedIndex = nextIndex
                Else  'do the actual add
                    Me.lbxSelectedLanguages.Items.Add(newResourceItem)
                    ' adaptedCntr counts the rows that were really added so they can be
                    ' highlighted afterwards, e.g. with 2 existing rows and 3 added, rows 2 to 4
                    ' are highlighted.
                    adaptedCntr += 1
                    Me.SelectedLanguages.Add(res) 'add a selected ResourceObj to the selected list
                End If
            End If
        Next
        If Me.lbxSelectedLanguages.Items.Count > 0 Then
            Dim firstItem As ListItem = CType(Me.lbxSelectedLanguages.Items(0), ListItem)
            If firstItem.Text.IndexOf(defaultString, StringComparison.InvariantCulture) = -1 Then
                firstItem.Text &= defaultString
                Me.lbxSelectedLanguages.Items(0) = firstItem
            End If
        End If

        ' Indices are removed in descending order so earlier removals do not shift the rest, e.g.
        ' removing 2 and then 5 ascending would delete the row that had moved into 4.
        existSelectedItems.Reverse()
        For Each item As Integer In existSelectedItems
            Me.lbxLanguages.Items.RemoveAt(item)
        Next
        existSelectedItems.Reverse()

        For Each item As Integer In removedSelectedItems
            Me.lbxSelectedLanguages.SetSelected(item, False)
        Next

        If lastSelected < Me.lbxLanguages.Items.Count Then
            Me.lbxLanguages.SetSelected(lastSelected, True)
        End If
        For nextIndex = (Me.lbxSelectedLanguages.Items.Count - adaptedCntr) To Me.lbxSelectedLanguages.Items.Count - 1
            Me.lbxSelectedLanguages.SetSelected(nextIndex, True)
        Next
        ' The default changes here when the list was empty before this add.
        DefaultLanguageChanged()
        Me.lbxSelectedLanguages.ResumeLayout()
        Me.lbxLanguages.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Reveals the direction and formatting controls and hides the button itself, so this runs at
    ''' most once per instance.
    ''' </summary>
    Private Sub btnAdvanced_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdvanced.Click
        btnAdvanced.Visible = False
        lblTextDirection.Visible = True
        rbLeftToRight.Visible = True
        rbRightToLeft.Visible = True
        FormattingLbl.Visible = True
        UserFormattingTip.Visible = True
        userMessagesTip.Visible = True
        cbFormatting.Visible = True
        Label1.Visible = True

        Me.cbFormatting.Focus()
    End Sub

    ''' <summary>
    ''' Moves highlighted selected rows back to lbxLanguages without their default suffix, removes
    ''' the matching SelectedLanguages entries, and rebuilds the selected list. The row that
    ''' followed the last removed one is then highlighted, or the new last row when none followed.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim item As ListItem
        Dim newIndex, nextIndex As Integer
        Dim removeCntrs As List(Of Integer)
        Dim th As New ListItem
        _MultiLangButtonWasClicked = True
        removeCntrs = New List(Of Integer)
        nextIndex = 0 'default as the first language but preset the first time
        Dim alreadyFirst As Boolean = False
        If Me.lbxSelectedLanguages.SelectedIndices.Count = 0 Then
            Exit Sub
        ElseIf Me.lbxSelectedLanguages.SelectedIndices.Count = 1 Then
            nextIndex = Me.lbxSelectedLanguages.SelectedIndex
        Else
            nextIndex = Me.lbxSelectedLanguages.SelectedIndices(Me.lbxSelectedLanguages.SelectedIndices.Count - 1)
        End If
        Me.lbxLanguages.SuspendLayout()
        Me.lbxSelectedLanguages.SuspendLayout()
        ' th captures the row after the last highlighted one before the list is rebuilt; it is
        ' found again afterwards by its Value.
        If Me.lbxSelectedLanguages.Items.Count > nextIndex + 1 Then
            th = CType(Me.lbxSelectedLanguages.Items(nextIndex + 1), ListItem)
            alreadyFirst = True
        End If
        Me.lbxLanguages.SelectedItem = Nothing
        For Each newIndex In Me.lbxSelectedLanguages.SelectedIndices
            item = CType(Me.lbxSelectedLanguages.Items(newIndex), ListItem)
            item.Text = item.Text.Replace(defaultString, "")
            nextIndex = Me.lbxLanguages.Items.Add(item)
            ' Multiple items the defaultly selected and then remove
            '       To fix that, first select the next index, then call lbxLanguage.selectednex
            Me.lbxLanguages.SetSelected(nextIndex, True)
            ' SelectedIndices come in ascending order, so inserting at the front gives descending
            ' indices; removing 1 and 3 then removes 3 first and leaves index 1 valid. This relies
            ' on SelectedLanguages matching the rows index for index.
            removeCntrs.Insert(0, newIndex)
        Next newIndex
        For Each newIndex In removeCntrs
            Me.SelectedLanguages.RemoveAt(newIndex)
        Next
        ' Rebuilding regenerates ids and display texts from SelectedLanguages, so the default
        ' suffix has to be reapplied.
        GenerateSelectedLanguagesList()
        SetDefaultLable()

        'set the next default only if there are selected
        If Me.lbxSelectedLanguages.Items.Count > 0 Then
            If alreadyFirst = False Then
                Me.lbxSelectedLanguages.SetSelected(Me.lbxSelectedLanguages.Items.Count - 1, True)
            Else
                For nextIndex = 0 To Me.lbxSelectedLanguages.Items.Count - 1
                    If Me.lbxSelectedLanguages.Items(nextIndex).Value = th.Value Then
                        Me.lbxSelectedLanguages.SetSelected(nextIndex, True)
                    End If
                Next nextIndex
            End If
        End If
        DefaultLanguageChanged()
        Me.lbxSelectedLanguages.ResumeLayout()
        Me.lbxLanguages.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Shared cache of the culture codes from Languages.xml, loaded on the first IsWin7Language
    ''' call and then used by all instances. If loading fails the list stays empty and is not
    ''' reloaded, so every later check returns False.
    ''' </summary>
    Private Shared _Langs As List(Of String)

    Private Shared Function IsWin7Language(ByVal lang As String) As Boolean
        If _Langs Is Nothing Then
            _Langs = New List(Of String)
            Dim filePath As String = SharedUtils.GetDesignerPath("", "Languages.xml")
            Try
                Dim doc As New XmlDocument
                ' With no resolver, external references in the file are not fetched while it is
                ' loaded.
                doc.XmlResolver = Nothing
                doc.Load(filePath)
                ' Every "lang" element anywhere in the document contributes its inner text; later
                ' checks are exact and case-sensitive.
                Dim ols As XmlNodeList = doc.GetElementsByTagName("lang")
                For Each ol As XmlNode In ols
                    _Langs.Add(ol.InnerText)
                Next
            Catch ex As Exception             ' file doesn't parse so return empty result
            End Try
        End If

        If _Langs.Contains(lang) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds lbxSelectedLanguages from SelectedLanguages in order. The id is the culture name
    ''' plus "." and the author (falling back to AuthorId), except for en-US or when there is no
    ''' author. " by author" is added only when the library has more than one resource for that
    ''' culture and the author is not the one excluded text, e.g. "German (Germany) by A" with id
    ''' "de-DE.A".
    ''' </summary>
    Private Sub GenerateSelectedLanguagesList()
        Me.lbxSelectedLanguages.SuspendLayout()
        Me.lbxSelectedLanguages.Items.Clear()
        Dim first As Boolean = True
        For Each resource As ResourceObj In SelectedLanguages()
            Dim author As String = resource.GetAuthor().Trim()
            If author = "" AndAlso resource.AuthorId IsNot Nothing Then author = resource.AuthorId.Trim()
            Dim id As String = resource.Culture.Name
            If id <> "en-US" Then
                id &= "." & author
            End If
            If author = "" Then
                id = resource.Culture.Name
            End If
            Dim displayText As String = resource.Culture.DisplayName
            If (ResxManager.Instance.ResourceCount(resource.Culture.Name) > 1) AndAlso author <> "" AndAlso author <> "Your name goes here" Then
                displayText &= " by " & author
            End If
            Dim item As New ListItem(displayText, id)
            Me.lbxSelectedLanguages.Items.Add(item)

            ' The same display text is removed from lbxLanguages so that a language cannot appear
            ' in both lists.
            Dim index As Integer = Me.lbxLanguages.FindStringExact(displayText)
            If index >= 0 Then
                Me.lbxLanguages.Items.RemoveAt(index)
            End If
        Next
        Me.lbxSelectedLanguages.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Moves the designer's session UI culture to the top of both lbxSelectedLanguages and
    ''' SelectedLanguages in lockstep: first with the application author, then ignoring authors,
    ''' else the current culture. Nothing moves when none is found.
    ''' </summary>
    Private Sub InitializeDefaultLanguage()
        lbxSelectedLanguages.SuspendLayout()
        Dim index As Integer

        Dim pDefaultRes As String = CommonUtils.GetApplicationResxPath
        Dim author As String = ""
        If pDefaultRes <> "" And File.Exists(pDefaultRes) Then
            Dim res As New ResourceObj(pDefaultRes, True)
            author = res.GetAuthor().Trim
        End If

        If author <> "" Then
            index = FindValue(lbxSelectedLanguages, CStr(SessionState.Item("DesignerUICulture") & "." & author))
        Else
            index = -1
        End If
        If index < 0 Then
            index = FindValue(lbxSelectedLanguages, CType(SessionState.Item("DesignerUICulture"), String), True)
        End If

        If index > -1 Then
            Dim Temp As Object = lbxSelectedLanguages.Items.Item(index)
            lbxSelectedLanguages.Items.Insert(0, Temp)
            ' Insert at 0 shifts the original entry down by one, so it is removed at index+1, e.g.
            ' moving index 2 inserts at 0 and removes index 3.
            lbxSelectedLanguages.Items.RemoveAt(index + 1)
            Temp = SelectedLanguages(index)
            SelectedLanguages.Insert(0, Temp)
            SelectedLanguages.RemoveAt(index + 1)
        Else
            ' If system default language is in the list, then move it to the top
            index = FindValue(lbxSelectedLanguages, System.Globalization.CultureInfo.CurrentCulture.Name, True)
            If index > -1 Then
                Dim Temp As Object = lbxSelectedLanguages.Items.Item(index)
                lbxSelectedLanguages.Items.Insert(0, Temp)
                lbxSelectedLanguages.Items.RemoveAt(index + 1)
                Temp = SelectedLanguages(index)
                SelectedLanguages.Insert(0, Temp)
                SelectedLanguages.RemoveAt(index + 1)
            End If
        End If
        lbxSelectedLanguages.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Appends the suffix without checking, so callers use it right after
    ''' GenerateSelectedLanguagesList, whose texts are plain. Reassigning Items(0) makes the list
    ''' box show the changed text.
    ''' </summary>
    Private Sub SetDefaultLable()
        If lbxSelectedLanguages.Items.Count > 0 Then
            Dim firstItem As ListItem = CType(lbxSelectedLanguages.Items(0), ListItem)
            firstItem.Text &= defaultString
            lbxSelectedLanguages.Items(0) = firstItem
        End If
    End Sub

    Private Sub lbxLanguages_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxLanguages.DoubleClick
        btnAdd_Click(sender, e)
    End Sub

    Private Sub lbxSelectedLanguages_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxSelectedLanguages.DoubleClick
        btnRemove_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Insert adds the highlighted languages like a double-click; the key is marked handled so the
    ''' list box does not process it as well.
    ''' </summary>
    Private Sub lbxLanguages_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbxLanguages.KeyDown
        If e.KeyCode = Keys.Insert Then
            lbxLanguages_DoubleClick(Nothing, Nothing)
            lbxLanguages.Select()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Delete removes the highlighted selected languages and then returns focus to the list.
    ''' </summary>
    Private Sub lbxSelectedLanguages_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbxSelectedLanguages.KeyDown
        If e.KeyCode = Keys.Delete Then
            lbxSelectedLanguages_DoubleClick(Nothing, Nothing)
            lbxSelectedLanguages.Focus()
            lbxSelectedLanguages.Select()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Works only with exactly one highlighted row. Its ResourceObj moves to index 0 of
    ''' SelectedLanguages, the rows are rebuilt from that order and relabelled, and
    ''' DefaultLanguageChanged then updates direction and formatting for the new default.
    ''' </summary>
    Private Sub btnSetDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetDefault.Click
        If Me.lbxSelectedLanguages Is Nothing Then
            Exit Sub
        End If
        If Me.lbxSelectedLanguages.SelectedIndices.Count <> 1 Then
            Exit Sub
        End If
        Dim associatedTableCnt As Integer = Me.lbxSelectedLanguages.SelectedIndex
        Dim th As ResourceObj = CType(Me.SelectedLanguages(associatedTableCnt), ResourceObj)
        Me.SelectedLanguages.RemoveAt(associatedTableCnt)
        Me.SelectedLanguages.Insert(0, th)
        GenerateSelectedLanguagesList()
        SetDefaultLable()
        DefaultLanguageChanged()
        Me.lbxSelectedLanguages.SetSelected(0, True)
    End Sub

    ''' <summary>
    ''' Shows the author information for the highlighted row, or for the first one when several are
    ''' highlighted; with no highlight the label is left as it is.
    ''' </summary>
    Private Sub lbxSelectedLanguages_SelectedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxSelectedLanguages.SelectedIndexChanged
        Dim tempIndex As Integer = 0
        If lbxSelectedLanguages.SelectedIndices.Count = 0 Then
            Return
        ElseIf lbxSelectedLanguages.SelectedIndices.Count = 1 Then
            tempIndex = lbxSelectedLanguages.SelectedIndex
        Else
            tempIndex = lbxSelectedLanguages.SelectedIndices(0)
        End If

        UpdateAuthorInformation(Me.lbxSelectedLanguages.Items(tempIndex).Value)
    End Sub
End Class
End Namespace
