' Implements the designer's Help menu and the license-failure message text. Each handler opens a
' local compiled help file when one exists; otherwise it opens a web page whose path carries the
' product's major.minor.build version. Other handlers open support, purchase, download and account
' pages in a browser. Context-sensitive help runs from Contents, which maps the selected tab and
' tree node to a topic key, into ShowHelp, which looks the key up in a case-insensitive topic map;
' InitializeTopicMaps fills that map once from HelpMap.xml, and GetTopicUrl also reads it. All
' state is shared: cached help paths and URLs, the topic maps and their loaded flag, and the
' ASP.NET registration choices that AspNetRegIIS hands to its worker thread.
#Region " Imports "

Imports System
Imports System.IO
Imports System.Collections
Imports System.Threading
Imports System.Windows.Forms
Imports GalvaVik.Tools
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Dialogs
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.Logging
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Web
Imports System.Xml

#End Region
'
Namespace DesignerUI
  ''' <summary>
  ''' Every member is Shared, so the class only groups menu handlers and message builders. Callers
  ''' invoke members on the type and never need an instance.
  ''' </summary>
  Friend Class HelpMenuHandler

    ' Error Msgs - Referred by "Dialogs\ActivationDialog.vb"
    Private Shared ReadOnly Property MilestoneFailMsg(ByVal failcode As String) As String
      Get
        ' The text is built in a fixed order: the conflict sentence, the support paragraph, the
        ' purchase line, the exit notice, then the identification block. Each part is followed by
        ' CrLf pairs so the message box shows separate paragraphs. A Nothing failcode throws at
        ' Trim.
        Dim contactInfo As String = ""
        contactInfo &= _failMsg1a & vbCrLf & vbCrLf
        contactInfo &= _failMsg2a & vbCrLf
        contactInfo &= _failMsg2b & vbCrLf
        contactInfo &= _failMsg2c & vbCrLf & vbCrLf
        contactInfo &= _failMsg3 & vbCrLf & vbCrLf
        contactInfo &= _failMsg4 & vbCrLf & vbCrLf
        ' The failcode is trimmed, upper-cased and prefixed with "-42" before it reaches
        ' GetErrorIDInfoMsg. For example, a failcode of " ab " becomes "-42AB", which then follows
        ' the serial number directly on the second line.
        contactInfo &= GetErrorIDInfoMsg("-42" & failcode.Trim.ToUpperInvariant)
        Return contactInfo
      End Get
    End Property

    Friend Shared ReadOnly Property BuildVerifyFailMsg(ByVal failcode As String) As String
      Get
        ' Uses the same layout and "-42" prefix as MilestoneFailMsg but leaves out the exit
        ' notice. The resulting text says nothing about the application closing.
        Dim contactInfo As String = ""
        contactInfo &= _failMsg1a & vbCrLf & vbCrLf
        contactInfo &= _failMsg2a & vbCrLf
        contactInfo &= _failMsg2b & vbCrLf
        contactInfo &= _failMsg2c & vbCrLf & vbCrLf
        contactInfo &= _failMsg3 & vbCrLf & vbCrLf
        contactInfo &= GetErrorIDInfoMsg("-42" & failcode.Trim.ToUpperInvariant)
        Return contactInfo
      End Get
    End Property

    Friend Shared ReadOnly Property CheckLicenseFailMsg(ByVal failcode As String) As String
      Get
        ' Opens with the wording for another user or machine. The failcode is passed on without
        ' the "-42" prefix, although GetErrorIDInfoMsg still trims and upper-cases it.
        Dim contactInfo As String = ""
        contactInfo &= _failMsg1b & vbCrLf & vbCrLf
        contactInfo &= _failMsg2a & vbCrLf
        contactInfo &= _failMsg2b & vbCrLf
        contactInfo &= _failMsg2c & vbCrLf & vbCrLf
        contactInfo &= _failMsg3 & vbCrLf & vbCrLf
        contactInfo &= _failMsg4 & vbCrLf & vbCrLf
        contactInfo &= GetErrorIDInfoMsg(failcode)
        Return contactInfo
      End Get
    End Property

    Friend Shared ReadOnly Property CheckLicenseWrongUserMsg(ByVal failcode As String) As String
      Get
        ' The opening sentence asks whether to reactivate, and _failMsg4b explains the Yes and No
        ' choices. The text therefore only reads correctly in a Yes/No message box. The purchase
        ' line and the plain exit notice are left out.
        Dim contactInfo As String = ""
        contactInfo &= _failMsg1c & vbCrLf & vbCrLf
        contactInfo &= _failMsg2a & vbCrLf
        contactInfo &= _failMsg2b & vbCrLf
        contactInfo &= _failMsg2c & vbCrLf & vbCrLf
        contactInfo &= _failMsg4b & vbCrLf & vbCrLf
        contactInfo &= GetErrorIDInfoMsg(failcode)
        Return contactInfo
      End Get
    End Property

    ''' <summary>
    ''' These fragments are joined only by the properties above. 2a, 2b and 2c form one paragraph
    ''' split over three lines, and the trailing double spaces keep the sentences apart once they
    ''' are joined.
    ''' </summary>
    Private Shared ReadOnly _failMsg1a As String = "Your GalvaVik Designer license appears to be in use on another machine.  "
    Private Shared ReadOnly _failMsg1b As String = "Your GalvaVik Designer license appears to be in use by another user or on another machine.  "
    Private Shared ReadOnly _failMsg1c As String = "This GalvaVik Designer license appears to be in use by another user.  Would you like to reactivate the license in your name?  "
    Private Shared ReadOnly _failMsg1d As String = "  -  You will need to also update the Named User on the My Account page at www.vendor.example/MyAccount.  "
    Private Shared ReadOnly _failMsg2a As String = "  -  If you feel this is an error, please email a screen shot of this "
    Private Shared ReadOnly _failMsg2b As String = "     error message to GalvaVik at service@vendor.example.  "
    Private Shared ReadOnly _failMsg2c As String = "     Include your contact information so we may reply promptly."
    Private Shared ReadOnly _failMsg3 As String = "  -  You may purchase additional product licenses at www.vendor.example/buy"
    Private Shared ReadOnly _failMsg4 As String = "GalvaVik Designer will exit when you press 'OK'."
    Private Shared ReadOnly _failMsg4b As String = "Press Yes, and reenter the Product Key to reactivate the license in your name.  Press No to exit GalvaVik Designer."
    Private Shared ReadOnly _failMsg5a As String = "GalvaVik Designer "
    Private Shared ReadOnly _failMsg5b As String = " Edition V"

    ''' <summary>
    ''' Builds three lines: edition and full version, then the serial number with the failcode
    ''' appended directly, then the host name. msg starts as Nothing, and VB's &amp; operator treats
    ''' Nothing as an empty string, so the first concatenation begins the text. A Nothing failcode
    ''' throws at Trim.
    ''' </summary>
    Friend Shared ReadOnly Property GetErrorIDInfoMsg(ByVal failcode As String) As String
      Get
        Dim msg As String
        Dim hostName As String
        msg = msg & _failMsg5a & LicenseFeatures.GetProductLevel & _failMsg5b & SharedUtils.GetVersionFull & vbCrLf
        ' The serial number and failcode have no separator. For example, serial "S1" with failcode
        ' "-42ab" yields "S1-42AB" on this line.
        msg = msg & LicenseManager.GetSerialNumber(Nothing) & failcode.Trim.ToUpperInvariant & vbCrLf
        hostName = HostInfo.GetHostName
        msg = msg & hostName & vbCrLf
        Return msg
      End Get
    End Property

    ''' <summary>
    ''' Name of the subfolder under the designer path that holds both compiled help files. The
    ''' local-file properties below combine it with the file name.
    ''' </summary>
    Private Shared _localHelpDir As String = "Help"
    ''' <summary>
    ''' Nothing until LocalHelpFile first runs. After that it keeps the resolved path for the rest
    ''' of the process.
    ''' </summary>
    Private Shared _localHelpFile As String
    Private Shared _localHelpExamplesFile As String

    ''' <summary>
    ''' Nothing here means the URL has not been built yet. Each web URL property fills its field on
    ''' first read and never rebuilds it.
    ''' </summary>
    Private Shared _webHelpUrl As String = Nothing
    Private Shared _webHelpExamplesUrl As String = Nothing
    Private Shared _frameworkVersion As String = ""

    ''' <summary>
    ''' The path is resolved once and cached whether or not the file exists. Every caller therefore
    ''' checks File.Exists itself before choosing between local and web help.
    ''' </summary>
    Friend Shared ReadOnly Property LocalHelpFile() As String
      Get
        If IsNothing(_localHelpFile) Then
          _localHelpFile = SharedUtils.GetDesignerPath(_localHelpDir, "GalvaVik_Designer_Help.chm")
        End If
        Return _localHelpFile
      End Get
    End Property

    ''' <summary>
    ''' Resolved lazily and cached like LocalHelpFile, but for the coding-examples help file in the
    ''' same Help folder.
    ''' </summary>
    Friend Shared ReadOnly Property LocalHelpExamplesFile() As String
      Get
        If IsNothing(_localHelpExamplesFile) Then
          _localHelpExamplesFile = SharedUtils.GetDesignerPath(_localHelpDir, "GalvaVik_Designer_Coding_Examples.chm")
        End If
        Return _localHelpExamplesFile
      End Get
    End Property

    ''' <summary>
    ''' The version string from GetVersionMajorMinorBuild is placed as one path segment before the
    ''' WebHelp folder. For example, a version of 9.1.0 gives a path containing /9.1.0/WebHelp/. The
    ''' URL is built once and reused.
    ''' </summary>
    Friend Shared ReadOnly Property WebHelpUrl() As String
      Get
        If IsNothing(_webHelpUrl) Then
          Dim versionProduct As String
          versionProduct = SharedUtils.GetVersionMajorMinorBuild()
          _webHelpUrl = "http://www.vendor.example/Designer/" & versionProduct & "/WebHelp/GalvaVik_Designer_Help.htm"
        End If
        Return _webHelpUrl
      End Get
    End Property

    ''' <summary>
    ''' Same version-segment scheme as WebHelpUrl, but pointing at the coding-examples main page.
    ''' ShowHelp uses it as the base for resolving example topics.
    ''' </summary>
    Friend Shared ReadOnly Property WebHelpExamplesUrl() As String
      Get
        If IsNothing(_webHelpExamplesUrl) Then
          Dim versionProduct As String
          versionProduct = SharedUtils.GetVersionMajorMinorBuild()
          _webHelpExamplesUrl = "http://www.vendor.example/Designer/" & versionProduct & "/CodingExamples/GalvaVik_Designer_Coding_Examples.htm"
        End If
        Return _webHelpExamplesUrl
      End Get
    End Property

    ''' <summary>
    ''' Chooses between three outcomes. A context topic from the tree selection goes through
    ''' ShowHelp. Without one, the numbered general contents page opens in the local help file, or
    ''' on the web when that file is missing. The part argument only selects which OnlineHelp_Part_
    ''' key is looked up.
    ''' </summary>
    Friend Shared Sub Contents(Optional ByVal contextSensitive As Boolean = True, Optional ByVal part As Integer = 1)
      ' The cursor is captured before the Try, so the Finally can restore it even when a branch
      ' returns early or throws.
      Dim oldCursor As Cursor = Cursor.Current
      Try
        Cursor.Current = Cursors.WaitCursor
        Dim helpTopic As String
        Dim objMainForm As MainForm = MainForm.Instance
        helpTopic = ""
