' Builds the palette tree of droppable controls for the block editor and serves it: GEN tag
' entries come from HTML template files in one theme folder, ASPX control entries come from a
' folder tree read recursively, and a Panel Title entry and one gallery entry per table are added
' when the current panel calls for them. InitializeTreeView rebuilds the tree in a fixed order: it
' records the expanded node paths before clearing and re-expands them after repopulating. Dragging
' an entry clones it, gives each control it defines a name unique in the page and rewrites id
' references in its HTML. Drop then registers the dropped object through a BlockEditorUpdate and
' returns its prototype markup. One ASPXParser instance serves every parse here, so each method
' must parse, edit and serialize before the next Parse replaces the document.
Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.BlockEditorUpdate
Imports GalvaVik.Designer.CustomDataGrid
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports BaseClasses.Utils

Friend Class OthersTab

  ''' <summary>
  ''' Shared by ItemDrag, PopulateGENs and GetTreeNodes. GetRoot, Document and ConvertToString all
  ''' refer to the most recent Parse call, so a second Parse between editing tags and calling
  ''' ConvertToString would lose the edits.
  ''' </summary>
  Private _parser As New Parser.ASPXParser

  ' Notes : This property is used to save the expanded state of the treenodes of the tree view to the profiles.
  '         Each list item of this collection, contains one valid treenode location starting from the root node.
  Private _ExpandedNodes As New List(Of List(Of String))

  ''' <summary>
  ''' Attribute names whose values point at another control's id. During an ASPX drag, any attribute
  ''' whose key matches one of these, ignoring case, and whose value equals a renamed id is
  ''' rewritten to the new id. This keeps extenders and validators bound to their targets after
  ''' renaming. The field is Shared, so every instance and other classes in the assembly read the
  ''' same array.
  ''' </summary>
  Friend Shared ClientIDAttributes As String() = {"targetcontrolid", "parentcontrolid", "expandcontrolid", "collapsecontrolid", "dropDowncontrolid", "popupcontrolid", "key", "nextbuttonid", "previousbuttonid", "playbuttonid", "draghandleid", "animationtarget", "controltovalidate", "dropdowncontrolid", "populatetriggercontrolid", "controltocompare"}

  ''' <summary>
  ''' Constructor
  ''' </summary>
  ''' <remarks></remarks>
  Friend Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Starts a copy drag from the palette. The method dispatches on the exact runtime type of the
  ''' node's Tag, and each branch clones both the node and its Tag. The palette entry therefore
  ''' keeps its template names while the clone is renamed through BEditor.GetUniqueName. The renamed
  ''' clone, not tn, is the payload passed to DoDragDrop.
  ''' </summary>
  Private Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles trFields.ItemDrag
    Dim tn As TreeNode = TryCast(e.Item, TreeNode)
    If (tn Is Nothing) Then
      Return
    End If
    ' Selects the dragged node so the tree shows which entry is being dragged, even if the drag
    ' started on an unselected node.
    tn.TreeView.SelectedNode = tn

    ' Folder and category nodes are created without a Tag, so they cannot be dragged.
    If tn.Tag Is Nothing Then
      Return
    End If

    ' Uses an exact type comparison, so a subclass of GENTreeObject would not take this branch and
    ' would be checked against the ASPX and custom types below.
    If tn.Tag.GetType Is GetType(GENTreeObject) Then
      Dim genObject As GENTreeObject = TryCast(tn.Tag, GENTreeObject)
      ' Computes the unique name before cloning. The comparison below uses the name as it was in
      ' the template.
      Dim uniqueGenTreeObjectName As String = BEditor.GetUniqueName(genObject.Name, False, True)
      Dim clonedTreeNode As TreeNode = CType(tn.Clone(), TreeNode)
      ' Gives the cloned node its own cloned Tag, so the Name, names list and HTML set below
      ' change only the dragged copy.
      Dim newGenTreeObject As GENTreeObject = CType(CType(e.Item, TreeNode).Tag, GENTreeObject).Clone()
      clonedTreeNode.Tag = newGenTreeObject

      Dim namesList As New List(Of String)

      ' HTML is rewritten only when GetUniqueName returned a different name and the control is not
      ' a PanelTitle. When the template name is already free in the page, the clone keeps its
      ' template HTML and names and SetNames is not called.
      If Not (uniqueGenTreeObjectName Is Nothing) AndAlso uniqueGenTreeObjectName <> genObject.Name AndAlso Not genObject.ControlType.Equals("PanelTitle") Then
        Dim html As String = CType(clonedTreeNode.Tag, GENTreeObject).HTML
        _parser.Parse(html)
        Dim rootTag As Parser.Tag = _parser.GetRoot()

        ' An empty or unparsable HTML template leaves namesList holding nothing, but the Name,
        ' names and HTML are still assigned below.
        If Not (rootTag Is Nothing) AndAlso Not (rootTag.ChildTags Is Nothing) AndAlso rootTag.ChildTags.Count > 0 Then
          ' The first top-level tag is the control itself. It is renamed through its id attribute,
          ' or through name when it has no id; with neither, the markup is left as is but the
          ' unique name is still listed.
          If Not rootTag.ChildTags.FirstTag.Attributes.Item("id") Is Nothing Then
            rootTag.ChildTags.FirstTag.UpdateAttribute("id", uniqueGenTreeObjectName)
          ElseIf Not rootTag.ChildTags.FirstTag.Attributes.Item("name") Is Nothing Then
            rootTag.ChildTags.FirstTag.UpdateAttribute("name", uniqueGenTreeObjectName)
          End If
          namesList.Add(uniqueGenTreeObjectName)
          ' Child tags are renamed only when the control has more than one child tag. A single
          ' child keeps its template id and is not added to namesList.
          If rootTag.ChildTags.FirstTag.ChildTags.Count > 1 Then
            For Each childTag As Parser.Tag In rootTag.ChildTags.FirstTag.ChildTags
              Dim identifier As String
              If Not childTag.Attributes.Item("id") Is Nothing Then
                identifier = childTag.Attributes.Item("id").Value

                ' Children with a blank id or name are neither renamed nor listed, so they do not
                ' take up a name in the page.
                If Not identifier Is Nothing AndAlso identifier.Trim() <> "" Then
                  identifier = BEditor.GetUniqueName(identifier, False, True)
                  namesList.Add(identifier)
                  childTag.UpdateAttribute("id", identifier)
                End If
              ElseIf Not childTag.Attributes.Item("name") Is Nothing Then
                identifier = childTag.Attributes.Item("name").Value
                If Not identifier Is Nothing AndAlso identifier.Trim() <> "" Then
                  identifier = BEditor.GetUniqueName(identifier, False, True)
                  namesList.Add(identifier)
                  childTag.UpdateAttribute("name", identifier)
                End If
              End If
            Next
          End If
        End If

        ' This runs right after the parse above, so _parser still holds this control's document
        ' when ConvertToString serializes the renamed tags back into HTML.
        CType(clonedTreeNode.Tag, GENTreeObject).Name = uniqueGenTreeObjectName
        CType(clonedTreeNode.Tag, GENTreeObject).SetNames(namesList)
        CType(clonedTreeNode.Tag, GENTreeObject).HTML = _parser.ConvertToString
      ElseIf genObject.ControlType.Equals("PanelTitle") Then
        CType(clonedTreeNode.Tag, GENTreeObject).Name = uniqueGenTreeObjectName
        namesList.Add(uniqueGenTreeObjectName)
        CType(clonedTreeNode.Tag, GENTreeObject).SetNames(namesList)
      End If

      ' Copy is the only effect offered, so the palette entry is never removed by the drop.
      trFields.DoDragDrop(clonedTreeNode, DragDropEffects.Copy)

    Else
      ' ASPX entries can hold several controls, such as a panel plus its extenders. Each tag with
      ' an identifier is renamed, and attributes that point at any renamed id are then updated.
      If tn.Tag.GetType Is GetType(ASPXTreeObject) Then
        Dim aspxObject As ASPXTreeObject = TryCast(tn.Tag, ASPXTreeObject)
        Dim uniqueName As String = ""
        ' An entry with an empty Name leaves uniqueName empty. The first tag then keeps its
        ' identifier, and the clone's Name is set to an empty string.
        If (aspxObject.Name <> "") Then
          ' For header, footer, pagination, menu and user control components, names are prefixed
          ' with an underscore before they are made unique. For example, a template name Menu1 is
          ' looked up as _Menu1.
          If BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "header" OrElse _
             BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "footer" OrElse _
             BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "pagination" OrElse _
             BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "menu" OrElse _
             BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "usercontrol" Then
            uniqueName = BEditor.GetUniqueName("_" & aspxObject.Name, False, True)
          Else
            uniqueName = BEditor.GetUniqueName(aspxObject.Name, False, True)
          End If
        End If
        ' The clone is taken from e.Item, which is the same node as tn, and its Tag is cloned so
        ' the template object is not renamed.
        Dim clonedTreeNode As TreeNode = CType(CType(e.Item, TreeNode).Clone(), TreeNode)
        clonedTreeNode.Tag = CType(CType(e.Item, TreeNode).Tag, ASPXTreeObject).Clone()

        ' Maps each old identifier to its new unique name. It drives the attribute rewrite below,
        ' and its values become the entry's names list. Keys must be distinct: Dictionary.Add
        ' throws if two tags in one template carry the same identifier, and nothing in this
        ' handler catches the exception.
        Dim idReplacementList As New Dictionary(Of String, String)

        Dim html As String = CType(clonedTreeNode.Tag, ASPXTreeObject).HTML
        _parser.Parse(html)

        Dim rootTag As Parser.Tag = _parser.GetRoot()
        If Not (rootTag Is Nothing) AndAlso Not (rootTag.ChildTags Is Nothing) AndAlso rootTag.ChildTags.Count > 0 Then
          ' Identifier is the parser tag's control id. It is replaced only when both the old
          ' identifier and the new name are non-empty.
          Dim oldTagIdentifier As String = rootTag.ChildTags.FirstTag.Identifier
          If (oldTagIdentifier <> "") AndAlso (uniqueName <> "") Then
            rootTag.ChildTags.FirstTag.Identifier = uniqueName
            idReplacementList.Add(oldTagIdentifier, uniqueName)
          End If
          'Update the control id/names in HTML.
          Dim allTags As ArrayList = _parser.Document.AllTagsInCurrentDomLevel
          ' First pass: every tag except the root one, which was handled above, gets a unique
          ' identifier, and the old-to-new pair is recorded.
          For Each lTag As Parser.Tag In allTags
            ' The root tag is excluded by reference, so it is not renamed a second time from its
            ' already unique identifier.
            If Not (rootTag.ChildTags.FirstTag Is lTag) Then
              'Change the child control names.
              If lTag.Identifier <> "" Then

                Dim uniqueChildName As String
                ' Uses the same component-type test as for the root name, so child names in
                ' header, footer, pagination, menu and user control components also get the
                ' underscore prefix.
                If BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "header" OrElse _
                   BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "footer" OrElse _
                   BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "pagination" OrElse _
                   BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "menu" OrElse _
                   BEditor.CompDef.GetSelfAttribute("Type", "").ToLower() = "usercontrol" Then
                  uniqueChildName = BEditor.GetUniqueName("_" & lTag.Identifier, False, True)
                Else
                  uniqueChildName = BEditor.GetUniqueName(lTag.Identifier, False, True)
                End If

                ' Recorded before the tag is renamed, so the key is the template identifier that
                ' other attributes still refer to.
                idReplacementList.Add(lTag.Identifier, uniqueChildName)
                lTag.Identifier = uniqueChildName
              End If
            End If
          Next

          'Replace the occurences of the controls if any in the attributes
          For Each lTag As Parser.Tag In allTags
            ' Second pass. For example, with the pair Panel1 to PanelA recorded, an extender
            ' attribute targetcontrolid="panel1" becomes "PanelA", because both the key and the
            ' value are compared without regard to case.
            If Not (lTag.Attributes Is Nothing) Then

              For Each lAttribute As Parser.Attribute In lTag.Attributes
                For Each genAttr As String In ClientIDAttributes
                  If StringUtils.InvariantEquals(lAttribute.Key, genAttr, True) Then
                    ' Dictionary's enumerator implements IDictionaryEnumerator, which exposes Key
                    ' and Value as Object. They are therefore converted with ToString for the
                    ' comparison.
                    Dim idReplacement As IDictionaryEnumerator = CType(idReplacementList.GetEnumerator(), IDictionaryEnumerator)
                    While idReplacement.MoveNext()
                      If StringUtils.InvariantEquals(idReplacement.Key.ToString(), lAttribute.Value, True) Then
                        lAttribute.Value = idReplacement.Value.ToString()
                        ' Stops at the first matching old id, so each attribute value is replaced
                        ' at most once.
                        Exit While
                      End If
                    End While
                  End If
                Next
              Next
            End If
          Next
        End If

        ' The names list holds only the new identifiers, in dictionary enumeration order. Tags
        ' without an identifier, and a root that was not renamed, contribute nothing.
        Dim namesList As New List(Of String)
        namesList.AddRange(idReplacementList.Values)

        ' Serializes the renamed document. The PanelExtender step below re-parses this HTML rather
        ' than the template.
        CType(clonedTreeNode.Tag, ASPXTreeObject).Name = uniqueName
        CType(clonedTreeNode.Tag, ASPXTreeObject).SetNames(namesList.ToArray)
        CType(clonedTreeNode.Tag, ASPXTreeObject).HTML = _parser.ConvertToString

        If aspxObject.Name <> "" Then
          ' PanelExtender templates go through a second round. The first ImageButton is renamed
          ' again, the {ImageIcon} token is filled with its id, and the names list is reset to
          ' just that id and the entry's Name. The template must contain at least one ImageButton
          ' tag, because Item(0) is read without a count check.
          If aspxObject.Name.Contains("PanelExtender") Then
            namesList = New List(Of String)
            html = CType(clonedTreeNode.Tag, ASPXTreeObject).HTML
            _parser.Parse(html)
            Dim tagArray As ArrayList = _parser.GetTagByName("ImageButton")

            ' Precondition: GetTagByName must have found an ImageButton, otherwise Item(0) throws
            ' and the drag does not start.
            Dim curImageExpComponent As Parser.Tag = CType(tagArray.Item(0), Parser.Tag)
            Dim identifier As String = curImageExpComponent.Identifier
            If Not identifier Is Nothing AndAlso identifier.Trim() <> "" Then
              identifier = BEditor.GetUniqueName(identifier, False, True)
              curImageExpComponent.UpdateAttribute("id", identifier)
            End If
            html = _parser.ConvertToString
            ' The token is substituted in the serialized text, after ConvertToString, so it is
            ' replaced wherever it appears in the markup.
            html = html.Replace("{ImageIcon}", curImageExpComponent.Identifier)
            CType(clonedTreeNode.Tag, ASPXTreeObject).HTML = html
            namesList.Add(identifier)
            namesList.Add(CType(clonedTreeNode.Tag, ASPXTreeObject).Name)
            ' Replaces the names set earlier from idReplacementList, so other renamed child ids
            ' are not in this entry's names list.
            CType(clonedTreeNode.Tag, ASPXTreeObject).SetNames(namesList.ToArray)
          End If
        End If

        trFields.DoDragDrop(clonedTreeNode, DragDropEffects.Copy)


      ElseIf tn.Tag.GetType Is GetType(CustomGENTreeObject) Then
        ' Custom entries (the gallery entry) carry no HTML here, so only their Name is made
        ' unique. Their column list is kept from the palette object.
        Dim customGenObject As CustomGENTreeObject = TryCast(tn.Tag, CustomGENTreeObject)
        Dim uniqueGenTreeObjectName As String = BEditor.GetUniqueName(customGenObject.Name, False, True)
        Dim clonedTreeNode As TreeNode = CType(CType(e.Item, TreeNode).Clone(), TreeNode)
        clonedTreeNode.Tag = CType(CType(e.Item, TreeNode).Tag, CustomGENTreeObject).Clone()
        ' A Nothing result leaves the clone with the palette's name.
        If Not uniqueGenTreeObjectName Is Nothing Then
          CType(clonedTreeNode.Tag, CustomGENTreeObject).Name = uniqueGenTreeObjectName
        End If
        trFields.DoDragDrop(clonedTreeNode, DragDropEffects.Copy)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Order matters. Expanded paths must be read from the old nodes before Clear; the GEN root is
  ''' added before the ASPX folders; PopulateAspxs sorts the whole tree; and only then are the saved
  ''' paths re-expanded against the sorted nodes. BeginUpdate and EndUpdate hold off repainting
  ''' until the rebuild is complete.
  ''' </summary>
  Protected Overloads Overrides Sub InitializeTreeView()
    trFields.BeginUpdate()
    ' Runs before Clear because it reads IsExpanded from the nodes that are about to be discarded.
    PopulateExtendedNodes()
    trFields.Nodes.Clear()
    PopulateGENs()
    PopulateAspxs()
    SetExpandedNodes()
    trFields.EndUpdate()

  End Sub

  ''' <summary>
  ''' Rebuilds _ExpandedNodes from the current tree, one root-first path of node texts for each
  ''' expanded node. Any exception is swallowed, so the list may be partial, and SetExpandedNodes
  ''' then falls back to expanding the first root.
  ''' </summary>
  Private Sub PopulateExtendedNodes()
    Try
      _ExpandedNodes.Clear()
      If Not trFields Is Nothing AndAlso trFields.Nodes.Count > 0 Then
        For Each tNode As TreeNode In trFields.Nodes
          PopulatExtendedNodesForSubTree(tNode)
        Next
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Records a node's path only if it is expanded, and recurses only into expanded nodes. The
  ''' children of a collapsed node are never recorded. For example, expanded folder B under expanded
  ''' root A yields {"A"} and {"A","B"}.
  ''' </summary>
  Private Sub PopulatExtendedNodesForSubTree(ByVal tNode As TreeNode)
    If tNode Is Nothing Then
      Return
    End If

    If tNode.IsExpanded Then
      Dim cArray As New List(Of String)

      cArray.Add(tNode.Text)
      Dim parentNode As TreeNode = tNode
      ' Walks up through Parent and inserts each ancestor's text at the front, so the list reads
      ' from the root down to this node.
      Do
        parentNode = parentNode.Parent
        If parentNode Is Nothing Then
          Exit Do
        End If
        cArray.Insert(0, parentNode.Text)
      Loop
      _ExpandedNodes.Add(cArray)

      If tNode.Nodes.Count > 0 Then
        For Each cNode As TreeNode In tNode.Nodes
          PopulatExtendedNodesForSubTree(cNode)
        Next
      End If
    End If
  End Sub

  ''' <summary>
  ''' Re-expands nodes whose text paths were saved before the rebuild. If nothing was saved, or no
  ''' path matched, the first root node is expanded instead. With no root nodes at all, Item(0)
  ''' throws and the Catch leaves the tree as it is.
  ''' </summary>
  Private Sub SetExpandedNodes()
    Try
      Dim nodeExpanded As Boolean = False
      If _ExpandedNodes Is Nothing OrElse _ExpandedNodes.Count = 0 OrElse trFields Is Nothing OrElse trFields.Nodes.Count = 0 Then
        trFields.Nodes.Item(0).Expand()
      Else
        ' Each saved path is tried against every root, because the position of a root can change
        ' after Sort.
        For Each cArray As List(Of String) In _ExpandedNodes
          For Each tNode As TreeNode In trFields.Nodes
            If SetExpandedSubNodes(tNode, cArray) Then
              nodeExpanded = True
            End If
          Next
        Next
      End If

      If Not nodeExpanded Then
        trFields.Nodes.Item(0).Expand()
      End If
    Catch ex As Exception
    End Try

  End Sub

  ''' <summary>
  ''' Matches the head of cList against this node's Text. On a match, it expands the node, removes
  ''' the head and tries the children against the rest of the path. For {"A","B"}, root A matches,
  ''' the list becomes {"B"}, and A's children are searched for B. cList is the saved list itself,
  ''' so matching consumes it; PopulateExtendedNodes refills the lists before each restore.
  ''' </summary>
  Private Function SetExpandedSubNodes(ByRef cNode As TreeNode, ByRef cList As List(Of String)) As Boolean
    If cNode Is Nothing OrElse cList Is Nothing OrElse cList.Count = 0 Then
      Return False
    End If

    Dim bSet As Boolean = False
    ' Matching is by display text only, so of two siblings with the same text, the first one tried
    ' consumes that step of the path.
    If cNode.Text = cList.Item(0) Then
      cNode.Expand()
      bSet = True
      ' Removing the head here also shortens the list seen by later siblings and later roots, so a
      ' path can be matched only once.
      cList.RemoveAt(0)
      If cNode.Nodes.Count > 0 Then
        For Each lNode As TreeNode In cNode.Nodes
          If SetExpandedSubNodes(lNode, cList) Then
            bSet = True
          End If
        Next
      End If
    End If

    Return bSet
  End Function

  ''' <summary>
  ''' Adds the GEN root and one entry per HTML template in the Other GEN tags theme folder. Each
  ''' entry gets its control identifier, the names of its children, a GEN type taken from the tag
  ''' prefix and a sample value for that type. A failure in one file skips only that file, but a
  ''' failure outside the loop silently ends the whole population.
  ''' </summary>
  Private Sub PopulateGENs()
    Try
      Dim tf As TreeNode = trFields.Nodes.Add("GEN")
      ' Every GEN entry is marked for compatibility as Large, whatever the current page's device
      ' size is.
      Dim deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large
      ' GenType and inputVal are declared outside the file loop. A file whose type is not listed
      ' below keeps the values left by the previous file, and the Panel Title entry built after
      ' the loop uses the last file's inputVal.
      Dim GenType As String
      Dim inputVal As String
      'Get folder path for directory holding Othert GEN tag files
      Dim strFolderPath As String = SharedUtils.GetDesignThemesPath("Common\Controls\Other GEN tags", "")
      ' GetFiles is not recursive, so only templates directly in this folder are listed.
      Dim strSubFolders As String() = Directory.GetFiles(strFolderPath)
      For Each strFile As String In strSubFolders
        ' The name is lower-cased before the test, so files ending in HTML or Html are accepted
        ' too.
        If StringUtils.InvariantLCase(strFile).EndsWith("html") Then
          Try
            Dim strHTML As String = CommonUtils.ReadTextFile(strFile)

            _parser.Parse(strHTML)
            Dim namesList As New List(Of String)
            Dim identifier As String
            Dim root As Parser.Document = _parser.GetRoot()
            If Not (root Is Nothing) AndAlso Not (root.ChildTags Is Nothing) AndAlso root.ChildTags.Count > 0 Then
              Dim tagREF As Parser.Tag = root.ChildTags.FirstTag
              If Not tagREF.Attributes.Item("id") Is Nothing Then
                identifier = tagREF.Attributes.Item("id").Value
              ElseIf Not tagREF.Attributes.Item("name") Is Nothing Then
                identifier = tagREF.Attributes.Item("name").Value
              Else
                identifier = ""
              End If
              If Not identifier Is Nothing AndAlso identifier.Trim() <> "" Then
                namesList.Add(identifier)
                ' As in ItemDrag, child names are collected only when the control has more than
                ' one child tag, so the listed names match the ones a drag will rename.
                If (tagREF.ChildTags.Count > 1) Then
                  For Each childTag As Parser.Tag In tagREF.ChildTags
                    Dim childIdentifier As String
                    If Not childTag.Attributes.Item("id") Is Nothing Then
                      childIdentifier = childTag.Attributes.Item("id").Value
                    ElseIf Not childTag.Attributes.Item("name") Is Nothing Then
                      childIdentifier = childTag.Attributes.Item("name").Value
                    Else
                      childIdentifier = ""
                    End If

                    If Not childIdentifier Is Nothing AndAlso childIdentifier.Trim <> "" Then
                      namesList.Add(childIdentifier)
                    End If
                  Next
                End If
              End If
              ' The GEN type is the tag name after the colon, upper-cased. For example, the tag
              ' gen:label gives indx 3 and Substring(4) of GEN:LABEL, which is LABEL. A name with
              ' no colon, or one that ends in a colon, leaves GenType and inputVal unchanged.
              Dim indx As Integer = root.ChildTags.FirstTag.Name.IndexOf(":")
              If indx >= 0 AndAlso indx < root.ChildTags.FirstTag.Name.Length - 1 Then
                'Get the Gen type
                Dim controlType As String = StringUtils.InvariantUCase(root.ChildTags.FirstTag.Name).Substring(indx + 1)
                GenType = controlType

                ' Chooses a sample value for the control to show in the designer. Only the image
                ' button depends on the current block editor's device size.
                Select Case controlType
                  Case "HYPERLINK"
                    inputVal = "http://www.sample-vendor.example/"
                  Case "HTML"
                    inputVal = "Sample <b>HTML</b> text."
                  Case "IMAGE"
                    inputVal = "http://www.sample-vendor.example/images/logo.gif"
                  Case "IMAGEBUTTON"
                    If (MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize() = DeviceSizeEnum.Small) Then
                      inputVal = "../Images/MobileButtonOK.gif"
                    Else
                      inputVal = "../Images/ButtonBarNew.gif"
                    End If
                  Case "LABEL"
                    inputVal = "MyLabel"
                  Case "LITERAL"
                    inputVal = "MyLiteral"
                  Case "BUTTON"
                    inputVal = "MyButton"
                  Case "PUSHBUTTON"
                    inputVal = "MyPushButton"
                  Case "TEXT"
                    inputVal = "My Sample Text"
                  Case "LINKBUTTON"
                    inputVal = "MyLinkButton"
                  Case "USE" ' We don't want to display USE components in different way than other GEN tags. The USE components are treated differently and displayed in CBF according to their internal code definition
                    GenType = "USERCONTROL"
                    inputVal = "../Shared/IncludeComponent.ascx"
                End Select
              End If
            End If

            ' Templates whose first tag has no id or name get no palette entry.
            If Not identifier Is Nothing AndAlso identifier.Trim <> "" Then
              ' Reduces the path to the file name and drops the last five characters (the .html
              ' extension). For example, C:\Themes\Label.html becomes Label.
              strFile = strFile.Replace("\", "/")
              strFile = strFile.Substring(strFile.LastIndexOf("/") + 1)
              strFile = strFile.Substring(0, strFile.Length - 5)
              Dim ts As New TreeNode(strFile)

              Dim gto As New GENTreeObject(identifier, namesList.ToArray, strHTML, True, GenType, inputVal)
              ts.Tag = gto

              ' While a .master file is selected in the main tree, only GEN entries of type
              ' USERCONTROL are added under GEN. The others are still marked for device
              ' compatibility below but are never shown.
              If (Not MainForm.Instance.objTreeView.SelectedNode Is Nothing) AndAlso (CType(MainForm.Instance.objTreeView.SelectedNode, DesignerTreeNode).Text.EndsWith(".master")) AndAlso (Not GenType.Equals("USERCONTROL")) Then
              Else
                tf.Nodes.Add(ts)
              End If
              MarkForDeviceCompatibility("gen", ts, deviceSize)
            End If
          Catch ex As Exception
          End Try
        End If
      Next

      ' The Panel Title entry is offered only when a layout table is current. It is built with no
      ' names and no HTML.
      If Not BEditor.CurLayoutTable Is Nothing AndAlso BEditor.CurLayoutTable.Trim <> "" Then
        Dim tf1 As New TreeNode("Panel Title")
        GenType = "PanelTitle"
        Dim gto As New GENTreeObject("Title", Nothing, Nothing, True, GenType, inputVal)
        tf1.Tag = gto
        tf.Nodes.Add(tf1)
      End If

      'Add the gen tag for Galleries with Overlaid Text style panel
      If Not BEditor.PanelProtoType Is Nothing AndAlso BEditor.PanelProtoType.StyleName.ToString() = "ShowGallerywithOverlaidText" Then
        ' One gallery entry is added per table in BEditor.DBTables. Each entry value is read as a
        ' DatabaseTable, and its linked XML definition drives the column choice.
        For Each dbTablePair As DictionaryEntry In BEditor.DBTables
          Dim tableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(CType(dbTablePair.Value, DatabaseTable).TableName)
          AddFieldForGalleryWithOverlaidText(tableDef, tf, CType(dbTablePair.Value, DatabaseTable))
        Next
      End If

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Builds the gallery entry. It assembles the argument list of a GetImageWithOverlaidText formula
  ''' from an image column and a title column, and records up to two chosen column names in
  ''' columnsArray. The first loop adds at most one column, and the second loop adds at most one,
  ''' because its title branches run only once the argument string is empty or while columncounter
  ''' is still 1. The counter therefore never passes index 1.
  ''' </summary>
  Private Sub AddFieldForGalleryWithOverlaidText(ByVal tableDef As SchemaManagement.XmlTableDefinition, _
    ByVal node As TreeNode, ByVal DBTable As DatabaseTable)
    If (tableDef Is Nothing) Then
      Return
    End If
    Dim localizedGenName As String = "Image with Overlaid Text"
    Dim counter As Integer = 0
    Dim ImageTitleRedirectArray(2) As String
    Dim ImageTitleRedirectInputString As String = ""
    Dim columnsArray(1) As String
    Dim columncounter As Integer = 1
    ' The columns come from GetDefaultFieldValueColumns in gallery mode, which returns at most two
    ' columns.
    Dim colArray As ArrayList = GetDefaultFieldValueColumns(tableDef, True)
    Dim TableDefLoader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
    Dim tableDfn As BaseClasses.Data.TableDefinition = TableDefLoader.GetTableDefinition(tableDef.TableName)

    'Get the Image column name and append it to the ImageTitleAndRedirect Array
    For Each aColumn As SchemaManagement.ColumnDefinition In colArray
      ' The first Image or Binary column becomes the quoted first argument. For a column with code
      ' name Photo, the string becomes "Photo" including the quotes.
      If aColumn.Type = "Image" OrElse aColumn.Type = "Binary" Then
        ImageTitleRedirectInputString += """" & NamingPolicy.GetColumnCodeName(tableDfn, aColumn.UniqueName) & """"
        columnsArray.SetValue(aColumn.UniqueName, counter)
        counter += 1
        Exit For
      End If
    Next
    'Get the redirect URL
    For Each aColumn As SchemaManagement.ColumnDefinition In colArray
      ' Each column's redirect URL is computed from the table's key and link options. The branches
      ' below read it only for the column used as the title.
      Dim redirect_URLString As String = GetRedirectURLForCustomGenCtrl(tableDef, aColumn)
      Dim columnCodeName As String = NamingPolicy.GetColumnCodeName(tableDfn, aColumn.UniqueName)

      ' With no image column and a single column, the first argument is an empty quoted string and
      ' this column becomes the title. Its redirect decides whether the title is a plain value or
      ' a link.
      If ImageTitleRedirectInputString = "" AndAlso colArray.Count = 1 Then

        ImageTitleRedirectInputString += """"""
        ' A redirect containing Configure is placed into the href literally. Other non-empty
        ' redirects are built at run time through the panel row's ModifyRedirectUrl call.
        If redirect_URLString.Contains("Configure") Then
          ImageTitleRedirectInputString += ", ""<a class=\""button_link\"" href=\""" + redirect_URLString + "\"">"" + " + columnCodeName + " + ""</a>"", " + BEditor.CurrentPanelName + "Row.ModifyRedirectUrl(""" + redirect_URLString + """, """", True)"
        ElseIf String.IsNullOrEmpty(redirect_URLString) Then
          ImageTitleRedirectInputString += ", " + columnCodeName + ", """""
        Else
          ImageTitleRedirectInputString += ", ""<a class=\""button_link\"" href=\""""" + " + " + BEditor.CurrentPanelName + "Row.ModifyRedirectUrl(""" + redirect_URLString + """, """", True) + ""\"">"" + " + columnCodeName + " + ""</a>"", " + BEditor.CurrentPanelName + "Row.ModifyRedirectUrl(""" + redirect_URLString + """, """", True)"
        End If
        columnsArray.SetValue(aColumn.UniqueName, counter)
        counter += 1
      ElseIf ImageTitleRedirectInputString = "" AndAlso colArray.Count = 2 Then
        ' With no image column and two columns, the first column adds only the empty image
        ' argument and is not recorded. The next non-image column is then handled by the
        ' columncounter branch below.
        ImageTitleRedirectInputString += """"""
      ElseIf ImageTitleRedirectInputString <> "" AndAlso colArray.Count = 1 Then
        'Adding a blank title as there is only one column being selected
        ImageTitleRedirectInputString += ", """", """""
      ElseIf Not aColumn.Type = "Image" AndAlso Not aColumn.Type = "Binary" AndAlso columncounter = 1 Then

        ' Worked example: image column Photo, title column Name, empty redirect, panel Products.
        ' The arguments become "Photo", Name, "" and the formula becomes
        ' ProductsRow.GetImageWithOverlaidText("Photo", Name, "").
        If redirect_URLString.Contains("Configure") Then
          ImageTitleRedirectInputString += ", ""<a class=\""button_link\"" href=\""" + redirect_URLString + "\"">"" + " + columnCodeName + " + ""</a>"", " + BEditor.CurrentPanelName + "Row.ModifyRedirectUrl(""" + redirect_URLString + """, """", True)"
        ElseIf String.IsNullOrEmpty(redirect_URLString) Then
          ImageTitleRedirectInputString += ", " + columnCodeName + ", """""
        Else
          ImageTitleRedirectInputString += ", ""<a class=\""button_link\"" href=\""""" + " + " + BEditor.CurrentPanelName + "Row.ModifyRedirectUrl(""" + redirect_URLString + """, """", True) + ""\"">"" + " + columnCodeName + " + ""</a>"", " + BEditor.CurrentPanelName + "Row.ModifyRedirectUrl(""" + redirect_URLString + """, """", True)"
        End If
        columnsArray.SetValue(aColumn.UniqueName, counter)
        counter += 1
        ' Raising columncounter to 2 keeps any later column from adding a second title.
        columncounter += 1
      End If
    Next
    Dim customPropertiesArray As New ArrayList

    Dim applyInitializeFormulaCustomProperty As New CustomPropertyType()
    applyInitializeFormulaCustomProperty.Name = "InternalUse:ApplyInitializeFormula"
    Dim initializeFormulaCustomProperty As New CustomPropertyType()
    initializeFormulaCustomProperty.Name = "InternalUse:InitializeFormula"

    ' With no usable column, the formula keeps placeholder arguments and ApplyInitializeFormula is
    ' false. Otherwise the built arguments are used and it is true.
    If ImageTitleRedirectInputString <> "" Then
      initializeFormulaCustomProperty.Value = BEditor.CurrentPanelName + "Row.GetImageWithOverlaidText(" + ImageTitleRedirectInputString + ")"
      applyInitializeFormulaCustomProperty.Value = "true"
      customPropertiesArray.Add(applyInitializeFormulaCustomProperty)
    Else
      initializeFormulaCustomProperty.Value = BEditor.CurrentPanelName + "Row.GetImageWithOverlaidText(""imageFieldName"", fieldName, ""redirectURL"")"
      applyInitializeFormulaCustomProperty.Value = "false"
      customPropertiesArray.Add(applyInitializeFormulaCustomProperty)
    End If

    customPropertiesArray.Add(initializeFormulaCustomProperty)

    Dim treatAsCustomProperty As New CustomPropertyType()
    treatAsCustomProperty.Name = "InternalUse:TreatAs"
    treatAsCustomProperty.Value = "FieldValue"
    customPropertiesArray.Add(treatAsCustomProperty)

    ' The entry's name is the display name without spaces. columnsArray may still hold Nothing in
    ' a slot no column filled.
    Dim ts1 As New CustomGENTreeObject(localizedGenName.Replace(" ", ""), columnsArray, True, BEditor.PanelProtoType.PanelType, _
                                           BEditor.PanelProtoType.StyleName.ToString(), CType(customPropertiesArray.ToArray(GetType(CustomPropertyType)), CustomPropertyType()))
    ' The table is attached to the entry so that the drop can resolve the columns against it.
    ts1.DatabaseTable = DBTable
    Dim tf2 As New TreeNode(localizedGenName)
    tf2.Tag = ts1
    node.Nodes.Add(tf2)

  End Sub

  ''' <summary>
  ''' Returns the URL used when the gallery title is a link, or an empty string. Columns with
  ''' explicit foreign keys in use follow the foreign key's link target; other columns follow the
  ''' LinkShowRecord page option. Any target other than show or edit record page, and any table
  ''' without a primary key, gives an empty URL.
  ''' </summary>
  Private Function GetRedirectURLForCustomGenCtrl(ByVal TableDef As SchemaManagement.XmlTableDefinition, ByVal columnDef As SchemaManagement.ColumnDefinition) As String
    'If Table has no primary key specified, redirectURL will always be blank.
    If TableDef.GetPrimaryColumns.Count <= 0 Then
      Return ""
    End If
    Dim allColumns As SchemaManagement.ColumnDefinition() = TableDef.GetColumns
    Dim formLayoutPath As String = AppInfoSettings.Current.GetPanelOptionPath(BEditor.PanelProtoType.StyleName.ToString)
    Dim redirectURL As String = ""
    If columnDef.GetInUsedFKs(BEditor.SchemaManager, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
      Dim linkTo As String = PageDefinitionPopulator.ForeignKeyLinkTo(columnDef, BEditor.PanelProtoType.PanelType, BEditor.SchemaManager, formLayoutPath)
      ' Spaces are removed, so a target such as Show Record Page compares equal to SHOWRECORDPAGE.
      linkTo = linkTo.Replace(" ", "")
      If StringUtils.InvariantUCase(linkTo).Equals("SHOWRECORDPAGE") Then
        'modified the following code to append the "PanelName" before row object.
        redirectURL = PageDefinitionPopulator.GetLinkButtonRedirectURL(columnDef, "Show", BEditor.CurrentPanelName, True, BEditor.SchemaManager, DeviceSizeEnum.Large)
      ElseIf StringUtils.InvariantUCase(linkTo).Equals("EDITRECORDPAGE") Then
        'modified the following code to append the "PanelName" before row object.
        redirectURL = PageDefinitionPopulator.GetLinkButtonRedirectURL(columnDef, "Edit", BEditor.CurrentPanelName, True, BEditor.SchemaManager, DeviceSizeEnum.Large)
      End If
    Else
      ' This option is compared with its spaces kept, for example SHOW RECORD PAGE. Both lookups
      ' always use the Large device size.
      Dim linkTo As String = AppInfoSettings.Current.GetPageOptionValue("LinkShowRecord", formLayoutPath, DeviceSizeEnum.Large).ToString()
      If StringUtils.InvariantUCase(linkTo).Equals("SHOW RECORD PAGE") Then
        redirectURL = PageDefinitionPopulator.GetRedirectURL(columnDef.TableDef.TableName, "Show", DeviceSizeEnum.Large, False, Nothing, Nothing, False, Nothing)
      ElseIf StringUtils.InvariantUCase(linkTo).Equals("EDIT RECORD PAGE") Then
        redirectURL = PageDefinitionPopulator.GetRedirectURL(columnDef.TableDef.TableName, "Edit", DeviceSizeEnum.Large, False, Nothing, Nothing, False, Nothing)
      End If
    End If
    Return redirectURL
  End Function

  ''' <summary>
  ''' Chooses up to maxColumns default columns. In order, it takes an image column, then a name-like
  ''' column, then currency or short string columns, then foreign key columns, then short or
  ''' non-text columns, after which the result is reordered. All the work sits inside If
  ''' galleryTable, so a False argument returns an empty list.
  ''' </summary>
  Private Function GetDefaultFieldValueColumns(ByVal TableDef As SchemaManagement.XmlTableDefinition, ByVal galleryTable As Boolean) As ArrayList
    ' Every filling loop below stops once two columns are selected.
    Dim maxColumns As Integer = 2
    Dim selectedColumns As New ArrayList

    Dim allColumns As SchemaManagement.ColumnDefinition() = TableDef.GetColumns
    ' Stays empty, so the comparisons with pkUniqueName exclude only columns whose UniqueName
    ' equals an empty string.
    Dim pkUniqueName As String = ""

    Dim firstName As SchemaManagement.ColumnDefinition = Nothing
    Dim currencyColumn As SchemaManagement.ColumnDefinition = Nothing
    Dim descriptionColumn As SchemaManagement.ColumnDefinition = Nothing
    Dim stringColumn As SchemaManagement.ColumnDefinition = Nothing
    Dim imageColumn As SchemaManagement.ColumnDefinition = Nothing
    Dim descriptionColCount As Integer = 0

    Dim imageColumnsList As ArrayList

    Dim imageColumnAdded As Boolean = False
    Dim currencyColumnAdded As Boolean = False
    Dim descriptionColumnAdded As Boolean = False

    If galleryTable Then
      imageColumnsList = New ArrayList

      'For Galleries having an image column add the image column as the first column if available
      If galleryTable = True Then
        Dim imageColumnSelected As Boolean = False
        For Each aColumn As SchemaManagement.ColumnDefinition In allColumns
          ' Only tables with a primary key take an image column. The first Image column that is
          ' not a valid File element is selected and the loop exits; Image columns that are File
          ' elements are kept in imageColumnsList and taken out of the result at the end.
          If imageColumnAdded = False AndAlso TableDef.HasPrimayKey() AndAlso aColumn.Type = "Image" Then
            If galleryTable AndAlso Not ConfigurationOptions.Instance.IsValidFileColElement(aColumn.UniqueName, "File") Then
              imageColumnSelected = True
              imageColumnAdded = True
              imageColumn = aColumn
            Else
              imageColumnsList.Add(aColumn)
            End If
          End If

          If imageColumnSelected Then
            selectedColumns.Add(aColumn)
            Exit For
          End If
        Next

      End If

      ' The name-like column is searched for exact matches first and then by contains.
      ' Surname-style matches also become descriptionColumn. Once a search succeeds, the later
      ' ones are skipped, so descriptionColumn ends as the surname match or Nothing.
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "NAME", TableDef)
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "SURNAME", TableDef, True)
        descriptionColumn = firstName
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "LAST_NAME", TableDef, True)
        descriptionColumn = firstName
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "LASTNAME", TableDef, True)
        descriptionColumn = firstName
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "L_NAME", TableDef, True)
        descriptionColumn = firstName
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "L NAME", TableDef, True)
        descriptionColumn = firstName
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "NAME", TableDef, True)
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "DESCRIPTION", TableDef)
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "DESC", TableDef)
      End If
      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "TITLE", TableDef)
      End If

      If firstName Is Nothing Then
        firstName = FindColumn(allColumns, "DESCRIPTION", TableDef, True)
      End If

      If firstName Is Nothing AndAlso firstName Is Nothing Then
        firstName = FindColumn(allColumns, "DESC", TableDef, True)
      End If

      ' A surname-style column is added only while fewer than two columns are selected. Otherwise
      ' the name or description match is added. In both cases descriptionColCount records it.
      If Not descriptionColumn Is Nothing Then
        descriptionColumnAdded = True
        If Not stringColumn Is Nothing Then
          selectedColumns.Add(stringColumn)
          descriptionColCount = descriptionColCount + 1
        End If

        If galleryTable = False Then
          selectedColumns.Add(descriptionColumn)
        ElseIf selectedColumns.Count < maxColumns Then
          selectedColumns.Add(descriptionColumn)
          descriptionColCount = descriptionColCount + 1
        End If
      ElseIf Not firstName Is Nothing Then
        descriptionColumnAdded = True
        selectedColumns.Add(firstName)
        descriptionColCount = descriptionColCount + 1
      End If

      Dim displaySelectedColumns As New ArrayList

      ' Drops password columns, and unique identifier columns that are not foreign keys, from what
      ' has been selected so far.
      For Each aColumn As SchemaManagement.ColumnDefinition In selectedColumns
        Dim selectColumn As Boolean = True
        Select Case aColumn.Type
          Case "Password"
            selectColumn = False
          Case "Unique Identifier"
            selectColumn = Not IsNothing(aColumn.ForeignKey)
        End Select
        If selectColumn Then
          displaySelectedColumns.Add(aColumn)
        End If
      Next

      selectedColumns = displaySelectedColumns

      ' First fill pass, over non-key displayable columns. It picks at most one currency column
      ' and, if no description column was found, one string column whose length is 5 to 510 and
      ' that is not a foreign key. The image branch requires a non-gallery table, so it never runs
      ' here.
      For Each aColumn As SchemaManagement.ColumnDefinition In allColumns
        If selectedColumns.Count >= maxColumns Then
          Exit For
        End If

        If Not String.Equals(aColumn.UniqueName, pkUniqueName) AndAlso _
                AppWizardUtils.DisplayInUi(aColumn) AndAlso _
                Not aColumn.PrimaryKey Then
          Dim customSelected As Boolean = False

          If Not imageColumnAdded AndAlso TableDef.HasPrimayKey() AndAlso aColumn.Type = "Image" AndAlso Not galleryTable Then
            If Not ConfigurationOptions.Instance.IsValidFileColElement(aColumn.UniqueName, "File") Then
              customSelected = True
              imageColumnAdded = True
              imageColumn = aColumn
            Else
              imageColumnsList.Add(aColumn)
            End If
          ElseIf selectedColumns.Count < maxColumns Then
            If Not currencyColumnAdded AndAlso aColumn.Type = "Currency" Then
              customSelected = True
              currencyColumnAdded = True
              currencyColumn = aColumn
            ElseIf Not descriptionColumnAdded AndAlso aColumn.Type = "String" Then
              ' ParseInt reads the declared length. For example, a LengthSet of 50 passes the 4 to
              ' 511 bounds, while 4 or 511 fail them.
              Dim colLength As Integer = PageDefinitionPopulator.ParseInt(aColumn.LengthSet)

              If colLength > 4 AndAlso colLength < 511 AndAlso IsNothing(aColumn.ForeignKey) AndAlso Not aColumn.PrimaryKey Then
                customSelected = True
                descriptionColumnAdded = True
              End If
            End If
          End If

          Dim addColumn As Boolean = customSelected
          Select Case aColumn.Type
            Case "Password"
              addColumn = False
            Case "Unique Identifier"
              addColumn = Not IsNothing(aColumn.ForeignKey)
          End Select

          If addColumn Then
            selectedColumns.Add(aColumn)
          End If
        End If
      Next

      ' Second fill pass: any displayable foreign key column not yet selected. Password and unique
      ' identifier types are skipped even when they are foreign keys.
      For Each aColumn As SchemaManagement.ColumnDefinition In allColumns
        If selectedColumns.Count >= maxColumns Then
          Exit For
        End If

        If selectedColumns.IndexOf(aColumn) < 0 AndAlso _
                Not String.Equals(aColumn.UniqueName, pkUniqueName) AndAlso _
                AppWizardUtils.DisplayInUi(aColumn) Then

          If Not IsNothing(aColumn.ForeignKey) Then
            Select Case aColumn.Type
              Case "Password"
              Case "Unique Identifier"
              Case Else
                selectedColumns.Add(aColumn)
            End Select
          End If
        End If
      Next

      ' Third fill pass, over non-key columns. It adds strings of at most 200 characters, or with
      ' no readable length, and any type other than Very Large String and Image.
      For Each aColumn As SchemaManagement.ColumnDefinition In allColumns
        If selectedColumns.Count >= maxColumns Then
          Exit For
        End If
        If selectedColumns.IndexOf(aColumn) < 0 AndAlso _
              Not String.Equals(aColumn.UniqueName, pkUniqueName) AndAlso _
              Not aColumn.PrimaryKey AndAlso _
              AppWizardUtils.DisplayInUi(aColumn) Then
          Select Case aColumn.Type
            Case "Password"
            Case "Unique Identifier"
            Case Else

              ' A comma decimal separator is normalised first, so a length of 10,2 or 10.2 is read
              ' as 10.
              Dim lenset As String = aColumn.LengthSet.Replace(",", ".").Trim()
              Dim addColumn As Boolean = False
              If aColumn.Type = "String" Then
                addColumn = True
                If lenset.IndexOf(".") >= 0 Then
                  lenset = lenset.Substring(0, lenset.IndexOf("."))
                End If
                If lenset <> "" Then
                  Try
                    ' An unparsable length leaves addColumn true, so such a string column is
                    ' accepted.
                    Dim lengthValue As Long = Long.Parse(lenset)
                    If lengthValue > 200 Then
                      addColumn = False
                    End If
                  Catch ex As Exception
                  End Try
                End If
              ElseIf aColumn.Type <> "Very Large String" Then
                addColumn = True
              End If

              If aColumn.Type = "Image" Then
                addColumn = False
              End If

              If addColumn Then
                selectedColumns.Add(aColumn)
              End If

          End Select
        End If
      Next

      ' Fourth pass: the same rules as the third pass without the primary key exclusion, so key
      ' columns can fill slots that are still free.
      For Each aColumn As SchemaManagement.ColumnDefinition In allColumns
        If selectedColumns.Count >= maxColumns Then
          Exit For
        End If
        If selectedColumns.IndexOf(aColumn) < 0 AndAlso _
              Not String.Equals(aColumn.UniqueName, pkUniqueName) AndAlso _
              AppWizardUtils.DisplayInUi(aColumn) Then
          Select Case aColumn.Type
            Case "Password"
            Case "Unique Identifier"
            Case Else

              Dim lenset As String = aColumn.LengthSet.Replace(",", ".").Trim()
              Dim addColumn As Boolean = False
              If aColumn.Type = "String" Then
                addColumn = True
                If lenset.IndexOf(".") >= 0 Then
                  lenset = lenset.Substring(0, lenset.IndexOf("."))
                End If
                If lenset <> "" Then
                  Try
                    Dim lengthValue As Long = Long.Parse(lenset)
                    If lengthValue > 200 Then
                      addColumn = False
                    End If
                  Catch ex As Exception
                  End Try
                End If
              ElseIf aColumn.Type <> "Very Large String" Then
                addColumn = True
              End If

              If aColumn.Type = "Image" Then
                addColumn = False
              End If
              If addColumn Then
                selectedColumns.Add(aColumn)
              End If

          End Select
        End If
      Next

      If Not imageColumn Is Nothing AndAlso Not galleryTable Then
        selectedColumns.Remove(imageColumn)
        selectedColumns.Insert(selectedColumns.Count, imageColumn)
      End If

      ' With one description column in a gallery, a currency column at the end is brought to the
      ' front. The index expression is always 0. For example, [Name, Price] becomes [Price, Name].
      If Not currencyColumn Is Nothing Then
        If (galleryTable = False) Then
          selectedColumns.Remove(currencyColumn)
          selectedColumns.Insert(selectedColumns.Count, currencyColumn)
        Else
          If descriptionColCount = 1 Then
            Dim firstColumn As SchemaManagement.ColumnDefinition = CType(selectedColumns.Item(selectedColumns.Count - selectedColumns.Count), SchemaManagement.ColumnDefinition)
            Dim secondColumn As SchemaManagement.ColumnDefinition = CType(selectedColumns.Item(selectedColumns.Count - 1), SchemaManagement.ColumnDefinition)
            If firstColumn.Type <> "Currency" AndAlso secondColumn.Type = "Currency" Then
              selectedColumns.Remove(firstColumn)
              selectedColumns.Insert(selectedColumns.Count, firstColumn)
            End If
          End If
        End If

      End If

      'If no image column and currency column are present than move the description column to the end since that will not look good
      If galleryTable AndAlso imageColumn Is Nothing AndAlso currencyColumn Is Nothing AndAlso descriptionColCount = 1 Then

        ' With neither image nor currency and one description column, the first column is moved to
        ' the end. For example, [Name, Code] becomes [Code, Name].
        Dim descriptionColumnObj As SchemaManagement.ColumnDefinition = CType(selectedColumns.Item(selectedColumns.Count - selectedColumns.Count), SchemaManagement.ColumnDefinition)
        selectedColumns.Remove(descriptionColumnObj)
        selectedColumns.Insert(selectedColumns.Count, descriptionColumnObj)
      End If

      'If there are additional image column present in the table being selected remove them from the list of columns as they are not required
      For Each imgColumn As SchemaManagement.ColumnDefinition In imageColumnsList
        If selectedColumns.IndexOf(imgColumn) >= 0 Then
          selectedColumns.Remove(imgColumn)
        End If
      Next

      ' For a table named Orders whose three columns are exactly ShipName, CustomerID and Freight,
      ' CustomerID is dropped.
      If TableDef.TableName = "Orders" AndAlso selectedColumns.Count = 3 Then
        Dim firstColumn As SchemaManagement.ColumnDefinition = CType(selectedColumns.Item(0), SchemaManagement.ColumnDefinition)
        Dim secondColumn As SchemaManagement.ColumnDefinition = CType(selectedColumns.Item(1), SchemaManagement.ColumnDefinition)
        Dim thirdColumn As SchemaManagement.ColumnDefinition = CType(selectedColumns.Item(2), SchemaManagement.ColumnDefinition)
        If firstColumn.UniqueName = "ShipName" AndAlso _
          secondColumn.UniqueName = "CustomerID" AndAlso _
          thirdColumn.UniqueName = "Freight" Then
          selectedColumns.RemoveAt(1)
        End If
      End If
    End If
    Return selectedColumns
  End Function


  ''' <summary>
  ''' Looks up a column whose display name matches searchString, either exactly or by containment.
  ''' Only String columns with a length of at most 200, or no readable length, go through the
  ''' DisplayInUi check and can be rejected by it. Every other found column is returned as looked
  ''' up, and Nothing is returned when there is no match.
  ''' </summary>
  Private Shared Function FindColumn(ByRef columns() As SchemaManagement.ColumnDefinition, ByVal searchString As String, _
                                     ByVal TableDef As SchemaManagement.XmlTableDefinition, Optional ByVal contains As Boolean = False) As SchemaManagement.ColumnDefinition
    Dim colName As String = SchemaManagement.TableSchemaManager.FindColumnMatch(columns, searchString, contains)
    Dim retColumn As SchemaManagement.ColumnDefinition = Nothing
    Dim pkUniqueName As String = ""

    If colName <> "" Then
      ' FindColumnMatch returns a display name, so this lookup is expected to find the column
      ' before LengthSet is read.
      retColumn = TableDef.GetColumnByDisplayName(colName)
      Dim lenset As String = retColumn.LengthSet.Replace(",", ".").Trim()
      Dim addColumn As Boolean = False

      If retColumn.Type = "String" Then
        addColumn = True
        If lenset.IndexOf(".") >= 0 Then
          lenset = lenset.Substring(0, lenset.IndexOf("."))
        End If
        If lenset <> "" Then
          Try
            Dim lengthValue As Long = Long.Parse(lenset)
            If lengthValue > 200 Then
              addColumn = False
            End If
          Catch ex As Exception

          End Try
        End If
      End If
      If addColumn Then
        If String.Equals(retColumn.UniqueName, pkUniqueName) OrElse Not AppWizardUtils.DisplayInUi(retColumn) Then
          retColumn = Nothing
        End If
      End If
    End If

    Return retColumn
  End Function

  ''' <summary>
  ''' Adds the subfolders of the ASPX Controls theme folder as root nodes next to GEN, together with
  ''' any templates directly in that folder. It then sorts the whole tree by text, so the GEN root
  ''' takes its alphabetical place. Any failure leaves the nodes added so far.
  ''' </summary>
  Private Sub PopulateAspxs()
    Try


      Dim strFolderPath As String = SharedUtils.GetDesignThemesPath("Common\Controls\ASPX Controls", "")
      Dim trArray As List(Of TreeNode) = GetTreeNodes(strFolderPath)
      trFields.Nodes.AddRange(trArray.ToArray)
      trFields.Sort()

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Builds nodes for one folder recursively: one node per subfolder, except Thumbnails, holding
  ''' that folder's nodes, then one ASPX entry per HTML template. Template placeholders are filled
  ''' before parsing, and for small devices the stored HTML is rewritten with mobile classes and
  ''' sizes.
  ''' </summary>
  Private Function GetTreeNodes(ByVal folder As String) As List(Of TreeNode)
    Dim trArray As New List(Of TreeNode)
    ' Read once per folder call and applied to every template in this folder.
    Dim deviceSize As DeviceSizeEnum = GetDeviceSize

    Dim strFolderPaths As String() = Directory.GetDirectories(folder)
    For Each strFolderPath As String In strFolderPaths
      Dim di As DirectoryInfo = New DirectoryInfo(strFolderPath)
      'IS should not display Thumbnails panel in "Display Pane"
      If StringUtils.InvariantEquals(di.Name, "Thumbnails", True) = False Then
        Dim tn As TreeNode = New TreeNode(di.Name)
        Dim trArray1() As TreeNode = GetTreeNodes(di.FullName).ToArray
        tn.Nodes.AddRange(trArray1)
        trArray.Add(tn)
      End If
    Next

    Dim addPageContent As Boolean = False

    Try
      ' PageContent templates are offered only when the current component's type is Master. If
      ' reading the type throws, the Catch leaves addPageContent false.
      If BEditor.CompDef.GetSelfAttribute("Type", Nothing).Equals("Master", System.StringComparison.InvariantCultureIgnoreCase) Then
        addPageContent = True
      Else
        addPageContent = False
      End If
    Catch ex As Exception

    End Try

    Dim strFileNames As String() = Directory.GetFiles(folder, "*.html")
    For Each strFileName As String In strFileNames
      Try
        Dim strHTML As String = CommonUtils.ReadTextFile(strFileName)
        ' Placeholders are replaced before parsing, so an identifier built from {PanelName} is
        ' read with the panel's actual name.
        strHTML = strHTML.Replace("{PanelName}", BEditor.CurrentPanelName)
        strHTML = strHTML.Replace("{ProjectTemplate}", AppInfoSettings.Current.GetOptionString("Name", Nothing, "", DeviceSizeEnum.Large))
        _parser.Parse(strHTML)

        Dim identifier As String
        Dim root As Parser.Document = _parser.GetRoot()
        If Not (root Is Nothing) AndAlso Not (root.ChildTags Is Nothing) AndAlso root.ChildTags.Count > 0 Then
          Dim tagREF As Parser.Tag = root.ChildTags.FirstTag
          If Not tagREF.Attributes.Item("id") Is Nothing Then
            identifier = tagREF.Attributes.Item("id").Value
          ElseIf Not tagREF.Attributes.Item("name") Is Nothing Then
            identifier = tagREF.Attributes.Item("name").Value
          Else
            identifier = ""
          End If
        End If

        'Handling the PageContent section only for the Master page
        If addPageContent = False AndAlso identifier.Equals("PageContent", System.StringComparison.InvariantCultureIgnoreCase) Then
          ' On a non-Master component, the PageContent template is skipped and gets no node.
          Continue For
        End If


        ' Reduces the path to the file name without its .html extension. For example, a path
        ' ending in \Pagers\Numeric.html gives Numeric.
        strFileName = strFileName.Replace("\", "/")
        strFileName = strFileName.Substring(strFileName.LastIndexOf("/") + 1)
        strFileName = strFileName.Substring(0, strFileName.Length - 5)
        Dim ts As New TreeNode(strFileName)

        Dim gto As New ASPXTreeObject(identifier, strHTML, True, "ASPX", "")
        ' The entry names its control, as the GEN entries do, so a drop of the entry itself is placed in its cell.
        gto.SetNames(New String() {identifier})
        ts.Tag = gto
        trArray.Add(ts)
        Dim uiDirectory As String = ""
        'For AdjustablePagers
        Dim position As Integer = folder.LastIndexOf("\")
        ' The category passed on is the folder's last path segment. For example, a folder ending
        ' in \Pagers gives Pagers, and templates directly in the top folder get ASPX Controls.
        If (position >= 0) Then
          uiDirectory = folder.Substring(position + 1)
        End If

        ' Mobility related change
        If deviceSize = DeviceSizeEnum.Small Then

          ' These mobile rewrites are exact, case-sensitive text replacements, so they only take
          ' effect when the template's markup, attribute order and values match character for
          ' character. They change the stored HTML after the identifier was read.
          gto.HTML = gto.HTML.Replace("../Images/iconEdit.gif", "../Images/MobileButtonOK.png")
          gto.HTML = gto.HTML.Replace("../Images/logo.gif", "../Images/MobileLogo.png")
          gto.HTML = gto.HTML.Replace("style=""OVERFLOW: auto;height:50px;width:80px""", "style=""OVERFLOW: auto;height:150px;width:300px""")
          gto.HTML = gto.HTML.Replace("<asp:rectanglehotspot top=""10"" bottom=""80"" left=""10"" right=""80"" hotspotmode=""Navigate"" alternatetext=""http://www.sample-vendor.example/"" navigateurl=""http://www.sample-vendor.example/""></asp:rectanglehotspot>", _
                                      "<asp:rectanglehotspot top=""10"" bottom=""56"" left=""10"" right=""80"" hotspotmode=""Navigate"" alternatetext=""http://www.sample-vendor.example/"" navigateurl=""http://www.sample-vendor.example/""></asp:rectanglehotspot>")
          gto.HTML = gto.HTML.Replace("<asp:rectanglehotspot top=""10"" bottom=""80"" left=""90"" right=""300"" hotspotmode=""Navigate"" alternatetext=""http://www.sample-vendor.example/products/Customers.aspx"" navigateurl=""http://www.sample-vendor.example/products/Customers.aspx""></asp:rectanglehotspot>", _
                                      "<asp:rectanglehotspot top=""10"" bottom=""56"" left=""81"" right=""157"" hotspotmode=""Navigate"" alternatetext=""http://www.sample-vendor.example/products/Customers.aspx"" navigateurl=""http://www.sample-vendor.example/products/Customers.aspx""></asp:rectanglehotspot>")
          gto.HTML = gto.HTML.Replace("<asp:circlehotspot navigateurl=""http://www.sample-vendor.example/"" x=""40"" y=""40"" radius=""40""", _
                                      "<asp:circlehotspot navigateurl=""http://www.sample-vendor.example/"" x=""83"" y=""33"" radius=""20""")
          gto.HTML = gto.HTML.Replace("<asp:checkbox cssclass=""field_input""", "<asp:checkbox cssclass=""mobileCheckbox""")
          gto.HTML = gto.HTML.Replace("<asp:checkboxlist cssclass=""field_input""", "<asp:checkboxlist cssclass=""mobileCheckbox""")
          gto.HTML = gto.HTML.Replace("<asp:radiobutton cssclass=""field_input""", "<asp:radiobutton cssclass=""mobileRadioButton""")
          gto.HTML = gto.HTML.Replace("<asp:radiobuttonlist cssclass=""field_input""", "<asp:radiobuttonlist cssclass=""mobileRadioButton""")
          gto.HTML = gto.HTML.Replace("<input type=""button"" class=""field_input""", "<input type=""button"" class=""mobileButtonLink""")
          gto.HTML = gto.HTML.Replace("<input type=""checkbox"" class=""field_input""", "<input type=""checkbox"" class=""mobileCheckbox""")
          gto.HTML = gto.HTML.Replace("<input type=""password"" class=""field_input""", "<input type=""password"" class=""mobileFieldInput""")
          gto.HTML = gto.HTML.Replace("<input type=""radio"" class=""field_input""", "<input type=""radio"" class=""mobileRadioButton""")
          gto.HTML = gto.HTML.Replace("<input type=""reset"" class=""field_input""", "<input type=""reset"" class=""mobileButtonLink""")
          gto.HTML = gto.HTML.Replace("<input type=""submit"" class=""field_input""", "<input type=""submit"" class=""mobileButtonLink""")
          gto.HTML = gto.HTML.Replace("<input type=""text"" class=""field_input""", "<input type=""text"" class=""mobileFieldInput""")
          gto.HTML = gto.HTML.Replace("<textarea class=""field_input""", "<textarea class=""mobileFieldInput""")
          gto.HTML = gto.HTML.Replace("<select class=""field_input""", "<select class=""mobileFilterInput""")
          gto.HTML = gto.HTML.Replace("<asp:listbox cssclass=""field_input""", "<asp:listbox cssclass=""mobileFilterInput""")
          ' A line break is inserted before each validator so that it renders below its input.
          gto.HTML = gto.HTML.Replace("<asp:comparevalidator ", "<br />" & vbCrLf & "<asp:comparevalidator ")
          gto.HTML = gto.HTML.Replace("<asp:rangevalidator ", "<br />" & vbCrLf & "<asp:rangevalidator ")
          gto.HTML = gto.HTML.Replace("<asp:regularexpressionvalidator ", "<br />" & vbCrLf & "<asp:regularexpressionvalidator ")
          gto.HTML = gto.HTML.Replace("<asp:requiredfieldvalidator ", "<br />" & vbCrLf & "<asp:requiredfieldvalidator ")

          ' Sample menu items are removed only from the vertical NavigationMenu template.
          If gto.HTML.IndexOf("<asp:menu id=""NavigationMenu"" orientation=""Vertical"" runat=""server"">") >= 0 Then
            gto.HTML = gto.HTML.Replace("<asp:menuitem navigateurl=""Products.aspx"" text=""Products"" tooltip=""Products"" />", "")
            gto.HTML = gto.HTML.Replace("<asp:menuitem navigateurl=""product1.aspx"" text=""Product1"" tooltip=""Product1"" />", "")
            gto.HTML = gto.HTML.Replace("<asp:menuitem navigateurl=""Service1.aspx"" text=""Service1"" tooltip=""Service1"" />", "")
            gto.HTML = gto.HTML.Replace("<asp:menuitem navigateurl=""Service2.aspx"" text=""Service2"" tooltip=""Service2"" />", "")
          End If

          If gto.HTML.IndexOf("<asp:hovermenuextender") >= 0 Then
            gto.HTML = gto.HTML.Replace("<asp:linkbutton cssclass=""field_input""", "<asp:linkbutton cssclass=""mobileButtonLink""")
          End If

          If gto.HTML.IndexOf("<asp:dropshadowextender") >= 0 Then
            gto.HTML = gto.HTML.Replace("<asp:panel id=""Panel"" runat=""server"" backcolor=""LightGray"" height=""30px"" width=""105px"">", _
                                        "<asp:panel id=""Panel"" runat=""server"" backcolor=""LightGray"" height=""220px"" width=""640px"">")
          End If

          If gto.HTML.IndexOf("<asp:updatepanelanimationextender") >= 0 Then
            gto.HTML = gto.HTML.Replace("<asp:button cssclass=""field_input""", "<asp:button cssclass=""mobileButtonLink""")
          End If


          If gto.HTML.IndexOf("<asp:roundedcornersextender") >= 0 Then
            gto.HTML = gto.HTML.Replace("<asp:panel id=""Panel"" runat=""server"" backcolor=""LightGray"" height=""30px"" width=""130px""", _
                "<asp:panel id=""Panel"" runat=""server"" backcolor=""LightGray"" height=""220px"" width=""640px""")
          End If

          ' Only the headers of Pane1 and Pane2 are restyled for mobile.
          If gto.HTML.IndexOf("<asp:accordion id=""Accordion""") >= 0 Then
            For i As Integer = 1 To 2
              gto.HTML = gto.HTML.Replace("<header><br /><a href="""">Pane" & i & "</a></header>", _
                  "<header><table border=""0"" cellpadding=""0"" cellspacing=""0"" style=""width: 100%;"">" & _
                  "<tr><td class=""mobileAccordionHeader""><span class=""mobileAccordionHeaderTitle"">&nbsp;&nbsp;Pane" & i & "</span></td></tr></table></header>")
            Next
          End If


          ' The specific replacements above must run before the generic ones here. For example,
          ' cssclass="field_input" is also a substring of textcssclass="field_input" and of the
          ' checkbox class; replacing it first would give those controls mobileFieldInput instead
          ' of their own mobile class.
          gto.HTML = gto.HTML.Replace("~/images/icon_panelcollapse.gif", "~/images/MobileButtonSettingsCollapse.png")
          gto.HTML = gto.HTML.Replace("~/images/icon_panelexpand.gif", "~/images/MobileButtonSettingsExpand.png")
          gto.HTML = gto.HTML.Replace("textcssclass=""field_input""", "textcssclass=""mobileBase""")
          gto.HTML = gto.HTML.Replace("cssclass=""fls""", "cssclass=""mobileFieldLabelOnTop""")
          gto.HTML = gto.HTML.Replace("cssclass=""dfv""", "cssclass=""mobileFieldValueOnBottom""")
          gto.HTML = gto.HTML.Replace("cssclass=""field_input""", "cssclass=""mobileFieldInput""")
          gto.HTML = gto.HTML.Replace("cssclass=""Field_Input""", "cssclass=""mobileFieldInput""")
          gto.HTML = gto.HTML.Replace("cssclass=""Filter_Input""", "cssclass=""mobileFilterInput""")
          gto.HTML = gto.HTML.Replace("cssclass=""Search_Input""", "cssclass=""mobileFieldInput""")
          gto.HTML = gto.HTML.Replace("cssclass=""button_link""", "cssclass=""mobileButtonLink""")
          gto.HTML = gto.HTML.Replace("cssclass=""link_button""", "cssclass=""mobileButtonLink""")
          ' The field_label class attribute is removed outright rather than mapped to a mobile
          ' class.
          gto.HTML = gto.HTML.Replace("cssclass=""field_label""", "")
        End If
        ' Every template node is marked, whether or not the device is small, using the folder
        ' category and the device size read for this folder.
        MarkForDeviceCompatibility(uiDirectory, ts, deviceSize)
      Catch ex As Exception

      End Try
    Next
    Return trArray
  End Function


  ''' <summary>
  ''' Returns Nothing for every drop. The markup for this tab's entries is returned by Drop as an
  ''' UpdateForDrop.
  ''' </summary>
  Public Overrides Function GetHTMLToInsert(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As String
    Return Nothing
  End Function

  ''' <summary>
  ''' Registers the dropped entry's controls through a BlockEditorUpdate and returns the entry's
  ''' prototype markup for insertion. It dispatches on the exact Tag type of the dropped node and
  ''' returns Nothing for any other type.
  ''' </summary>
  Public Overrides Function Drop(ByVal e As DropEventArgs) As UpdateForDrop
    If e.TreeNode.Tag.GetType Is GetType(GENTreeObject) Then
      ' The GEN entry is used through its DragNDropObject type, which is what BlockEditorUpdate
      ' and GetGenTagPrototype are called on here.
      Dim genObject As DragNDropObject = CType(e.TreeNode.Tag, DragNDropObject)

      'If there's no datasource in the right click menu then deviceSize requested is different from that of the node being dropped.
      Dim deviceSize As DeviceSizeEnum = DeviceSizeEnum.Large
      If Not IsNothing(MainForm.Instance) AndAlso Not IsNothing(MainForm.Instance.CurrentDesignAndPreviewPage) Then
        deviceSize = MainForm.Instance.CurrentDesignAndPreviewPage.GetDeviceSize
      End If

      'After the work for inherited layout tables, SchemaMgr loads the tabledef from the layout instead
      'of the one being inherited from. Checking here if the layout table being dropped onto is the one
      'from which it is inherited. If its, then the Is_Inherited_Table parameter is set to TRUE
      Dim is_Inherited_Table As Boolean = DesignAndPreviewPage.GetInheritedInsideItemTemplate(BEditor.CurrentDataLayout, e.SectionName)

      ' GEN drops register their components in the item template of an inherited layout table.
      ' ASPX and custom entries go into the current layout's item template for the drop section.
      Dim genEditorUpdate As New GalvaVik.Designer.BlockEditorUpdate(genObject, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
      ' The inherited-table flag computed above is passed to AddCtrlToCBF.
      genEditorUpdate.AddCtrlToCBF(is_Inherited_Table, GalvaVik.Designer.RowSectionType.InsideItemsTemplate)
      Dim utpHtml As New UpdateForDrop
      utpHtml.Html = genObject.GetGenTagPrototype
      Return utpHtml
    ElseIf e.TreeNode.Tag.GetType Is GetType(ASPXTreeObject) Then
      Dim aspxObject As ASPXTreeObject = CType(e.TreeNode.Tag, ASPXTreeObject)
      Dim BlkEditorUpdate As New GalvaVik.Designer.BlockEditorUpdate(aspxObject, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
      ' ASPX entries are registered against the item template of the current layout for the
      ' section dropped on.
      BlkEditorUpdate.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), GalvaVik.Designer.RowSectionType.InsideItemsTemplate)
      Dim utpHtml As New UpdateForDrop
      utpHtml.Html = aspxObject.GetGenTagPrototype
      Return utpHtml
    ElseIf e.TreeNode.Tag.GetType Is GetType(CustomGENTreeObject) Then
      Dim customGenObject As CustomGENTreeObject = CType(e.TreeNode.Tag, CustomGENTreeObject)
      Dim blkEditorUpdate As New GalvaVik.Designer.BlockEditorUpdate(customGenObject, BEditor.MasterDict, BEditor.PanelProtoType, BEditor.CurrentPanelName)
      blkEditorUpdate.AddCtrlToCBF(MainForm.Instance.CurrentDesignAndPreviewPage.GetInsideitemTemplateOfCurrentLayout(e.SectionName), GalvaVik.Designer.RowSectionType.InsideItemsTemplate)
      Dim utpHtml As New UpdateForDrop
      utpHtml.Html = customGenObject.GetGenTagPrototype
      Return utpHtml
    End If
    ' Tags of any other type, including subclasses of the three handled types, produce no update.
    Return Nothing
  End Function
End Class
