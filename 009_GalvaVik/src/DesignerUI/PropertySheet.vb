' Fills a designer property sheet and drives it. SetPropertyGridListItem rebuilds the list of
' selectable items from the page object tree, then adds a page or master page entry built by
' parsing a one-tag markup string. RefreshPropertyGrid turns one parser tag into an object for the
' property grid. When no object can be built, it may hide the grid and show a Configure button
' whose click opens a block editor dialog. The component definition saved by
' SetPropertyGridListItem is what ConfigureButtonToAdd checks, so until a list has been populated,
' tags without an object fall back to a MiscControl.
Imports System.ComponentModel
Imports System.Reflection
Imports href.Utils
Imports href.Controls.PropGridEx
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports Microsoft.Win32
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Controls
Imports GalvaVik.Designer.CommonUtils
Imports BindingWizard

Namespace DesignerUI
    '-----------------------------------------------------------------------------
    Partial Class PropertySheet

        ''' <summary>
        ''' Component definition from the last successful list population. ConfigureButtonToAdd
        ''' offers no button while this is Nothing.
        ''' </summary>
        Private _compDef As ComponentDefinition
        ''' <summary>
        ''' Configure button currently placed on the sheet, kept so the next RefreshPropertyGrid can
        ''' remove it before building a new view.
        ''' </summary>
        Private _ConfigureBtnToAdd As System.Windows.Forms.Button


        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub


        ''' <summary>
        ''' Walks the tree depth first and collects parser tags. A node without a tag contributes
        ''' only its descendants. A tagged node with a non-empty name is added after its
        ''' descendants, but its children are visited only when it is not a data layout. Example: an
        ''' untagged root with tagged child A and grandchild B gives [B, A].
        ''' </summary>
        Public Shared Function GetNodesOnLayout(ByVal startNode As TreeNode) As ArrayList
            Dim nodes As New ArrayList()

            ' Base case of the recursion: a null node contributes an empty list.
            If startNode Is Nothing Then Return nodes

            Dim parserTag As Parser.Tag = DesignAndPreviewPage.GetParserTagFromNode(startNode)


            'We do not get "asp:" nodes. These nodes do not exist on the
            'blockEditor anyway. We will get the parserTag to check for the "gen:" tags
            'which possessed a tree of their own.
            Dim dataLayout As DataLayout = DesignAndPreviewPage.GetDataLayoutFromNode(startNode)

            If parserTag Is Nothing Then
                If Not startNode.Nodes Is Nothing Then
                    For Each childNode As TreeNode In startNode.Nodes
                        nodes.AddRange(GetNodesOnLayout(childNode))
                    Next
                End If
            Else
                ' A tag with an empty name is dropped together with its whole subtree.
                If parserTag.Name <> "" Then
                    ' A data layout node has its own tag collected, but nothing beneath it is
                    ' visited.
                    If dataLayout Is Nothing AndAlso Not startNode.Nodes Is Nothing Then
                        ' Yes, it is not a data layout, look at child nodes
                        For Each childNode As TreeNode In startNode.Nodes
                            nodes.AddRange(GetNodesOnLayout(childNode))
                        Next
                    End If
                    ' Don't expect to see html_cntr:p or maybe gen:html can be <p> text </p>
                    ' For now, assume we want to be able to select anything that is an object.
                    nodes.Add(parserTag)
                End If
            End If

            Return nodes
        End Function


        '-----------------------------------------------------------------------------
        Friend Sub SetPropertyGridListItem(ByVal compDef As ComponentDefinition, _
                                           ByVal controlNameToSelect As String)
            ' Rebuilds the list in four steps: tags under the selected tree node, then uncollected
            ' GEN: tags when the root is selected, then the page entry, then sorting and
            ' selecting. A null compDef returns before anything is cleared, so the old list and
            ' _compDef stay as they were.
            If compDef Is Nothing Then Return

            _compDef = compDef

            Dim controlAssemblyName As String = "GalvaVik.DesignerUI.Controls"
            Dim newPropGridLink As String = ""
            Dim newHideAttrib As Object = Nothing
            Dim PropGridItemsToPopulate As ArrayList

            ' The list is cleared before the tree checks, so a missing tree or selection leaves an
            ' empty list, and Enabled is not set.
            ClearControls()

            '-----------------------------------------------------------
            ' Get Page controls.
            '-----------------------------------------------------------
            If Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree Is Nothing Then
                Return
            End If

            Dim selectedNode As TreeNode

            selectedNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode

            If selectedNode Is Nothing Then Return
            PropGridItemsToPopulate = PropertySheet.GetPropertyGridItemTags _
                                    (selectedNode)

            If PropGridItemsToPopulate Is Nothing Then Return

            ' Tags below the selected node go in with True, while the extra layout tags and the
            ' page entry below use False.
            For Each tag As Parser.Tag In PropGridItemsToPopulate
                AddControl(tag, True)
            Next

            '----------------------------------------------------------
            ' We want to add all the image fields not yet added via the
            ' field bindings.
            ' We don't want to add image fields that correspond to those that
            ' are already assigned on the page.
            '----------------------------------------------------------
            Dim selectedNodeTag As Parser.Tag = DesignAndPreviewPage.GetParserTagFromNode(selectedNode)
            ' Only the root Page node has neither a parser tag nor a parent, so the page-wide pass
            ' runs only when the root is selected.
            If selectedNodeTag Is Nothing AndAlso selectedNode.Parent Is Nothing Then
                ' Only set properties of the page if the root node (Page node)
                ' is selected.
                Dim ItemsAlreadyAssigned As ArrayList = PropGridItemsToPopulate
                Dim rootNodeWithPrologEpilog As TreeNode = _
                    Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetRootNodeWithPrologEpilog()
                PropGridItemsToPopulate = PropertySheet.GetNodesOnLayout(rootNodeWithPrologEpilog)

                For Each Tag As Parser.Tag In PropGridItemsToPopulate
                    Dim nameFound As Boolean = False

                    ' Matching is by Identifier. Each layout tag is checked only against the first
                    ' list, so it is skipped if its identifier was already added above.
                    For Each itemTag As Parser.Tag In ItemsAlreadyAssigned
                        If itemTag.Identifier = Tag.Identifier Then
                            nameFound = True
                            Exit For
                        End If
                    Next

                    If nameFound = False Then
                        ' The prefix check ignores case under the current culture. Tags such as
                        ' asp: ones are not added here.
                        If Tag.Name.StartsWith("GEN:", System.StringComparison.CurrentCultureIgnoreCase) Then
                            AddControl(Tag, False)
                        End If
                    End If
                Next
            End If


            '-----------------------------------------------------------
            ' Next get Page properties.
            '-----------------------------------------------------------
            Dim pageStringToParseTo As String = ""
            ' A case-insensitive match of the Type attribute against "Master" chooses the master
            ' page markup. RefreshPropertyGrid later maps the two tag names to MasterPage or Page
            ' objects.
            If BaseClasses.Utils.StringUtils.InvariantEquals(compDef.GetSelfAttribute("Type", Nothing), "Master", True) Then
                pageStringToParseTo = "<GEN:MASTERPAGE NAME='PAGE'/>"
            Else
                pageStringToParseTo = "<GEN:PAGE NAME='PAGE'/>"
            End If

            Dim aspxParser As New Parser.ASPXParser()
            aspxParser.Parse(pageStringToParseTo)
            ' The markup holds a single tag, so index 0 is the page tag to list.
            Dim pageNode As Parser.Tag = CType(aspxParser.GenAndAspInAllDomLevel(0), Parser.Tag)
            AddControl(pageNode, False)
            ' Sorting runs before the selection is applied, so the selection refers to the final
            ' order.
            SortListItems()

            ' Select the one we were asked to select, either page properties
            ' or current control selected in the tree.
            SelectedControlName = controlNameToSelect

            Me.Enabled = True

        End Sub

        ''' <summary>
        ''' Collects the tags of all descendants of startNode, but not of startNode itself. A
        ''' child's descendants come before the child, and the subtrees of data layout nodes are
        ''' skipped although their own tags are kept. Example: children C1 (with tagged D1, D2) and
        ''' layout L give [D1, D2, C1, L].
        ''' </summary>
        Friend Shared Function GetPropertyGridItemTags(ByVal startNode As TreeNode) As ArrayList
            Dim pageSelection As TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.pageObjectTree.SelectedNode

            Dim nodes As New ArrayList

            ' A null start returns a fresh empty list.
            If startNode Is Nothing Then
                Return New ArrayList()
            End If

            If Not startNode.Nodes Is Nothing Then
                For Each childNode As TreeNode In startNode.Nodes
                    ' We don't expect dataLayout to in the reference tree any more.
                    If DesignAndPreviewPage.GetDataLayoutFromNode(childNode) Is Nothing Then
                        nodes.AddRange(PropertySheet.GetPropertyGridItemTags(childNode))
                    End If

                    Dim parserTag As Parser.Tag = DesignAndPreviewPage.GetParserTagFromNode(childNode)

                    If Not parserTag Is Nothing Then
                        nodes.Add(parserTag)
                    End If
                Next
            End If

            Return nodes
        End Function


        '-----------------------------------------------------------------------------
        Friend Sub RefreshPropertyGrid(ByVal tag As Parser.Tag, _
                                       ByVal compDef As ComponentDefinition)
            ' Builds the object shown for the tag. Page tags become Page or MasterPage objects
            ' over compDef; any other tag is tried with PropertyGridUtils, and asp: tags also fall
            ' back to framework types. If all of these fail, a Configure button or a MiscControl
            ' placeholder is shown. A null tag leaves SelectedObject as Nothing.
            Try
                Me.SuspendLayout()

                ' Removing the old button first keeps at most one Configure button on the sheet.
                If _ConfigureBtnToAdd IsNot Nothing Then
                    Me.Controls.Remove(_ConfigureBtnToAdd)
                End If

                Dim controlAssemblyName As String = "GalvaVik.DesignerUI.Controls"
                Dim objType As String = ""

                Dim obj As Object = Nothing

                ' Set Default Category Command Foreground Color
                Me.propertyGridEx1.CategoryForeColor = Color.FromArgb(48, 115, 165)

                If Not tag Is Nothing Then
                    ' The grid a Configure button hid is shown again, for the page too.
                    Me.propertyGridEx1.Visible = True
                    If tag.Name = "GEN:PAGE" Then
                        obj = New Page(compDef)

                        ' PopupCssClass is copied only when compDef declares it, so the Page
                        ' object's own value stays otherwise.
                        If compDef.IsSelfAttributeExisting("PopupCssClass") Then
                            PropertyGridUtils.SetProperty(obj, "PopupCssClass", compDef.GetSelfAttribute("PopupCssClass", Nothing))
                        End If
                    ElseIf tag.Name = "GEN:MASTERPAGE" Then
                        obj = New MasterPage(compDef)
                    Else
                        obj = PropertyGridUtils.CreateObject(tag, compDef)


                        ' If gen item does not have designer, it could be an asp control.
                        ' see if it properly maps to an asp control.
                        If tag.Name.StartsWith("asp:", StringComparison.InvariantCultureIgnoreCase) Then
                            If obj Is Nothing Then
                                obj = CommonUtils.CreateObject( _
                                         System.Reflection.Assembly.GetAssembly(GetType(System.Web.UI.WebControls.TextBox)), _
                                         "System.Web.UI.WebControls", _
                                         tag.Name.Substring(4), _
                                         Nothing)
                            End If

                            If obj Is Nothing Then
                                obj = CommonUtils.CreateObject( _
                                         System.Reflection.Assembly.GetAssembly(GetType(AjaxControlToolkit.TabContainer)), _
                                         "AjaxControlToolkit", _
                                         tag.Name.Substring(4), _
                                         Nothing)
                            End If

                            ' Each attribute key is applied as a property of the same name, so the
                            ' object reflects the markup values.
                            If Not tag.Attributes Is Nothing Then
                                For Each attr As Parser.Attribute In tag.Attributes
                                    PropertyGridUtils.SetProperty(obj, attr.Key, attr.Value)
                                Next
                            End If
                        End If

                        If obj Is Nothing Then
                            ' Could not instantiate an Object: just show the attributes.

                            ' Show Configure Button for these Tags
                            Dim btn As System.Windows.Forms.Button = ConfigureButtonToAdd(tag)
                            If btn Is Nothing Then
                                Me.propertyGridEx1.Visible = True
                                obj = New MiscControl()
                            Else
                                Me.propertyGridEx1.Visible = False
                                _ConfigureBtnToAdd = btn
                                Me.Controls.Add(btn)
                            End If

                        Else
                            Dim ClassPropertiesToHide As New List(Of String)
                            ' Any public property whose type implements ICollection or IList is
                            ' hidden, so an ArrayList property is hidden while a String property
                            ' is not. HiddenProperties is set only in this branch.
                            Dim properties As PropertyInfo() = obj.GetType().GetProperties()
                            For Each pi As PropertyInfo In properties
                                Dim propertyDesc As System.ComponentModel.PropertyDescriptor = _
                                    System.ComponentModel.TypeDescriptor.GetProperties(obj.GetType())(pi.Name)
                                ' hide if IList or ICollection
                                If (pi.PropertyType.GetInterface("System.Collections.ICollection") IsNot Nothing) OrElse _
                                    (pi.PropertyType.GetInterface("System.Collections.IList") IsNot Nothing) Then
                                    ClassPropertiesToHide.Add(pi.Name)
                                End If
                            Next

                            propertyGridEx1.HiddenProperties = ClassPropertiesToHide.ToArray()
                            Me.propertyGridEx1.Visible = True
                        End If

                        ' ID is set from the tag's Identifier for every non-page tag, after the
                        ' object has been chosen.
                        PropertyGridUtils.SetProperty(obj, "ID", tag.Identifier)
                    End If
                End If

                Me.SelectedObject = obj

                ' The sheet's Tag records which parser tag is being shown.
                Me.Tag = tag

                Me.propertyGridEx1.Refresh()

            Catch ex As System.Exception
                Throw ex
            Finally
                ' This runs on success and on error, so the sheet is re-enabled and every
                ' SuspendLayout gets its matching ResumeLayout.
                Me.Enabled = True
                Me.ResumeLayout()
            End Try
        End Sub

        ''' <summary>
        ''' Returns a Configure button that opens the block editor dialog on a tab chosen by the tag
        ''' name. It returns Nothing when _compDef is unset or the name has no dialog, which makes
        ''' RefreshPropertyGrid show a MiscControl instead.
        ''' </summary>
        Private Function ConfigureButtonToAdd(ByVal tag As Parser.Tag) As System.Windows.Forms.Button
            If _compDef Is Nothing Then Return Nothing

            Const ButtonText As String = "Configure..."

            Dim selectedNodeText As String = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName

            Dim configureBtn As New System.Windows.Forms.Button()

            ' Using btn property is specific. We do not want to pick up the default button properties for the 
            ' configure button.
            configureBtn = New System.Windows.Forms.Button()
            ' The button gets a fixed position and size because it is placed directly on the sheet
            ' where the hidden grid was.
            configureBtn.Location = New System.Drawing.Point(27, 46)
            configureBtn.Size = New System.Drawing.Size(75, 23)
            configureBtn.Text = ButtonText

            Dim oldBasePanel As String = tag.Identifier
            Dim currentBlockEditor As BlockEditor = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
            ' The handlers read the identifier back from the button's Tag and pass it to
            ' ShowPagePropertyDialog.
            configureBtn.Tag = oldBasePanel

            ' Upper-casing makes the match case-insensitive, so "gen:Label" selects
            ' ShowDisplayDialog.
            Select Case tag.Name.ToUpper()
                Case "GEN:FIELDVALUE"
                    AddHandler configureBtn.Click, AddressOf ShowSmallControlTypeDialog

                Case "GEN:FIELDLABEL", "GEN:FIELDFILTER"
                    AddHandler configureBtn.Click, AddressOf ShowSmallDisplayDialog

                Case "GEN:LABEL", "GEN:TABLESTATISTIC", "GEN:HYPERLINK", _
                        "GEN:TEXT", "GEN:LITERAL", "GEN:TEXTBOX", "GEN:HTML", "GEN:MENU", _
                        "GEN:HEADER", "GEN:FOOTER", "GEN:USE", "GEN:PAGINATION", _
                        "GEN:DATEPAGINATION"
                    AddHandler configureBtn.Click, AddressOf ShowDisplayDialog

                Case "GEN:FIELDSTATISTIC", "GEN:SEARCHFILTER", "GEN:BUTTON", "GEN:IMAGEBUTTON", _
                        "GEN:PUSHBUTTON", "GEN:LINKBUTTON"
                    AddHandler configureBtn.Click, AddressOf ShowBindingDialog

                Case "GEN:UPDATEPANEL", "GEN:TABPANEL", "GEN:TABCONTAINER", _
                    "GEN:SELECTION"
                    AddHandler configureBtn.Click, AddressOf ShowPropertiesDialog

                Case Else
                    Return Nothing
            End Select

            ' The button is disabled when a panel is current but compDef has no compositor of that
            ' name. An empty panel name leaves it enabled.
            If selectedNodeText <> "" AndAlso _
                   Not _compDef.IsCompositorExisting(selectedNodeText) Then
                configureBtn.Enabled = False
            End If

            Return configureBtn

        End Function


        '-----------------------------------------------------------------------------
        Private Sub ShowSmallControlTypeDialog(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Opens the dialog on the ControlType tab in SuperBasic mode, with 300 as the last
            ' argument.
            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.ShowPagePropertyDialog( _
                CType(sender, System.Windows.Forms.Button).Tag.ToString, BindingWizard.StartingTab.ControlType, False, _
                BindingWizard.BindingMode.SuperBasic, 300)
        End Sub

        '-----------------------------------------------------------------------------
        Private Sub ShowSmallDisplayDialog(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Opens the dialog on the Styles tab with 300, using the same arguments as
            ' ShowDisplayDialog.
            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.ShowPagePropertyDialog( _
                CType(sender, System.Windows.Forms.Button).Tag.ToString, BindingWizard.StartingTab.Styles, False, _
                BindingWizard.BindingMode.SuperBasic, 300)
        End Sub

        '-----------------------------------------------------------------------------
        Private Sub ShowDisplayDialog(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Opens the dialog on the Styles tab with 300, for the display-type tags.
            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.ShowPagePropertyDialog( _
                CType(sender, System.Windows.Forms.Button).Tag.ToString, BindingWizard.StartingTab.Styles, False, _
                BindingWizard.BindingMode.SuperBasic, 300)
        End Sub

        '-----------------------------------------------------------------------------
        Private Sub ShowBindingDialog(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Opens the dialog on the Bindings tab, with 650 as the last argument instead of 300.
            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.ShowPagePropertyDialog( _
                CType(sender, System.Windows.Forms.Button).Tag.ToString, BindingWizard.StartingTab.Bindings, False, _
                BindingWizard.BindingMode.SuperBasic, 650)
        End Sub

        '-----------------------------------------------------------------------------
        Private Sub ShowPropertiesDialog(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Opens the dialog on the Properties tab with 650, for panel, tab and selection tags.
            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.ShowPagePropertyDialog( _
                CType(sender, System.Windows.Forms.Button).Tag.ToString, BindingWizard.StartingTab.Properties, False, _
                BindingWizard.BindingMode.SuperBasic, 650)
        End Sub

    End Class
End Namespace