#Region " Start Page tab "
        '
        ' HANDLE Start Page tab
        '
        If contextSensitive Then
          ' Only the tab control and its tab collection are checked for Nothing. SelectedTab is
          ' dereferenced without a check.
          If Not IsNothing(objMainForm.objMainTabControl) AndAlso Not IsNothing(objMainForm.objMainTabControl.tabctrlTabs) Then
            ' Tabs are compared by Title. The Start Page falls through to general contents. The
            ' Code Telescope tab returns at once with no help shown, but the Finally still logs
            ' and restores the cursor.
            If objMainForm.objMainTabControl.tabctrlTabs.SelectedTab.Title = objMainForm.objMainTabControl.tabpageStartPage.Title _
                OrElse objMainForm.objMainTabControl.tabctrlTabs.SelectedTab.Title = objMainForm.objMainTabControl.tabPageCodeTelescope.Title Then
              contextSensitive = False
              If objMainForm.objMainTabControl.tabctrlTabs.SelectedTab.Title = objMainForm.objMainTabControl.tabPageCodeTelescope.Title Then
                Return
              End If
            End If
          End If
        End If
#End Region
#Region " DesignerTreeView "
        '
        ' MAP DesignerTreeNodeType to Context-Sensitive help topic
        '
        If contextSensitive Then
          ' Context mapping runs only when a node is selected. With no selection, helpTopic stays
          ' empty and the general contents branch is taken.
          If Not IsNothing(objMainForm.objTreeView) Then
            If Not IsNothing(objMainForm.objTreeView.CurrentSelectedNode) Then
              Dim objTreeNode As DesignerTreeNode = objMainForm.objTreeView.CurrentSelectedNode
              ' Most node types map directly to a topic key. Generic nodes are instead told apart
              ' by reference identity against the well-known nodes the tree view exposes.
              Select Case objTreeNode.NodeType
                Case DesignerTreeNode.TreeNodeType.Ascx
                  helpTopic = "CreatingLayoutPages"
                Case DesignerTreeNode.TreeNodeType.Aspx
                  helpTopic = "CreatingLayoutPages"
                Case DesignerTreeNode.TreeNodeType.DatabaseConnection
                  helpTopic = "FieldPropertiesDialog"
                Case DesignerTreeNode.TreeNodeType.DatabaseQuery
                  helpTopic = "QuerySelectFieldsDialog"
                Case DesignerTreeNode.TreeNodeType.DatabaseField
                  helpTopic = "FieldPropertiesDialog"
                Case DesignerTreeNode.TreeNodeType.DatabaseTable
                  helpTopic = "FieldPropertiesDialog"
                Case DesignerTreeNode.TreeNodeType.DatabaseView
                  helpTopic = "FieldPropertiesDialog"
                Case DesignerTreeNode.TreeNodeType.Generic
                  ' The root node, the documentation node and any unrecognised generic node leave
                  ' helpTopic empty. The request then falls back to general contents instead of a
                  ' topic.
                  If objTreeNode Is objMainForm.objTreeView.RootNode Then
                    Exit Select
                  ElseIf objTreeNode Is objMainForm.objTreeView.GeneratedApplicationNode Then
                    helpTopic = "CreatingLayoutPages"
                  ElseIf objTreeNode Is objMainForm.objTreeView.PresentationLayerNode Then
                    helpTopic = "PresentationLayer"
                  ElseIf objTreeNode Is objMainForm.objTreeView.BusinessLayerNode Then
                    helpTopic = "BusinessLayer"
                  ElseIf objTreeNode Is objMainForm.objTreeView.DataAccessLayerNode Then
                    helpTopic = "DataAccessLayer"
                  ElseIf objTreeNode Is objMainForm.objTreeView.ControllersNode Then
                    helpTopic = "Controllers"
                  ElseIf objTreeNode Is objMainForm.objTreeView.DatabaseLayerNode Then
                    helpTopic = "CreatingLayoutPages"
                  ElseIf objTreeNode Is objMainForm.objTreeView.BaseClassFilesNode Then
                    helpTopic = "BaseClassesFiles"
                  ElseIf objTreeNode Is objMainForm.objTreeView.DatabaseNode Then
                    ' The database node is split by its display text. Only the exact text "Custom
                    ' Queries" selects the query dialog topic; any other text selects field
                    ' properties.
                    If objMainForm.objTreeView.CurrentSelectedNode.Text = "Custom Queries" Then
                      helpTopic = "QuerySelectFieldsDialog"
                    Else
                      helpTopic = "FieldPropertiesDialog"
                    End If
                  ElseIf objTreeNode Is objMainForm.objTreeView.DocumentationNode Then
                    Exit Select
                  Else
                    Exit Select
                  End If
                Case DesignerTreeNode.TreeNodeType.Folder
                  helpTopic = "CreatingLayoutPages"
                Case DesignerTreeNode.TreeNodeType.VisualBasicClass
                  helpTopic = "PresentationLayer"
                Case DesignerTreeNode.TreeNodeType.VisualBasicCodeBehind
                  helpTopic = "PresentationLayer"
                Case DesignerTreeNode.TreeNodeType.CSharpClass
                  helpTopic = "PresentationLayer"
                Case DesignerTreeNode.TreeNodeType.CSharpCodeBehind
                  helpTopic = "PresentationLayer"
                Case DesignerTreeNode.TreeNodeType.Sql
                  helpTopic = "SQLManagement"
                Case DesignerTreeNode.TreeNodeType.Config
                  helpTopic = "WebConfigHelp"
                Case DesignerTreeNode.TreeNodeType.Report
                  helpTopic = "PDFReportConfigHelp"
                Case DesignerTreeNode.TreeNodeType.Word
                  helpTopic = "WordReportConfigHelp"
                Case DesignerTreeNode.TreeNodeType.StyleSheet
                  helpTopic = "StyleSheetHelp"
                ' Any node type not listed above maps to CreatingLayoutPages. So when a node is
                ' selected, helpTopic stays empty only in the three Generic cases that exit the
                ' Select.
                Case Else
                  helpTopic = "CreatingLayoutPages"
              End Select
            End If
          End If
        End If
