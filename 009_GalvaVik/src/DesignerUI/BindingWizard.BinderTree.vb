' Builds the binder tree that the wizard shows and opens it either as a full tree or directly on
' one tag. Initialize records the layout path, resets the per-run lists, picks the starting tab
' and then calls BuildBinderTree. BuildBinderTree first makes sure ComponentBinding is loaded or
' created, because later node checks call IsCompositorExisting on it. It then fills the tree from
' the main form's page tree through recursive AddNode calls, or from the sibling .html template
' through parseIML, ProcessMarkupElement and AddTreeNode. Each added node is validated, and a node
' whose text equals _startingNodeName becomes _startingNode, which Initialize uses afterwards.
Imports Parser
Imports GalvaVik.DesignerUI.Main
Imports System.Data.OleDb
Imports CustomDataGridView
Imports GalvaVik.Designer
Imports System.IO
Imports GalvaVik.DesignerUI
Imports System.ComponentModel
Imports BaseClasses.Utils

Namespace DesignerUI
Partial Friend Class BindingWizard
  Inherits System.Windows.Forms.Form

  'PUBLIC FUNCTIONS AND PROPERTIES
  Friend Function Initialize(ByVal selectedNode As DesignerTreeNode, Optional ByVal startingGenTagName As String = Nothing, Optional ByVal startTab As StartingTab = BindingWizard.StartingTab.ControlType) As Boolean
    ' BuildBinderTree later derives both the component-definition path and the .html template path
    ' from this layout path, so it must be set before the build.
    FullLayoutPath = selectedNode.CBFFile

    Dim fi As New System.IO.FileInfo(FullLayoutPath)
    _layoutFileName = fi.Name 'for IML binder (where there is no CBF)
    _fullParentPath = fi.Directory.FullName
    _startingNodeName = startingGenTagName
    ' Reset on every call so nodes from an earlier run do not linger; AddNode and AddTreeNode
    ' append each node that passes NodeNameIsValid.
    _allFoundNodes = New ArrayList()

    ' Fresh, empty lists for this run of the dialog; nothing in these methods adds to them.
    FilesToDeleteOnExit = New ArrayList()
    FilesToDeleteFromProjFileOnExit = New ArrayList()
    FilesToAddToProjFileOnExit = New ArrayList()

    ' The tab is chosen before the tree is built. Bindings and Record both open the bindings page,
    ' and a value not listed here leaves whatever tab the form already had.
    Select Case startTab
      Case BindingWizard.StartingTab.Bindings, BindingWizard.StartingTab.Record
        Me.tabctrlBinderMain.SelectedTab = Me.tabpageBindings
        Me.tabpageBindings.Selected = True
      Case BindingWizard.StartingTab.Styles
        Me.tabctrlBinderMain.SelectedTab = Me.tabpageStyles
        Me.tabpageStyles.Selected = True
      Case BindingWizard.StartingTab.Properties
        Me.tabctrlBinderMain.SelectedTab = Me.tabpageProperties
        Me.tabpageProperties.Selected = True
      Case BindingWizard.StartingTab.ControlType
        Me.tabctrlBinderMain.SelectedTab = Me.tabpageControlType
        Me.tabpageControlType.Selected = True
      Case BindingWizard.StartingTab.Security
        Me.tabctrlBinderMain.SelectedTab = Me.tabpageSecurity
        Me.tabpageSecurity.Selected = True
      Case BindingWizard.StartingTab.Initialize
        Me.tabctrlBinderMain.SelectedTab = Me.tabpageInitialize
        Me.tabpageInitialize.Selected = True
    End Select

    ' When the build fails, Initialize returns False without showing any tag.
    If BuildBinderTree() Then
      ' A Nothing or empty name opens the full tree with the page root selected.
      If String.IsNullOrEmpty(startingGenTagName) Then 'starts with binder tree
        ShowTree()
        ShowBinderTag(_selfNode)
        _startingNode = CType(_selfNode, BinderTreeNode)
        treeBinderMain.SelectedNode = _startingNode

      Else 'starts directly at the tag with startingGenTagName tag
        ' "0" selects the first child of the root, so the root must have at least one child here.
        If startingGenTagName = "0" Then
          Dim childNode As BinderTreeNode
          childNode = CType(_selfNode.Nodes(0), BinderTreeNode)
          _startingNode = childNode
        ElseIf _startingNode Is Nothing Then
          If (_startingNodeName = _selfNode.Text) Then
            'This is only true when the startingGenTagName matches the selfnode, normally the selfnode is handled by the string.empty case above.
            _startingNode = _selfNode
          End If
        End If
        treeBinderMain.SelectedNode = _startingNode
        ' Single-tag mode hides the tree, narrows the dialog and hides the unbind button.
        HideTree()
        Me.Width = BINDER_WIDTH_TREE_HIDDEN
        Me.btnUnbindTag.Visible = False
        If _startingNode IsNot Nothing Then
          If ShowBinderTag(_startingNode) Then
            ' For example, a starting node "txtName" on a page rooted "Orders" gives the title
            ' prefix followed by "txtName in Orders".
            Me.Text = DIALOG_TITLE_PREFIX + _startingNode.Text + " in " + _selfNode.Text
            Return True
          Else
            Return False
          End If
        Else
          ' Reached when no node in the built tree had text equal to the requested name, for
          ' example a tag whose prefix AddNode does not accept.
          MessageBox.Show("The """ + startingGenTagName + """ control cannot be configured using the Properties dialog box.  Please modify its properties through the layout file or through the source code.", "Unable to configure Properties")
          Return False
        End If

      End If

      ' Only the full-tree mode reaches this point.
      Return True
    Else
      'OK, so this isn't a page but it could be some other html file the binder doesn't understand.  Fail silently.
      Return False
    End If

  End Function

  ''' <summary>
  ''' Makes sure ComponentBinding exists, then fills the tree. With a page root it returns True.
  ''' Without one it returns whether the .html template parsed. With no main form page it returns
  ''' False, even though the root node is still added and the title is still set.
  ''' </summary>
  Private Function BuildBinderTree() As Boolean
    Dim bSuccess As Boolean = False
    'Create a font for the Binder tree
    Me.treeBinderMain.BeginUpdate()
    Me.treeBinderMain.Nodes.Clear()
    ' Bold becomes the tree's base font; nodes for existing compositors, templates and groups
    ' switch to regular later on.
    Me.treeBinderMain.Font = New Font(treeBinderMain.Font, FontStyle.Bold)

    'if cbf does not exist, create it and bind everything to it
    If Not (_cbfIsVirtual AndAlso ComponentBinding IsNot Nothing) Then
      'Skip the CBF loading so that the incremental bindings can be built on the fly
      _cbfPath = CommonUtils.GetCDFNameFromTemplateName(_fullLayoutPath)
      If File.Exists(_cbfPath) Then

        'Try to load in the CBF
        Try
          ComponentBinding = New Designer.Cdf.ComponentDefinition(_cbfPath)
          _cbfIsVirtual = False
        Catch ex As Exception
          ' The error is reported with a count of 1. EndUpdate must run before this early return,
          ' because BeginUpdate above would otherwise leave the tree suspended.
          Me.OutputLayoutOrCBFError(_cbfPath, ex.Message.ToString, 1, BindingWizard.FileType.ComponentBindingFile)
          Me.treeBinderMain.EndUpdate()
          Return False
        End Try
      Else
        ' No definition file exists, so a new one is built in memory; this call does not write it
        ' to disk.
        CreateNewPageCBF(_fullLayoutPath)
        _cbfIsVirtual = False
      End If
    End If

    ' With a current page on the main form, the tree copies that page's node tree; otherwise only
    ' a bare root node is added.
    If MainForm.Instance IsNot Nothing AndAlso MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then

      'Build self node (each page gets its own root node)
      Dim selfRootNode As TreeNode = MainForm.Instance.CurrentDesignAndPreviewPage.GetRootNodeWithPrologEpilog()
      If selfRootNode IsNot Nothing Then

        ' The root node has RowSectionType.None and empty name, type, file and scope values.
        _selfNode = New BinderTreeNode(selfRootNode.Text, RowSectionType.None, "", "", "", "")
        Me.treeBinderMain.Nodes.Add(_selfNode)
        _selfNode.UnBold()
        'Build binder tree from template file
        bSuccess = False
        Dim thisNode As TreeNode
        For Each thisNode In selfRootNode.Nodes
          ' AddNode returns True for skipped nodes as well, so this is False only when every child
          ' threw.
          If AddNode(_selfNode, thisNode) Then
            bSuccess = True
          End If
        Next

        If bSuccess Then
          _selfNode.Expand()
          'Titlebar should display currently open page name and platform
          Me.Text = DIALOG_TITLE_PREFIX + _selfNode.Text
        End If

        ' _selfNode was added above, so this test passes and the page path returns True even when
        ' no child node was added.
        If (treeBinderMain IsNot Nothing) AndAlso (treeBinderMain.Nodes IsNot Nothing) AndAlso (treeBinderMain.Nodes.Count > 0) Then
          bSuccess = True
        End If
      Else
        'Get the HTML file:
        _selfNode = New BinderTreeNode(_layoutFileName, RowSectionType.None, "", "", "", "")
        Me.treeBinderMain.Nodes.Add(_selfNode)
        _selfNode.UnBold()
        Dim bCreatedTreeOk As Boolean = False
        Dim intIndexOfPeriod As Integer
        Dim strTemplateFileName As String
        ' Example: "C:\p\Orders.xml" becomes "C:\p\Orders.html". If there is no period, or it is
        ' the first character, the path is used unchanged.
        intIndexOfPeriod = _fullLayoutPath.LastIndexOf(".")
        strTemplateFileName = _fullLayoutPath
        If intIndexOfPeriod > 0 Then
          'NOTE: Replacing any xhtml-D file will go out the window here.
          strTemplateFileName = _fullLayoutPath.Substring(0, intIndexOfPeriod) + ".html"
        End If
        If File.Exists(strTemplateFileName) Then
          If parseIML(strTemplateFileName) Then
            _selfNode.Expand()
            'Titlebar should display currently open page name and platform
            Me.Text = DIALOG_TITLE_PREFIX + _selfNode.Text
            bSuccess = True
          Else
            bSuccess = False
          End If
        Else
          ' The title is still set so that the dialog names the file alongside the message.
          Me.Text = DIALOG_TITLE_PREFIX + _selfNode.Text
          MessageBox.Show("The selected node has no associated layout file. Please select a layout file node.", "Non-file node selected.", MessageBoxButtons.OK)
          bSuccess = False
        End If
      End If
    Else
      _selfNode = New BinderTreeNode(_layoutFileName, RowSectionType.None, "", "", "", "")
      Me.treeBinderMain.Nodes.Add(_selfNode)
      _selfNode.UnBold()
      'Titlebar should display currently open page name and platform
      Me.Text = DIALOG_TITLE_PREFIX + _selfNode.Text
    End If

    Me.treeBinderMain.EndUpdate()
    Return bSuccess
  End Function

  ''' <summary>
  ''' Adds one node per compositor from GetCompositors(""). A compositor is placed under the node
  ''' named by its InsideControl attribute, and that parent is created first through AddNodeFromCDF
  ''' when it is missing. Returns True when at least one compositor was added.
  ''' </summary>
  Private Function BuildTreeFromCDF(ByRef rootNode As BinderTreeNode) As Boolean
    If Me.ComponentBinding Is Nothing Then
      Return False
    End If

    'Add all the compositors that are 'inside' current node
    Dim bCompositorsAdded As Boolean = False
    For Each compositor As Designer.Cdf.ComponentAttributeGroup In Me.ComponentBinding.GetCompositors("")
      Dim tt As RowSectionType
      ' The comparison ignores case, so "True", "true" and "TRUE" all mark the node as an
      ' item-template section; any other value or a missing attribute gives NonTemplate.
      If compositor.IsAttributePresent("InsideItemTemplate") AndAlso _
          compositor.GetAttribute("InsideItemTemplate", Nothing).ToString.ToLowerInvariant = Boolean.TrueString.ToLowerInvariant Then
        tt = RowSectionType.ItemTemplate
      Else
        tt = RowSectionType.NonTemplate
      End If
      Dim cpNode As New BinderTreeNode(compositor.Name, tt, compositor.GetAttribute("Name", Nothing), "", "", "")
      cpNode.Tag = compositor
      cpNode.NodeFont = New Font(Me.treeBinderMain.Font, FontStyle.Regular)
      If compositor.IsAttributePresent("InsideControl") Then
        ' GetNode searches the whole subtree under rootNode, not just its direct children.
        Dim parent As BinderTreeNode = GetNode(compositor.GetAttribute("InsideControl", Nothing), rootNode)
        If parent Is Nothing Then
          AddNodeFromCDF(compositor.GetAttribute("InsideControl", Nothing), rootNode)
          parent = GetNode(compositor.GetAttribute("InsideControl", Nothing), rootNode)
        End If
        parent.Nodes.Add(cpNode)
        bCompositorsAdded = True
      Else
        rootNode.Nodes.Add(cpNode)
        bCompositorsAdded = True
      End If
    Next
    Return bCompositorsAdded

  End Function

  ''' <summary>
  ''' Adds the named compositor in the same way as BuildTreeFromCDF. It first recurses up the
  ''' InsideControl chain so that each missing ancestor exists before its child is attached.
  ''' </summary>
  Private Sub AddNodeFromCDF(ByVal nodeName As String, ByRef rootNode As BinderTreeNode)
    Dim compositor As Designer.Cdf.ComponentAttributeGroup = Me.ComponentBinding.GetCompositor(nodeName, False)
    Dim tt As RowSectionType
    If compositor.IsAttributePresent("InsideItemTemplate") AndAlso _
        compositor.GetAttribute("InsideItemTemplate", Nothing).ToString.ToLowerInvariant = Boolean.TrueString.ToLowerInvariant Then
      tt = RowSectionType.ItemTemplate
    Else
      tt = RowSectionType.NonTemplate
    End If
    Dim cpNode As New BinderTreeNode(compositor.Name, tt, compositor.GetAttribute("Name", Nothing), "", "", "")
    cpNode.Tag = compositor
    cpNode.NodeFont = New Font(Me.treeBinderMain.Font, FontStyle.Regular)
    If compositor.IsAttributePresent("InsideControl") Then
      Dim parentName As String = compositor.GetAttribute("InsideControl", Nothing)
      Dim parent As BinderTreeNode = GetNode(parentName, rootNode)
      If parent Is Nothing Then
        AddNodeFromCDF(parentName, rootNode)
        parent = GetNode(parentName, rootNode)
      End If
      parent.Nodes.Add(cpNode)
    Else
      rootNode.Nodes.Add(cpNode)
    End If
  End Sub

  ''' <summary>
  ''' Depth-first, pre-order search by exact, case-sensitive text. rootNode is checked first, the
  ''' first match wins, and Nothing is returned when no node matches.
  ''' </summary>
  Private Function GetNode(ByVal name As String, ByVal rootNode As BinderTreeNode) As BinderTreeNode
    If rootNode.Text = name Then Return rootNode
    Dim node As BinderTreeNode
    For Each node In rootNode.Nodes()
      If node.Text = name Then
        Return node
      Else
        Dim x As BinderTreeNode = GetNode(name, node)
        If x IsNot Nothing Then Return x
      End If
    Next
    Return Nothing
  End Function


  ''' <summary>
  ''' Copies one page-tree node into the binder tree. A GEN-prefixed tag is always added. An
  ''' ASP-prefixed tag is added only when a compositor with its text exists. Any other node is left
  ''' out, but its children are still processed. Returns False only when an exception is caught, and
  ''' children already added stay in the tree.
  ''' </summary>
  Private Function AddNode(ByRef toNode As BinderTreeNode, ByVal tNode As System.Windows.Forms.TreeNode) As Boolean
    'Add this node, and then iterate to add this node's children
    Dim bSuccess As Boolean
    Dim tgName As String = Nothing
    Dim errorMessage As String
    Dim tgType As String = Nothing
    Dim tgFile As String = Nothing
    Dim tgScope As String = Nothing
    Dim refParserTag As Parser.Tag = Nothing
    Dim sTagText As String = ""
    Dim sTagType As String = ""
    Dim vRowSectionType As RowSectionType
    Try
      If tNode IsNot Nothing AndAlso tNode.Tag IsNot Nothing Then
        Dim obj As LayoutChangeUtils.PageTreeObject
        obj = CType(tNode.Tag, LayoutChangeUtils.PageTreeObject)
        If obj.Tag IsNot Nothing Then
          refParserTag = obj.Tag
          ' NAME takes priority; id is the fallback when NAME is missing or empty.
          tgName = obj.Tag.GetAttribute("NAME")
          If String.IsNullOrEmpty(tgName) Then
            tgName = obj.Tag.GetAttribute("id")
          End If
          tgType = obj.Tag.GetAttribute("TYPE")
          tgFile = obj.Tag.GetAttribute("FILE")
          tgScope = obj.Tag.GetAttribute("SCOPE")
          sTagText = obj.Tag.Value
          sTagType = obj.Tag.LocalName
          vRowSectionType = obj.ParentRowSectionType
        End If
      End If

      ' The prefix is trimmed and upper-cased, so "gen" and " Gen " both match.
      If refParserTag IsNot Nothing AndAlso refParserTag.Prefix IsNot Nothing AndAlso refParserTag.Prefix.ToUpperInvariant.Trim = "GEN" Then
        Dim newNode As New BinderTreeNode(tNode.Text, vRowSectionType, tgName, tgType, tgFile, tgScope)
        newNode.TagText = sTagText
        newNode.TagType = sTagType

        ' Children are added to newNode before newNode is attached to toNode, so descendants are
        ' validated before their parent.
        If tNode.Nodes.Count > 0 Then
          Dim node As System.Windows.Forms.TreeNode
          For Each node In tNode.Nodes
            AddNode(newNode, node)
          Next
        End If
        toNode.Nodes.Add(newNode)
        errorMessage = ""
        ' An invalid node is shown in red, its TagText is replaced by the error message, and it is
        ' kept out of _allFoundNodes.
        If Not NodeNameIsValid(refParserTag, newNode, errorMessage) Then
          newNode.ForeColor = Color.Red
          newNode.IsValid = False
          newNode.TagText = errorMessage
        Else
          newNode.IsValid = True
          _allFoundNodes.Add(newNode)
        End If

        'CBFS
        If Not ComponentBinding.IsCompositorExisting(newNode.Text) Then
          ' Nodes without a compositor use these styles: Template and Group tags are regular,
          ' Panel tags are regular and blue, all others are bold. For example, "ItemTemplate"
          ' upper-cases to "ITEMTEMPLATE", which ends in TEMPLATE and so gets the regular font.
          If StringUtils.InvariantUCase(sTagType).EndsWith("TEMPLATE".ToUpperInvariant) OrElse StringUtils.InvariantUCase(sTagType) = StringUtils.InvariantUCase("Group".ToUpperInvariant) Then
            newNode.NodeFont = New Font(Me.treeBinderMain.Font, FontStyle.Regular)
          ElseIf StringUtils.InvariantUCase(sTagType).EndsWith("Panel".ToUpperInvariant) Then
            newNode.NodeFont = New Font(Me.treeBinderMain.Font, FontStyle.Regular)
            newNode.ForeColor = Color.Blue
          Else
            newNode.NodeFont = New Font(Me.treeBinderMain.Font, FontStyle.Bold)
          End If
        Else
          newNode.NodeFont = New Font(Me.treeBinderMain.Font, FontStyle.Regular)
        End If

        ' Children were processed first, so when a parent and a descendant share this text, the
        ' parent is the one kept.
        If (_startingNodeName IsNot Nothing) AndAlso (_startingNodeName = newNode.Text) Then
          _startingNode = newNode
        End If

        bSuccess = True

      ElseIf refParserTag IsNot Nothing AndAlso refParserTag.Prefix IsNot Nothing AndAlso refParserTag.Prefix.ToUpperInvariant.Trim = "ASP" AndAlso ComponentBinding.IsCompositorExisting(tNode.Text) Then

        Dim newNode As New BinderTreeNode(tNode.Text, vRowSectionType, tgName, tgType, tgFile, tgScope)
        newNode.TagText = sTagText
        newNode.TagType = sTagType
        If tNode.Nodes.Count > 0 Then
          Dim node As System.Windows.Forms.TreeNode
          For Each node In tNode.Nodes
            AddNode(newNode, node)
          Next
        End If
        toNode.Nodes.Add(newNode)
        Dim errorMessage1 As String = ""
        If Not NodeNameIsValid(refParserTag, newNode, errorMessage1) Then
          newNode.ForeColor = Color.Red
          newNode.IsValid = False
          newNode.TagText = errorMessage1
        Else
          newNode.IsValid = True
          _allFoundNodes.Add(newNode)
        End If
        ' ASP nodes are always regular because a compositor already exists for them.
        newNode.NodeFont = New Font(Me.treeBinderMain.Font, FontStyle.Regular)

        If (_startingNodeName IsNot Nothing) AndAlso (_startingNodeName = newNode.Text) Then
          _startingNode = newNode
        End If

        bSuccess = True
      Else
        'This is ok, do not add the node but iterate thru its children
        If tNode.Nodes.Count > 0 Then
          Dim node As System.Windows.Forms.TreeNode
          For Each node In tNode.Nodes
            ' Children of a skipped node attach to toNode, which lifts them one level up the tree.
            AddNode(toNode, node)
          Next
        End If
        bSuccess = True
      End If
    Catch ex As Exception
      ' The exception is swallowed; the caller sees only False for this node.
      bSuccess = False
    End Try

    Return bSuccess
  End Function

  'this method will iterate the elements in the template given
  'and populate the binder tree for each tag found in the template
  Friend Function parseIML(ByVal templateFileName As String) As Boolean
    'Get the actual template file for this page. 
    Dim parser As New GalvaVik.Designer.ImlParser.FastImlParser
    Dim elt As GalvaVik.Designer.ImlParser.LanrodexRootElement = Nothing
    Dim bSuccess As Boolean
    Dim topElts As IList
    Dim topElement As GalvaVik.Designer.ImlParser.LanrodexElement
    Dim errorsOutput As String = Nothing
    Dim errorCount As Integer

    bSuccess = False

    'Step 1: Check if the layout file name is a valid one because parser 
    '            chokes when the layout file name contains period or hyphen charactere
    If Not LayoutNameIsValid(templateFileName) Then
      Dim errorMessage As String = """" + templateFileName + """" + " is an invalid layout file;" + _
                                   " layout file names must not contain reserved words, nor start with a digit, nor contain spaces nor special characters."

      ' This check reports the error against templateFileName, while the parse errors below are
      ' reported against FullLayoutPath.
      OutputLayoutOrCBFError(templateFileName, errorMessage, 1, BindingWizard.FileType.LayoutFile)
      Return False
    End If

    'Step 2: Try parsing the template file
    Try
      elt = parser.ParseFile(templateFileName)

    Catch ex As GalvaVik.Designer.ImlParser.ImlParseException
      Dim message As Object
      Dim errMsgList As IList
      Dim pe As GalvaVik.Designer.ImlParser.ImlParseException = ex

      ' errorCount counts every entry, including entries that add no text below. errorsOutput
      ' starts as Nothing, which VB string concatenation treats as empty.
      errMsgList = pe.GetErrorOrWarnMessages()
      errorCount = errMsgList.Count

      For Each message In errMsgList
        If TypeOf (message) Is String Then
          If CBool(message IsNot Nothing) AndAlso CBool(Not (message = "")) Then
            errorsOutput += "- "
            errorsOutput += "Error at line <unknown>, column <unknown>" + vbCrLf
            errorsOutput &= message
          End If
        ElseIf TypeOf (message) Is GalvaVik.Designer.ImlParser.ImlParseMessage Then
          If message.token IsNot Nothing Then
            errorsOutput += "- "
            errorsOutput &= "Error at line " & message.token.beginLine & ", column " & message.token.beginColumn & vbCrLf
            errorsOutput &= message.token.text & ":" & message.rawErrorMessage
          End If
        End If
      Next

      bSuccess = False
      OutputLayoutOrCBFError(FullLayoutPath, errorsOutput, errorCount, BindingWizard.FileType.LayoutFile)
      Return False

    Catch ex As System.Exception
      ' Errors that are not parse errors have no position, so they are reported as one error at an
      ' unknown line.
      errorsOutput = "- "
      errorsOutput += "Error at line <unknown>, column <unknown>" + vbCrLf
      errorsOutput += ex.Message
      bSuccess = False
      OutputLayoutOrCBFError(FullLayoutPath, errorsOutput, 1, BindingWizard.FileType.LayoutFile)
      Return False
    End Try

    ' This point is reached only after ParseFile returned, and elt is read directly from that
    ' result.
    topElts = elt.GetTopLevelElements
    'Iterate the tags now and use the MarkupDeclaration property work to add them to the treeview
    For Each topElement In topElts
      ' The check is on the exact runtime type, so subclasses of LanrodexMarkupElement are not
      ' processed. The result is True even when no element is added.
      If topElement.GetType Is GetType(GalvaVik.Designer.ImlParser.LanrodexMarkupElement) Then
        ' Top-level elements are attached directly under the page root node.
        ProcessMarkupElement(CType(topElement, GalvaVik.Designer.ImlParser.LanrodexMarkupElement), Me._selfNode)
      End If
    Next
    Return True
  End Function

  ''' <summary>
  ''' Adds a node for each markup element and then recurses over its immediate markup children.
  ''' TEMPLATE, CONTROL and INSERT elements are skipped together with their whole subtrees. The tag
  ''' comparison ignores case because the tag is upper-cased first.
  ''' </summary>
  Friend Sub ProcessMarkupElement(ByVal oMarkupElement As GalvaVik.Designer.ImlParser.LanrodexMarkupElement, ByVal parentNode As System.Windows.Forms.TreeNode)
    'Populate the name variable where necessary (at the very least use the type name)
    If StringUtils.InvariantUCase(oMarkupElement.GetTag) <> "TEMPLATE" AndAlso _
        Not StringUtils.InvariantUCase(oMarkupElement.GetTag).Equals(StringUtils.InvariantUCase("CONTROL")) AndAlso _
        StringUtils.InvariantUCase(oMarkupElement.GetTag) <> "INSERT" Then
      Dim eltName As String = oMarkupElement.GetAttributes.Item("NAME")
      ' Without a NAME attribute the tag type supplies the name: "itemtemplate" gives
      ' "ItemTemplate", and "label" gives "LABEL".
      If eltName Is Nothing Then eltName = GenerateUnnamedNodeName(StringUtils.InvariantUCase(oMarkupElement.GetTag))
      ' AddTreeNode takes a BinderTreeNode, so parentNode is narrowed implicitly, and a plain
      ' TreeNode here would fail the cast.
      Dim newParentNode As BinderTreeNode = CType(AddTreeNode(oMarkupElement, eltName, parentNode), BinderTreeNode)
      Dim arrChildNodes As ArrayList = oMarkupElement.GetImmediateChildren
      For Each elt As GalvaVik.Designer.ImlParser.LanrodexElement In arrChildNodes
        If elt.GetType Is GetType(GalvaVik.Designer.ImlParser.LanrodexMarkupElement) Then
          ProcessMarkupElement(CType(elt, GalvaVik.Designer.ImlParser.LanrodexMarkupElement), newParentNode)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Creates and attaches a node for a template element, validates it, unbolds it when it names an
  ''' existing compositor or is a template or group tag, and records it as _startingNode on a name
  ''' match. Unlike AddNode, Panel tags get no special colour.
  ''' </summary>
  Friend Function AddTreeNode(ByVal elt As GalvaVik.Designer.ImlParser.LanrodexMarkupElement, ByVal nodeName As String, ByVal parentNode As BinderTreeNode) As System.Windows.Forms.TreeNode
    Dim errorMessage As String
    Dim newNode As New BinderTreeNode(nodeName, RowSectionType.None, elt.GetAttributes.Item("NAME"), elt.GetAttributes.Item("TYPE"), elt.GetAttributes.Item("FILE"), elt.GetAttributes.Item("SCOPE"))
    newNode.TagText = newNode.GetMarkupTagSource(elt)
    newNode.TagType = elt.GetTag
    parentNode.Nodes.Add(newNode)
    ' errorMessage starts unassigned; NodeNameIsValid sets it on every path, to "" on success.
    If Not NodeNameIsValid(elt, newNode, errorMessage) Then
      newNode.ForeColor = Color.Red
      newNode.IsValid = False
      newNode.TagText = errorMessage
    Else
      newNode.IsValid = True
      _allFoundNodes.Add(newNode)
    End If

    'CBFS
    If Not ComponentBinding.IsCompositorExisting(nodeName) Then
      If StringUtils.InvariantUCase(elt.GetTag).EndsWith("TEMPLATE") OrElse StringUtils.InvariantUCase(elt.GetTag) = StringUtils.InvariantUCase("Group".ToUpperInvariant) Then
        newNode.UnBold()
      End If
    Else
      newNode.UnBold()
    End If

    If Not _startingNodeName Is Nothing Then
      If (_startingNodeName = nodeName) Then
        _startingNode = newNode
      End If
    End If
    Return newNode

  End Function

  ''' <summary>
  ''' Applies two rules in order. A space anywhere after the first character of node.Text fails
  ''' first, for example "First Name". A node that IsDuplicateTag reports fails second. Both checks
  ''' use node.Text.
  ''' </summary>
  Private Function NodeNameIsValid(ByVal elt As GalvaVik.Designer.ImlParser.LanrodexMarkupElement, ByVal node As BinderTreeNode, ByRef errorMsgVar As String) As Boolean
    Dim name As String
    If elt.GetAttributes.Item("NAME") IsNot Nothing Then
      name = elt.GetAttributes.Item("NAME")
    Else
      name = node.Text
    End If

    If node.Text.IndexOf(" ") > 0 Then
      errorMsgVar = """" + node.Text + """" + " is an invalid tag name because it contains space characters."
      Return False
    End If

    If IsDuplicateTag(node) Then
      errorMsgVar = """" + node.Text + """" + " is an invalid tag name because another tag with the same name" + _
                     " (but a different type or not inside of a different *TEMPLATE) is already defined."
      Return False
    End If

    errorMsgVar = ""
    Return True
  End Function

  ''' <summary>
  ''' Same rules for tags from the main form's page tree; elt may be Nothing.
  ''' </summary>
  Private Function NodeNameIsValid(ByVal elt As Parser.Tag, ByVal node As BinderTreeNode, ByRef errorMsgVar As String) As Boolean

    Dim name As String
    If elt IsNot Nothing AndAlso Not elt.GetAttribute("NAME") Is Nothing Then
      name = elt.GetAttribute("NAME")
    Else
      name = node.Text
    End If

    If node.Text.IndexOf(" ") > 0 Then
      errorMsgVar = """" + node.Text + """" + " is an invalid tag name because it contains space characters."
      Return False
    End If

    If IsDuplicateTag(node) Then
      errorMsgVar = """" + node.Text + """" + " is an invalid tag name because another tag with the same name" + _
                     " (but a different type or not inside of a different *TEMPLATE) is already defined."
      Return False
    End If

    errorMsgVar = ""
    Return True
  End Function

  ''' <summary>
  ''' Builds an in-memory definition from one page-level attribute group. For example,
  ''' "C:\site\gen\Orders.html" gives Name and DisplayName "Orders", Layout "gen\Orders.html" and
  ''' GenerateDirectory "gen". The ".html" and ".xml" removal is case-sensitive and applies wherever
  ''' the text occurs in the name.
  ''' </summary>
  Friend Sub CreateNewPageCBF(ByVal layoutFileName As String)
    Dim cpgroup As New Designer.Cdf.ComponentAttributeGroup(Nothing)
    Dim PageFilename As String
    Dim GenDirectorName As String

    Dim pageFileInfo As New System.IO.FileInfo(layoutFileName)
    PageFilename = pageFileInfo.Name.Replace(".html", "").Replace(".xml", "")
    GenDirectorName = pageFileInfo.Directory.Name
    cpgroup.CreateOrUpdateAttribute("Name", PageFilename)
    cpgroup.CreateOrUpdateAttribute("DisplayName", PageFilename)
    cpgroup.CreateOrUpdateAttribute("Layout", pageFileInfo.Directory.Name & "\" & pageFileInfo.Name)
    cpgroup.CreateOrUpdateAttribute("GenerateDirectory", GenDirectorName)
    cpgroup.CreateOrUpdateAttribute("DeviceSize", "Large")
    cpgroup.CreateOrUpdateAttribute("Type", "Page")
    cpgroup.CreateOrUpdateAttribute("Description", "(Description)")
    ComponentBinding = New Designer.Cdf.ComponentDefinition(cpgroup)
  End Sub

  ''' <summary>
  ''' Expects an upper-case tag type. The five item-template kinds and TEMPLATE map to mixed case,
  ''' and any other value, including mixed-case input, is returned unchanged.
  ''' </summary>
  Private Function GenerateUnnamedNodeName(ByVal tagType As String) As String
    ' Need to specifically handle the four template types as well as the TEMPLATE type.

    Dim enUSCaseTagType As String
    enUSCaseTagType = tagType ' In the correct case

    Select Case enUSCaseTagType
      Case "ALTERNATINGITEMTEMPLATE"
        Return "AlternatingItemTemplate"
      Case "FOOTERTEMPLATE"
        Return "FooterTemplate"
      Case "HEADERTEMPLATE"
        Return "HeaderTemplate"
      Case "ITEMTEMPLATE"
        Return "ItemTemplate"
      Case "SEPARATORTEMPLATE"
        Return "SeparatorTemplate"
      Case "TEMPLATE"
        Return "Template"
      Case Else
        Return tagType
    End Select
  End Function

  Friend Property PresentationLayerNodeTextToSelect() As String
    Get
      Return _presentationLayerTextToSelect
    End Get
    Set(ByVal value As String)
      _presentationLayerTextToSelect = value
    End Set
  End Property


End Class
End Namespace