#End Region
        '
        ' Use Context-Sensitive Help if the topic is known
        '
        If helpTopic <> "" Then
          ShowHelp(objMainForm, helpTopic)
        ElseIf File.Exists(LocalHelpFile) Then
          ' With appendTopic False, GetTopicUrl returns the raw map value, which is used as the
          ' topic inside the compiled file. For part 2, the key OnlineHelp_Part_2 is upper-cased
          ' for the lookup. It yields Nothing when the map has no such entry.
          Help.ShowHelp(MainForm.Instance, LocalHelpFile, HelpNavigator.Topic, GetTopicUrl("OnlineHelp_Part_" & part, False))
        Else
          ' With appendTopic True, GetTopicUrl prefixes the versioned WebHelp path to the mapped
          ' value, so the browser opens the same numbered part online.
          WebBrowserUtils.Browse(GetTopicUrl("OnlineHelp_Part_" & part, True))
        End If
      Finally
        ' Logging sits in the Finally, so the tracing entry is written on every exit path,
        ' including the Code Telescope early return.
        TracingUtils.LogTracingMessage("Help:Contents", False, 1)
        Cursor.Current = oldCursor
      End Try
    End Sub

    '
    ' Handler for Help / Index
    '
    Friend Shared Sub Index()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Index has no web fallback. Without the local help file it only logs and restores the
      ' cursor.
      If File.Exists(LocalHelpFile) Then
        Help.ShowHelpIndex(MainForm.Instance, LocalHelpFile)
      End If
      TracingUtils.LogTracingMessage("Help:Index", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Search
    '
    Friend Shared Sub Search(ByVal searchString As String)
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      If File.Exists(LocalHelpFile) Then
        ' A non-empty search string opens the keyword index at that word. Nothing or an empty
        ' string opens the help file's full-text Find page instead.
        If Not IsNothing(searchString) AndAlso searchString.Length > 0 Then
          Help.ShowHelp(MainForm.Instance, LocalHelpFile, HelpNavigator.KeywordIndex, searchString)
        Else
          ' OPEN HELP SEARCH FORM
          Help.ShowHelp(MainForm.Instance, LocalHelpFile, HelpNavigator.Find, "")
        End If
      Else
        ' INVOKE Contents Handler
        Contents(True, 1)
      End If
      TracingUtils.LogTracingMessage("Help:Search", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Knowledge Base
    '
    Friend Shared Sub SearchKnowledgeBase()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Opens the knowledge-base page directly. Unlike most handlers here, it writes no tracing
      ' entry.
      Dim kbpage As String = "http://www.vendor.example/kb"
      WebBrowserUtils.Browse(kbpage)
      Cursor.Current = oldCursor
    End Sub

    ' 
    ' Handler for Help / Base Class Documentation
    '
    Friend Shared Sub BaseClassesDocumentation()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Prefers the installed index.html under Help\BaseClassesDoc. Otherwise it opens the
      ' versioned web copy, the same address OnlineBaseClasses always uses.
      Dim localPath As String = SharedUtils.GetDesignerPath("Help", "BaseClassesDoc") & "\index.html"
      If File.Exists(localPath) Then
        WebBrowserUtils.Browse(localPath)
      Else
        Dim path As String
        Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
        path = "http://www.vendor.example/Designer/" & versionProduct & "/BaseClassesDoc/Index.html"
        WebBrowserUtils.Browse(path)
      End If
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Coding Examples
    '
    Friend Shared Sub CodingExamples()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Opens the examples help file at its default page when it is installed. Otherwise it
      ' browses to WebHelpExamplesUrl.
      If File.Exists(LocalHelpExamplesFile) Then
        Help.ShowHelp(MainForm.Instance, LocalHelpExamplesFile)
      Else
        WebBrowserUtils.Browse(WebHelpExamplesUrl)
      End If
      TracingUtils.LogTracingMessage("Help:CodingExamples", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Coding Example Search
    '
    Friend Shared Sub SearchCodingExamples(ByVal searchString As String)
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      If File.Exists(LocalHelpExamplesFile) Then
        ' Mirrors Search for the examples file: a keyword-index lookup for non-empty text, the
        ' Find page otherwise.
        If Not IsNothing(searchString) AndAlso searchString.Length > 0 Then
          Help.ShowHelp(MainForm.Instance, LocalHelpExamplesFile, HelpNavigator.KeywordIndex, searchString)
        Else
          ' OPEN HELP SEARCH FORM
          Help.ShowHelp(MainForm.Instance, LocalHelpExamplesFile, HelpNavigator.Find, "")
        End If
      Else
        ' INVOKE Contents Handler
        CodingExamples()
      End If
      TracingUtils.LogTracingMessage("Help:CodingExamples", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Application Developer's Guide
    '
    Friend Shared Sub PrintableManual()
      '
      ' Currently - Online PDF version on the GalvaVik site
      '
      Dim oldCursor As Cursor = Cursor.Current
      ' There is no local copy, so the versioned online PDF always opens. The spaces in its file
      ' name are already percent-encoded in the literal.
      Cursor.Current = Cursors.WaitCursor
      Dim path As String
      Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
      path = "http://www.vendor.example/Designer/" & versionProduct & _
             "/pdf/Iron%20Speed%20Designer%20Application%20Developers%20Guide.pdf"
      WebBrowserUtils.Browse(path)
      TracingUtils.LogTracingMessage("Help:ADG", False, 1)
      Cursor.Current = oldCursor
    End Sub

    Friend Shared Sub InstallationGuide()
      Dim oldCursor As Cursor = Cursor.Current
      ' Same scheme as PrintableManual, for the installation guide PDF, and it logs its own tag.
      Cursor.Current = Cursors.WaitCursor
      Dim path As String
      Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
      path = "http://www.vendor.example/Designer/" & versionProduct & _
             "/pdf/Iron%20Speed%20Designer%20Installation%20Guide.pdf"
      WebBrowserUtils.Browse(path)
      TracingUtils.LogTracingMessage("Help:InstallationGuide", False, 1)
      Cursor.Current = oldCursor
    End Sub

    ' 
    ' Handler for Help / ShowVideo(*)
    '
    Friend Shared Sub ShowVideo(ByVal videoKey As String)
      ' Opens the videos page for the current version, which is embedded after the letter V in the
      ' page name. It neither changes the cursor nor logs.
      WebBrowserUtils.Browse("http://www.vendor.example/products/Videos.V" & _
          Designer.SharedUtils.GetVersionMajorMinorBuild() & ".aspx")
    End Sub

    '
    ' Handler for Help / MyAccount
    '
    Friend Shared Sub MyAccount()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Opens the fixed account page in the browser and logs the visit.
      WebBrowserUtils.Browse("http://www.vendor.example/MyAccount")
      TracingUtils.LogTracingMessage("Help:MyAccount", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Subscription Renewal
    '
    Friend Shared Sub SubscriptionRenewal()
      ' The renewal page receives one UX parameter. A missing serial number becomes empty, and the
      ' text is joined as serial comma key before DoCryptoArgs transforms it.
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      Dim ooo As WebBrowserDialog
      Dim url As String = "https://www.vendor.example/subscription/Renew.aspx"
      Dim serialNo As String
      serialNo = LicenseManager.GetSerialNumber(Nothing)
      If serialNo Is Nothing Then
        serialNo = ""
      End If
      Dim nexusKey As String
      nexusKey = LicenseManager.GetNexusKeySaved
      Dim ux As String
      ' For example, serial "S1" with saved key "K" gives "S1,K" before transformation. The result
      ' is URL-encoded so it travels as a single query value.
      ux = serialNo & "," & nexusKey
      ux = "UX=" & HttpUtility.UrlEncode(LicenseManager.DoCryptoArgs(ux))
      ' The page opens in a modal in-app browser dialog, not the external browser. The cursor is
      ' restored only after the dialog closes, and no tracing entry is written.
      ooo = New WebBrowserDialog
      ooo.Text = "Subcription Renewal"
      ooo.InitialUrl = url & "?" & ux
      ooo.btnClose.Visible = False ' Eliminates ClientSize issue 
      ooo.ShowDialog()
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Technical Support(*) and *ContactTechnicalSupport
    '
    Friend Shared Sub TechnicalSupport()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      Dim tsPage As String = "http://support.vendor.example/Case/GroupByCaseTable.aspx"
      Dim serialNo As String
      serialNo = LicenseManager.GetSerialNumber(Nothing)
      If serialNo Is Nothing Then
        serialNo = ""
      End If
      Dim releaseVersion As String
      releaseVersion = SharedUtils.GetVersionMajorMinorBuild()
      ' The system information is HTML-encoded here and URL-encoded again when the query is built.
      ' For example, an & in it is sent as %26amp%3b.
      Dim systemInfo As String = System.Web.HttpUtility.HtmlEncode(SystemInfoDialog.GetSystemInfo())
      Dim licInfo As LicenseInformation = Tools.LicenseManager.GetLicenseInfo(Nothing)
      Dim email As String = ""
      ' If no license information is available, the email parameter is sent empty rather than
      ' omitted.
      If Not (licInfo Is Nothing) Then
        email = licInfo.Email
      End If
      '
      ' Render in string with codeLang//appType//spType//frameworkType
      '
      Dim codeLang As String = ""
      Dim appType As String = ""
      Dim query As String
      Dim spType As String = ""
      Dim framework As String = ""
      Try
        codeLang = Designer.DesignerSettings.GetCodeLanguageString(Designer.DesignerSettings.Current.CodeLanguage)
        If Not (AppInfoSettings.Current Is Nothing) Then
          codeLang = Designer.DesignerSettings.GetCodeLanguageString(AppInfoSettings.Current.GetCodeLanguageFromString)
        End If
      Catch ex As Exception
      End Try

      Try
        appType = Designer.SharedUtils.GetAppTypeString(Designer.DesignerSettings.Current.ApplicationType)
        If Not (AppInfoSettings.Current Is Nothing) Then
          appType = Designer.SharedUtils.GetAppTypeString(AppInfoSettings.Current.GetAppType)
        End If
      Catch ex As Exception
      End Try

      Try
        ' The SharePoint type is looked up only when the application type converts back to the
        ' SharePoint web application type. For every other type, spType stays empty.
        If appType <> "" Then
          If Designer.SharedUtils.GetAppTypeNum(appType) = Designer.SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            spType = Designer.SharedUtils.GetSPTypeString(Designer.DesignerSettings.Current.SharePointType)
            If Not (AppInfoSettings.Current Is Nothing) Then
              spType = Designer.SharedUtils.GetSPTypeString(AppInfoSettings.Current.GetSPType)
            End If
          End If
        End If
      Catch ex As Exception
      End Try

      Try
        framework = Designer.DesignerSettings.GetFrameworkString(Designer.DesignerSettings.Current.FrameworkVersion)
        If Not (AppInfoSettings.Current Is Nothing) Then
          framework = Designer.DesignerSettings.GetFrameworkString(AppInfoSettings.Current.GetFrameworkFromString)
        End If
      Catch ex As Exception
      End Try

      ' Every parameter is always present and URL-encoded. Values that could not be determined are
      ' sent as empty strings.
      query = "?em=" & HttpUtility.UrlEncode(email) & "&sysInfo=" & HttpUtility.UrlEncode(systemInfo) & "&fw=" & HttpUtility.UrlEncode(framework) & "&codeLang=" & HttpUtility.UrlEncode(codeLang) & "&appType=" & _
                  HttpUtility.UrlEncode(appType) & "&spType=" & HttpUtility.UrlEncode(spType)

      WebBrowserUtils.Browse(tsPage & query)
      ' This tag differs from the TechnicalSupport tag written by TechnicalSupportMoreInfo, so the
      ' two support entries can be told apart in the trace.
      TracingUtils.LogTracingMessage("Help:'ContactTechnicalSupport", False, 1)
      Cursor.Current = oldCursor
    End Sub

    Friend Shared Sub TechnicalSupportMoreInfo()
      '
      ' Handle Help / TechnicalSupportMore
      '
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Opens the general support page, as opposed to the case list with diagnostic parameters
      ' that TechnicalSupport opens.
      WebBrowserUtils.Browse("http://www.vendor.example/support")
      TracingUtils.LogTracingMessage("Help:TechnicalSupport", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / PrivacyPolicy
    '
    Friend Shared Sub PrivacyPolicy()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Opens the fixed privacy page and logs the visit.
      WebBrowserUtils.Browse("http://www.vendor.example/privacy")
      TracingUtils.LogTracingMessage("Help:PrivacyPolicy", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Online Customization Tutorial
    '
    Friend Shared Sub OnlineCodeCustomizationTutorial()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      Dim path As String
      Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
      ' The address comes from the topic map with the versioned WebHelp prefix. It is Nothing when
      ' HelpMap.xml has no entry for this key.
      path = GetTopicUrl("OnlineCodeCustomizationTutorial", True)
      WebBrowserUtils.Browse(path)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Online Customize Examples
    '
    Friend Shared Sub OnlineCodeCustomizationExamples()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      Dim path As String
      Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
      ' Resolved the same way as the tutorial, under its own topic key, so it depends on the same
      ' map entry being present.
      path = GetTopicUrl("OnlineCodeCustomizationExamples", True)
      WebBrowserUtils.Browse(path)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Base Class Documentation
    '
    Friend Shared Sub OnlineBaseClasses()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      Dim path As String
      Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
      ' Always opens the web copy, unlike BaseClassesDocumentation, which tries the installed copy
      ' first.
      path = "http://www.vendor.example/Designer/" & versionProduct & "/BaseClassesDoc/Index.html"
      WebBrowserUtils.Browse(path)
      Cursor.Current = oldCursor
    End Sub

    ' 
    ' Handler for Help / User Forum
    '
    Friend Shared Sub UserForum()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Opens the forum home page. SearchUserForum writes the same tracing tag.
      WebBrowserUtils.Browse("http://www.vendor.example/forums")
      TracingUtils.LogTracingMessage("Help:UserForum", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / ASP.NET Ver Reg
    '
    Private Shared _aspNetRegUninstall As Boolean
    ''' <summary>
    ''' These flags are written on the UI thread from the dialog's check boxes before the worker
    ''' starts. The worker only reads them, and the Start call orders the writes before those reads.
    ''' </summary>
    Private Shared _aspNetRegInstall As Boolean
    Private Shared _aspNetRegScripts As Boolean
    ''' <summary>
    ''' A new event is created for each run. The worker signals it when it finishes, and the calling
    ''' thread blocks on it.
    ''' </summary>
    Private Shared _waitRegIIS As AutoResetEvent
    Friend Shared Sub AspNetRegIIS()
      ' Without IIS installed, the user is told so and no dialog or thread is started.
      If Not WebServerUtils.IISInstalled Then
        Dim msg As String
        msg = "IIS is not installed on this machine."
        MessageBox.Show(msg, "Registration not available", MessageBoxButtons.OK)
        Return
      End If
      Dim dlg As AspNetRegDialog
      dlg = New AspNetRegDialog
      ' Work runs only when the dialog returns OK. Cancelling leaves the flags from any previous
      ' run untouched and unused.
      If dlg.ShowDialog() = DialogResult.OK Then
        _aspNetRegUninstall = dlg.cbxUninstall.Checked
        _aspNetRegInstall = dlg.cbxInstall.Checked
        _aspNetRegScripts = dlg.cbxScripts.Checked
        Dim thread As System.Threading.Thread
        Dim objMainForm As MainForm
        objMainForm = MainForm.Instance
        ' The output area is cleared and set to show itself, so the messages the registration
        ' steps write appear in a fresh window.
        objMainForm.statusManager.AutoShowMessageWindow = True
        objMainForm.objOutputArea.Clear()
        thread = New System.Threading.Thread(AddressOf StartAspNetRegIIS)
        thread.Name = "StartAspNetRegIIS"
        ' The event exists before the thread starts, so the worker's Set in its Finally always has
        ' an object to signal.
        _waitRegIIS = New AutoResetEvent(False)
        Dim dialog As StatusDialog = Nothing
        ContextManager.LockDesignerUI(dialog)
        thread.Start()
        ' The calling thread blocks until the worker signals. The UI stays locked for the whole
        ' run and is unlocked only once every selected step has finished or failed.
        _waitRegIIS.WaitOne()
        ContextManager.UnLockDesignerUI()
      End If
    End Sub
    ''' <summary>
    ''' Steps run in a fixed order: uninstall, register-only install, then client scripts, each only
    ''' if chosen. Script maps come last and only for the default website, using the site path
    ''' W3SVC/1/ROOT.
    ''' </summary>
    Private Shared Sub StartAspNetRegIIS()
      Dim row As Integer
      Try
        Dim frameWorkVersion As DesignerSettings.WhichFrameworkVersion
        frameWorkVersion = DesignerSettings.WhichFrameworkVersion.v2_0
        ' Whether this is the default website is read before any step runs, so earlier uninstall
        ' or install steps cannot change this decision.
        Dim defaultWebsite As Boolean = WebServerUtils.IsDefaultWebsite20
        '
        ' Uninstall old settings
        '
        If _aspNetRegUninstall Then
          WebServerUtils.AspNetRegIIS(WebServerUtils.AspNetRegIISOption.Uninstall, Nothing, True, row, False)
        End If
        '
        ' Install new settings
        '
        If _aspNetRegInstall Then
          Dim option2 As WebServerUtils.AspNetRegIISOption
          option2 = WebServerUtils.AspNetRegIISOption.InstallRegisterOnly
          WebServerUtils.AspNetRegIIS(option2, Nothing, True, row, False)
        End If
        '
        ' Install client scripts
        '
        If _aspNetRegScripts Then
          WebServerUtils.AspNetRegIIS(WebServerUtils.AspNetRegIISOption.InstallClientScripts, Nothing, True, row, False)
        End If

        If defaultWebsite Then
          ' Script maps are installed only when install or client scripts was chosen. Uninstall
          ' alone never adds them.
          If _aspNetRegInstall OrElse _aspNetRegScripts Then
            WebServerUtils.AspNetRegIIS(WebServerUtils.AspNetRegIISOption.InstallScriptmaps, "W3SVC/1/ROOT", True, row, False)
          End If
        End If
        ' "Finished." is shown only when no step threw. An exception skips it, and the Catch adds
        ' no message of its own.
        StatusMessage.Show(StatusMessage.MessageLevel.Success, "Finished.", StatusMessage.MessagePriority.High, False)
      Catch ex As Exception
        ' Ignore error, it should already be output
      Finally
        ' Notify caller
        _waitRegIIS.Set()
      End Try
    End Sub

    '
    ' Handler for Help / Search User Forum
    '
    Friend Shared Sub SearchUserForum(ByVal searchString As String)
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' The search text is URL-encoded into the keywords parameter. A Nothing search string yields
      ' an empty keyword because & treats Nothing as empty.
      Dim forumSearchPage As String = _
          "http://sjc.vendor.example/tool/mb?keywords=" & _
          HttpUtility.UrlEncode(searchString) & _
          "&searchin=message&replies=atleast&numreplies=0&Search=Search&username=galvavik&action=doSearch"
      WebBrowserUtils.Browse(forumSearchPage)
      TracingUtils.LogTracingMessage("Help:UserForum", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Download Latest Release
    '
    Friend Shared Sub DownloadLatest()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' Opens the fixed download page in the browser and logs the visit.
      WebBrowserUtils.Browse("http://www.vendor.example/download")
      TracingUtils.LogTracingMessage("Help:DownloadLatest", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Download Sample Applications
    '
    Friend Shared Sub DownloadSamples()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      Dim path As String
      Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
      ' The installer address carries the same version segment as the help URLs, so each version
      ' downloads its own samples.
      path = "http://www.vendor.example/Designer/" & _
             versionProduct & _
             "/GalvaVik_Designer_Sample_Applications.exe"
      WebBrowserUtils.Browse(path)
      TracingUtils.LogTracingMessage("Help:DownloadSamples", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Download Online Help
    '
    Friend Shared Sub DownloadHelp()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      Dim path As String
      Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
      ' The downloadable help installer is also addressed by version, matching the WebHelp pages
      ' that Contents falls back to.
      path = "http://www.vendor.example/Designer/" & _
             versionProduct & _
             "/GalvaVik_Designer_Online_Help.exe"
      WebBrowserUtils.Browse(path)
      TracingUtils.LogTracingMessage("Help:DownloadHelp", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Download Optional Themes
    '
    Friend Shared Sub DownloadOptionalThemes()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      Dim path As String
      Dim args As String
      Dim hostName As String
      Dim serialNo As String
      Dim si As sTR
      serialNo = LicenseManager.GetSerialNumber(Nothing)
      ' Request info comes from ActivationDialog's current value when set. Otherwise it is
      ' requested from ActivationClient, and if that throws the method returns before opening the
      ' page or logging.
      si = ActivationDialog.currentsTR
      If IsNothing(si) Then
        Try
          si = ActivationClient.GetRequestInfo(Nothing, 0)
        Catch ex As Exception
          Return
        End Try
      End If
      args = LicenseManager.GetMachineKey(si)
      args = HttpUtility.UrlEncode(args)
      hostName = Tools.ActivationClient.GetHostName()
      Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
      ' The page-styles installer address depends only on the version. The license values read
      ' above do not appear in it.
      path = "http://www.vendor.example/Designer/" & versionProduct & _
             "/GalvaVik_Designer_Page_Styles.exe"
      WebBrowserUtils.Browse(path)
      TracingUtils.LogTracingMessage("Help:DownloadOptionalThemes", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Buy
    '
    Friend Shared Sub Buy()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      WebBrowserUtils.Browse("http://www.vendor.example/buy")
      TracingUtils.LogTracingMessage("Help:Buy", False, 1)
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / Activate
    '
    Friend Shared Sub Activate()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' IsInitializing is True only while the dialog is constructed. Shared dialog code can
      ' therefore tell construction apart from later use.
      ActivationDialog.IsInitializing = True
      Dim ad As New ActivationDialog
      ActivationDialog.IsInitializing = False
      Dim r As DialogResult = ad.ShowDialog()
      ' Ignore signals an expired trial and shows the expiry notice. Cancel does nothing. Any
      ' other result marks the license context as updated and may offer the extended page styles.
      If r = DialogResult.Ignore Then
        Dim msgTimeEnded As String = "Thanks for your continued interest in GalvaVik Designer!  Your available trial evaluation time has expired.  We welcome you to use our Trial Edition or purchase GalvaVik Designer online at www.vendor.example/buy  We encourage you to email sales@vendor.example to review product options that best fit your development needs."
        MessageBox.Show(msgTimeEnded, "Evaluation period is over", MessageBoxButtons.OK, MessageBoxIcon.Information)
      ElseIf r <> DialogResult.Cancel Then
        ContextManager.SetLicnseContextUpdated()
        '
        ' Prompt to download optional themes
        '
        If LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.AdditionalPageStyles) _
         AndAlso Not SharedUtils.AreAllThemesLoaded Then
          Dim msg As String
          msg = "GalvaVik Designer supports Extended page styles. " & vbCrLf & vbCrLf
          msg = msg & "Select 'Yes' to download and install these Extended page styles now." & vbCrLf & vbCrLf
          msg = msg & "Select 'No' to install them later." & vbCrLf & vbCrLf
          msg = msg & "Go to Help, Download Extended Page Styles... to download them at any time."
          Dim r2 As DialogResult
          r2 = MessageBox.Show(msg, "Extended Page Styles Available", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
          If r2 = DialogResult.Yes Then
            DownloadOptionalThemes()
          End If
        End If
      End If
      Cursor.Current = oldCursor
    End Sub

    '
    ' Handler for Help / About Dialog
    '
    Friend Shared Sub AboutDialog()
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      ' The milestone result is updated before the About dialog is shown, and MilestoneCheckResult
      ' is consulted only after the dialog closes.
      DesignAndPreviewPage.MilestoneUpdateResult()
      Dim aboutDlg As New AboutDialog()
      aboutDlg.ShowDialog()
      Cursor.Current = oldCursor
      ' A failed milestone check ends the session. MilestoneFailed shows its own conflict message,
      ' runs OnExit and always returns True, so the summary text follows before Application.Exit.
      If Not LicenseManager.MilestoneCheckResult() Then
        Dim msg As String
        msg = "Done"
        ' The milestone summary is trimmed, upper-cased and bracketed after "Done". For example,
        ' "ab " gives "Done [AB]". The identification block then follows with nothing after the
        ' serial number, because the failcode is empty.
        msg &= " [" & DesignerMainTabControl.milestoneSummary.Trim.ToUpperInvariant & "]"
        msg &= GetErrorIDInfoMsg("")
        Dim bb As Boolean = MilestoneFailed()
        If bb Then
          MessageBox.Show(msg)
        End If
        XheoLicensedComponent.ClearAll()
        MessageBox.Show(msg)
        Application.Exit()
        Return
      End If
    End Sub

    Friend Shared Function GetTopicUrl(ByVal topicKey As String, _
                                       Optional ByVal appendTopic As Boolean = True) As String
      If Not _topicMapsInitialized Then InitializeTopicMaps()

      ' The return value stays Nothing unless the key is found. A missing HelpMap.xml or absent
      ' key therefore yields Nothing.
      GetTopicUrl = Nothing
      Dim helpTopic As String
      ' Keys are upper-cased with the invariant culture, matching how InitializeTopicMaps stores
      ' them, so lookups ignore case.
      Dim key As String = BaseClasses.Utils.StringUtils.InvariantUCase(topicKey)
      Dim helpTopicUrl As String
      If _topicMap.ContainsKey(key) Then
        helpTopic = _topicMap(key)
        Dim versionProduct As String = SharedUtils.GetVersionMajorMinorBuild()
        ' For example, if ONLINEHELP_PART_1 maps to Part1.htm, True returns the versioned WebHelp
        ' folder followed by Part1.htm, while False returns Part1.htm alone for use as a topic
        ' inside the compiled help file.
        If appendTopic Then
          helpTopicUrl = "http://www.vendor.example/Designer/" & versionProduct & "/WebHelp/" & helpTopic
        Else
          helpTopicUrl = helpTopic
        End If
        GetTopicUrl = helpTopicUrl
      End If

    End Function

    '
    ' Cleanly terminate application
    '
    Friend Shared Function MilestoneFailed() As Boolean
      ' Starts from the standard milestone message. It is replaced only when the summary contains
      ' a lowercase g, since String.Contains is case-sensitive and ordinal.
      Dim contactInfo As String
      Dim retVal As Boolean = True
      contactInfo = MilestoneFailMsg(DesignerMainTabControl.milestoneSummary)
      If DesignerMainTabControl.milestoneSummary.Contains("g") Then
        Dim licenseCrypto As Crypto = New Crypto(Crypto.Providers.DES)
        Try
          ' The text comes from decrypting checkStartPage with DES and the key from GetCryptoKey3,
          ' followed by the identification block with the "-42" prefixed summary. If decryption
          ' throws, the standard message is restored.
          contactInfo = licenseCrypto.Decrypt(DesignerMainTabControl.checkStartPage, LicenseManager.GetCryptoKey3(), True) & vbCrLf
          contactInfo = contactInfo & GetErrorIDInfoMsg("-42" & DesignerMainTabControl.milestoneSummary.Trim.ToUpperInvariant)
        Catch e As Exception
          contactInfo = MilestoneFailMsg(DesignerMainTabControl.milestoneSummary)
        End Try
      End If
      ' Guarantees a non-empty message. Because of this, the later non-empty check always holds
      ' and OnExit always runs.
      If IsNothing(contactInfo) OrElse contactInfo = "" Then contactInfo = "Exiting Now! "

      ' Licensed components are cleared before the warning box is shown, so the clearing happens
      ' even while the user is still reading the message.
      XheoLicensedComponent.ClearAll()
      MessageBox.Show(contactInfo, "License Conflict", MessageBoxButtons.OK, MessageBoxIcon.Warning)
      If contactInfo <> "" Then
        MainForm.Instance.OnExit(False)
      End If

      ' Application.Exit follows OnExit unconditionally. Callers receive the return value only
      ' after the exit has been requested.
      Application.Exit()
      Return retVal
    End Function

    ''' <summary>
    ''' Maps upper-cased topic keys to the help-page names read from HelpMap.xml. ShowHelp checks
    ''' this map before _topicMapExamples.
    ''' </summary>
    Friend Shared _topicMap As New Hashtable
    Friend Shared _topicMapExamples As New Hashtable
    ''' <summary>
    ''' Set after the first load attempt even when the file or its help element is missing. The map
    ''' is then never reloaded in this process.
    ''' </summary>
    Friend Shared _topicMapsInitialized As Boolean = False

    ''' <summary>
    ''' Expects a root help element whose non-comment children each hold name and url elements. For
    ''' example, a child with name Foo and url Foo.htm becomes the entry FOO mapped to Foo.htm. A
    ''' malformed file makes Load throw before the flag is set.
    ''' </summary>
    Friend Shared Sub InitializeTopicMaps()
      Dim pathProduct As String = "/help"
      Dim pathDesigner As String = SharedUtils.GetDesignerPath("", "")
      Dim pathXml As String = Path.Combine(pathDesigner, "HelpMap.xml")
      If File.Exists(pathXml) Then
        Dim xpathDoc As XmlDocument
        Dim helpMapNode As XmlNode
        Dim helpMapEntry As XmlNode
        Dim helpMapItems As XmlNodeList
        Dim helpMapName As String
        Dim helpMapUrl As String
        xpathDoc = New XmlDocument()
        xpathDoc.Load(pathXml)
        helpMapNode = xpathDoc.SelectSingleNode(pathProduct)
        If Not IsNothing(helpMapNode) Then
          helpMapItems = helpMapNode.ChildNodes
          For Each helpMapEntry In helpMapItems
            ' NOTE: Keys are not case-sensitive
            If helpMapEntry.NodeType <> XmlNodeType.Comment Then
              ' The name is upper-cased with the invariant culture, so keys differing only in case
              ' collapse into one entry.
              helpMapName = BaseClasses.Utils.StringUtils.InvariantUCase(GetNameInItem(helpMapEntry))
              helpMapUrl = GetURLInItem(helpMapEntry)
              ' When duplicate names appear, the first one in document order wins and later ones
              ' are skipped.
              If Not _topicMap.Contains(helpMapName) Then
                _topicMap.Add(helpMapName, helpMapUrl)
              End If
            End If
          Next
        End If
      End If
      _topicMapsInitialized = True
    End Sub

    ''' <summary>
    ''' Returns the inner text of the first direct child named exactly "name", matched
    ''' case-sensitively. If none exists, the function ends without a Return and yields Nothing.
    ''' </summary>
    Friend Shared Function GetNameInItem(ByVal item As XmlNode) As String
      Dim child As XmlNode
      If item.HasChildNodes Then
        For Each child In item.ChildNodes
          If child.Name.Equals("name") Then
            Return child.InnerText
          End If
        Next
      End If
    End Function

    ''' <summary>
    ''' Same search as GetNameInItem, for the first direct child named exactly "url". It also yields
    ''' Nothing when no such child exists.
    ''' </summary>
    Friend Shared Function GetURLInItem(ByVal item As XmlNode) As String
      Dim child As XmlNode
      If item.HasChildNodes Then
        For Each child In item.ChildNodes
          If child.Name.Equals("url") Then
            Return child.InnerText
          End If
        Next
      End If
    End Function

    Friend Shared Sub ShowHelp(ByVal callingControl As Control, _
                               ByVal callerKey As String)

      Dim helpFile As String
      Dim helpUrl As String
      Dim helpTopic As String
      Dim key As String
      Dim oldCursor As Cursor = Cursor.Current
      Cursor.Current = Cursors.WaitCursor
      If Not _topicMapsInitialized Then InitializeTopicMaps()
      key = BaseClasses.Utils.StringUtils.InvariantUCase(callerKey)
      ' The main topic map is checked first, so a key present in both maps always uses the main
      ' help file and web help.
      If _topicMap.ContainsKey(key) Then
        helpFile = LocalHelpFile
        helpUrl = WebHelpUrl
        helpTopic = _topicMap(key)
      ElseIf _topicMapExamples.ContainsKey(key) Then
        helpFile = LocalHelpExamplesFile
        helpUrl = WebHelpExamplesUrl
        helpTopic = _topicMapExamples(key)
      Else
        ' An unknown key only shows a notice and exits. Nothing is logged in that case.
        MessageBox.Show("No help available for topic " & callerKey, "No Help Available", MessageBoxButtons.OK)
        Exit Sub
      End If
      '
      If File.Exists(helpFile) Then
        ' With the compiled help file present, the mapped value is used as the topic path inside
        ' it.
        Help.ShowHelp(callingControl, helpFile, HelpNavigator.Topic, helpTopic)
      Else
        ' The topic's page on the web help, beside helpUrl.
        WebBrowserUtils.Browse(New Uri(New Uri(helpUrl), helpTopic).ToString())
      End If
      ' The key is logged as the caller passed it, not upper-cased, so tracing shows the original
      ' spelling.
      TracingUtils.LogTracingMessage("Help:" & callerKey, False, 1)
      Cursor.Current = oldCursor
    End Sub
  End Class
End Namespace
