' Lets the user pick one code customization from a tree built out of the customizations folder,
' and previews its description and code before the wizard moves on. On load it creates the browser
' and editor panes and fills the tree. Each subfolder becomes a category node and each .xml file
' in it becomes a leaf whose Tag holds the parsed customization. The tree is filtered to the
' invoking control unless Show All was pressed. Selecting a leaf stores the customization on the
' shared dialog instance, sets the target class path and turns the Next and Finish buttons on or
' off. Validation then decides whether the chosen customization can go ahead without a page.
Imports System
Imports System.ComponentModel
Imports TSWizards
Imports System.Windows.Forms
Imports System.IO
Imports GalvaVik.Designer
Imports System.Web
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
Friend Class CustomizationSelectionStep
    Inherits CustomizationWizardBaseStep

    Friend Const DIALOGTEXT_PREFIX As String = "Code Customization Wizard"

#Region " Class Level Variables "
    ''' <summary>
    ''' Created in OnLoad rather than by the designer, and docked to fill the description tab. Both
    ''' the description preview and the Print button use it.
    ''' </summary>
    Private WithEvents _webBrowser As AxSHDocVw.AxWebBrowser
    ''' <summary>
    ''' Holds the path of the generated description page when a customization has no .html file of
    ''' its own. The same file is overwritten on every such selection.
    ''' </summary>
    Private _descriptionFilePath As String
#End Region

#Region " Properties "
    Friend Property DescriptionFilePath() As String
        Get
            Return _descriptionFilePath
        End Get
        Set(ByVal value As String)
            _descriptionFilePath = value
        End Set
    End Property
#End Region

#Region " Initialization "
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

#Region "Form Load and Paint"

    ''' <summary>
    ''' Order matters here. The editor must be wired up before PopulateCustomizationTree loads the
    ''' syntax file into it, and the browser must exist before selecting the first node navigates
    ''' it.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        SetUpWebBrowser()
        SetUpSyntaxBox()
        PopulateCustomizationTree(Nothing)
    End Sub

    Private Sub SetUpWebBrowser()
        ' A fixed size is given, but Dock = Fill then stretches the browser to the tab page.
        _webBrowser = New AxSHDocVw.AxWebBrowser()
        _webBrowser.Enabled = True
        _webBrowser.Size = New System.Drawing.Size(150, 150)
        _webBrowser.Dock = DockStyle.Fill
        Me.tabpageDescription.Controls.Add(_webBrowser)
    End Sub

    Private Sub SetUpSyntaxBox()
        ' The editor is handed to the base class before find is enabled on it.
        MyBase.CustBaseSyntaxEditor = custSelectionStepSyntaxEditor
        EnableSyntaxBoxFind()
    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Runs each time this step is shown, so the substitution step starts with its linked-table
    ''' check turned off.
    ''' </summary>
    Private Sub ResetSubstitutionStepProperties()
        Dim ccWizard As CustomizationWizard = CType(Me.Wizard, CustomizationWizard)
        With ccWizard._parameterSubsitutionStep
            .CheckIfTableIsLinked = False
        End With
    End Sub

    ''' <summary>
    ''' Sets the button state when the user returns to this step. Next needs a customization that is
    ''' not instructions-only. Finish needs every substitution to have a binding. For example, 3
    ''' substitutions with 2 bindings leaves Finish off, and 0 substitutions turns it on.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        Dim cc As Designer.CodeCustomization
        Dim CurrentWizard As CustomizationWizard = CType(Wizard, CustomizationWizard)
        ' Shared flag on the wizard type, set as soon as this step is shown.
        CustomizationWizard.SkipFirstStep = True

        ResetSubstitutionStepProperties()
        cc = CustomizationWizardDialog.Instance.Customization
        ' InstructionsOnly customizations carry no code to apply, so they take the same path as
        ' having no selection: Next, the next crumb and Finish are all disabled.
        If Not cc Is Nothing AndAlso cc.CustomizationType <> "InstructionsOnly" Then
            Me.Wizard.NextEnabled = True
            Dim sbWizard As CustomizationWizard = CustomizationWizardDialog.Instance.CurrentWizard
            If cc.Substitutions.Count > 0 Then
                ' A binding count greater than or equal to the substitution count is treated as
                ' complete. A Nothing binding collection counts as incomplete.
                If Not sbWizard._parameterSubsitutionStep.SubstitutionBindings Is Nothing AndAlso sbWizard._parameterSubsitutionStep.SubstitutionBindings.Count >= cc.Substitutions.Count Then
                    Wizard.FinishEnabled = True
                Else
                    Wizard.FinishEnabled = False
                End If
            Else
                Wizard.FinishEnabled = True
            End If
        Else
            Me.Wizard.NextEnabled = False
            Me.Wizard.EnableNextCrumbFlg = False
            EnableFinishStep(False)
        End If

        'set Back enable state true at the start of the wizard.
        Wizard.BackEnabled = True
    End Sub

#Region "CCW mobile changes"
    ''' <summary>
    ''' get the device size of the current page that we are launching the CCW for 
    ''' </summary>
    Private Function CurrentDeviceSize() As Designer.Cdf.Constants.DeviceSizeEnum
        ' Medium is the fallback whenever the main form, its tree or a selected node is missing.
        Dim deviceSize As Designer.Cdf.Constants.DeviceSizeEnum = Designer.Cdf.Constants.DeviceSizeEnum.Medium

        Dim mainFormInstance As MainForm = MainForm.Instance
        If Not IsNothing(mainFormInstance) AndAlso Not IsNothing(mainFormInstance.objTreeView) AndAlso Not IsNothing(mainFormInstance.objTreeView.CurrentSelectedNode) Then
            Dim designerTree As DesignerTreeNode = CType(mainFormInstance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            ' The selected node's Tag is turned into a string and used to look up its master
            ' page's device size.
            deviceSize = PageBuilder.PageUtils.GetMasterPageDeviceSize(designerTree.Tag.ToString(), True)
        End If

        Return deviceSize
    End Function

    ''' <summary>
    ''' check the design mode as whether it is mobile
    ''' </summary>
    Private Function IsMobileLayout() As Boolean
        ' Small is the only size treated as a mobile layout.
        Return (CurrentDeviceSize() = Designer.Cdf.Constants.DeviceSizeEnum.Small)
    End Function

    ''' <summary>
    ''' We need to mark the code customizations as compatible with Mobile or not.
    ''' </summary>
    Private Sub MarkForDeviceCompatibility(ByVal parentNodeText As String, ByRef node As TreeNode, ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
        ' Keys have the form ";category:item;" in lower case. Category nodes use an empty parent,
        ' which gives ";:category;". Static, so the string is built once and shared by every call.
        Static luDisableOnMobile As String = _
            ";actions after add, edit, save:save table and add new row in one click;" + _
            ":attachments;attachments:download a file from the file system;attachments:upload a file to the file system;attachments:upload an attachment to a new record;" + _
            ":crystal reports integration;crystal reports integration:create report in microsoft visual studio;crystal reports integration:generate pdf report;crystal reports integration:use parameters with crystal reports;" + _
            ":data grid;data grid:change mouseover cursor from arrow to hand;data grid:conditionally format datagrid column text;data grid:populate gridview with your own database stored procedures;" + _
            ":export data;export data:customize exported file column headings;export data:customize exported file columns;" + _
            ":format data display;format data display:dynamically update sum on table without postback;" + _
            ":sort data;sort data:handle sort event;" + _
            "stored procedures customization:populate gridview with your own database stored procedures;"

        ' Holds only a separator, so no ";parent:name;" key (at least three characters long) can
        ' ever be found in it. In web layouts, nodes are grayed only by the layout mismatch rule.
        Static luDisableOnWeb As String = ";"

        Dim isEnabled As Boolean = True
        ' Worked example: parent "Data Grid" and node "Sort" give ";data grid:sort;". A category
        ' node "Attachments" with parent "" gives ";:attachments;", which matches the
        ' ":attachments;" entry in the mobile list.
        Dim fixedNodeText As String = parentNodeText + ":"
        If Not IsNothing(node) Then
            fixedNodeText = fixedNodeText + node.Text
        End If
        fixedNodeText = ";" + fixedNodeText.ToLowerInvariant + ";"

        ' A node is grayed when the requested device size and the current layout disagree (Small
        ' but not mobile, or not Small but mobile). It is also grayed when its key is listed for
        ' the layout in use.
        Select Case deviceSize
            Case Designer.Cdf.Constants.DeviceSizeEnum.Small
                If IsMobileLayout() Then
                    If luDisableOnMobile.IndexOf(fixedNodeText) >= 0 Then
                        isEnabled = False
                    End If
                Else
                    isEnabled = False
                End If
            Case Else
                If IsMobileLayout() Then
                    isEnabled = False
                Else
                    If luDisableOnWeb.IndexOf(fixedNodeText) >= 0 Then
                        isEnabled = False
                    End If
                End If
        End Select

        If Not isEnabled Then
            ' Graying only changes the text colour. The node is still added to the tree and can
            ' still be selected.
            node.ForeColor = System.Drawing.Color.Gray
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the whole tree. When selNodeText is given, the first leaf with that exact text is
    ''' selected again, which keeps the user's choice across a Show All rebuild. Otherwise the first
    ''' leaf of the first category is selected.
    ''' </summary>
    Private Sub PopulateCustomizationTree(ByVal selNodeText As String)
        Dim addControlProperties As Boolean
        Dim ccDir As New IO.DirectoryInfo(Designer.CommonUtils.GetCodeCustomizationsPath("", ""))
        Dim nodeselected As Object = False

        Dim deviceSize As Designer.Cdf.Constants.DeviceSizeEnum = CurrentDeviceSize()

        ' Cleared first, so repeated calls (from OnLoad and Show All) never duplicate nodes.
        tvCustomizationTree.Nodes.Clear()
        Dim syntaxFolder As String = SharedUtils.GetCombinedPath("LanguageSyntax", "", "")
        ' The syntax definition follows the application's code language, so the preview is
        ' highlighted as C# or VB.
        SyntaxEditorUtils.LoadSyntaxFile(custSelectionStepSyntaxEditor, Designer.AppInfoSettings.Current.GetCodeLanguageFromString, syntaxFolder, Designer.CommonUtils.GetCodeCustomizationsPath("", ""), ccDir)
        'List of control properties. Used for creating a tree of 'Compatible classfiles' so that the user has easy access to compatible classes.
        _controlList = Me.GetControlProperties()

        ' Filtering applies only when the invoking control produced compositor properties and Show
        ' All has not been pressed. With an empty list every customization is shown.
        If _controlList.Count > 0 And Me._showAllFlag = False Then
            addControlProperties = True
        Else
            addControlProperties = False
        End If

        ' Must run before the nodes are built, since the node image indexes come from the fields
        ' this sets.
        CreateImageList()
        If Not ccDir.Exists Then
            ' Enum.GetName yields the language name, for example "No CSharp customizations are
            ' currently available."
            tvCustomizationTree.Nodes.Add("No " & System.Enum.GetName(GetType(System.Management.CodeLanguage), Designer.AppInfoSettings.Current.GetCodeLanguageFromString) & " customizations are currently available.")
            custSelectionStepSyntaxEditor.Document.Text = ""
            custSelectionStepSyntaxEditor.Visible = False
            CustomizationWizardDialog.Instance.CurrentWizard.NextEnabled = False
            Exit Sub
        End If

        Dim treeParentDirs() As System.IO.DirectoryInfo = ccDir.GetDirectories
        Dim cfileinfo As System.IO.FileInfo
        Dim treeFiles() As System.IO.FileInfo
        For Each treeParentDir As DirectoryInfo In treeParentDirs
            ' Set once any category folder exists, even if every file in it is filtered out. The
            ' empty-tree message uses it to tell "filtered out" apart from "none at all". It is
            ' never reset to False.
            _customizationsExist = True
            Dim treeDirNode As New TreeNode(treeParentDir.Name)
            Me.MarkForDeviceCompatibility("", treeDirNode, deviceSize)
            treeDirNode.ImageIndex = _folderImageIndex
            treeFiles = treeParentDir.GetFiles
            ' A category node is added to the tree only when its first leaf is accepted, so
            ' categories with no matching customizations don't appear.
            Dim nodesAdded As Boolean = False
            For Each cfileinfo In treeFiles
                ' Only .xml files are customizations, matched case-insensitively. Files of any
                ' other type in the folder, such as the .html descriptions, are skipped.
                If BaseClasses.Utils.StringUtils.InvariantLCase(cfileinfo.Extension) = BaseClasses.Utils.StringUtils.InvariantLCase(".xml") Then
                    Try
                        ' Strips the extension for the node text, e.g. "Sort Grid.xml" becomes
                        ' "Sort Grid".
                        Dim custNodeText As String = cfileinfo.Name.Substring(0, cfileinfo.Name.IndexOf(cfileinfo.Extension))
                        Dim custNode As New TreeNode(custNodeText)
                        Me.MarkForDeviceCompatibility(treeDirNode.Text, custNode, deviceSize)
                        ' Parsing happens here. If it throws, the catch below drops just this file
                        ' and the loop goes on to the next.
                        Dim cc As New Designer.CodeCustomization(cfileinfo)
                        custNode.Tag = cc
                        ' The selected image is set to the same index, so the icon doesn't change
                        ' when the node is selected.
                        custNode.ImageIndex = InferImageIndex(cc)
                        custNode.SelectedImageIndex = custNode.ImageIndex

                        If addControlProperties Then
                            ' When filtering, a customization is kept only if its AppliesTo covers
                            ' every entry from GetControlProperties.
                            If CheckIfAddToTree(cc) Then
                                If nodesAdded = False Then
                                    Me.tvCustomizationTree.Nodes.Add(treeDirNode)
                                    nodesAdded = True
                                End If
                                treeDirNode.Nodes.Add(custNode)
                                If selNodeText <> "" AndAlso custNode.Text = selNodeText Then
                                    tvCustomizationTree.SelectedNode = custNode
                                    nodeselected = True
                                End If
                            End If
                        Else
                            If nodesAdded = False Then
                                Me.tvCustomizationTree.Nodes.Add(treeDirNode)
                                nodesAdded = True
                            End If
                            treeDirNode.Nodes.Add(custNode)
                            If selNodeText <> "" AndAlso custNode.Text = selNodeText Then
                                tvCustomizationTree.SelectedNode = custNode
                                nodeselected = True
                            End If
                        End If
                    Catch ex As Exception
                        Dim msg As String = ex.Message
                    End Try
                End If
            Next
        Next

        ' _showAllTree starts as True, so the first population shows the tree expanded. Toggle
        ' flips it for later rebuilds.
        If _showAllTree = True Then
            tvCustomizationTree.ExpandAll()
        Else
            tvCustomizationTree.CollapseAll()
        End If

        Dim hasNodes As Boolean
        ' Only the first root node is checked. A message node added for an empty tree has no
        ' children, so it counts as no customizations.
        If tvCustomizationTree.Nodes.Count > 0 AndAlso tvCustomizationTree.Nodes(0) IsNot Nothing AndAlso tvCustomizationTree.Nodes(0).GetNodeCount(True) > 0 Then
            hasNodes = True
        Else
            hasNodes = False
        End If
        If hasNodes And Not nodeselected Then
            ' Assigning SelectedNode raises AfterSelect, which fills the previews and sets the
            ' wizard buttons for that leaf.
            tvCustomizationTree.SelectedNode = tvCustomizationTree.Nodes(0).Nodes(0)
            custSelectionStepSyntaxEditor.Visible = True
            CustomizationWizardDialog.Instance.CurrentWizard.NextEnabled = True
        ElseIf Not hasNodes Then
            ' Skipped when nodes exist but the first has no children, so no second message node is
            ' added.
            If tvCustomizationTree.Nodes.Count = 0 Then
                'there are customizations but not for the specific control type
                If _customizationsExist = True Then
                    tvCustomizationTree.Nodes.Add("There are no customizations for " & CustomizationWizardDialog.Instance.ControlName & ". Please click the show all button to see all customizations")
                Else
                    tvCustomizationTree.Nodes.Add("No " & System.Enum.GetName(GetType(System.Management.CodeLanguage), Designer.AppInfoSettings.Current.GetCodeLanguageFromString) & " customizations are currently available.")
                End If
            End If
            ' With nothing selectable, the code preview is hidden and the wizard cannot move
            ' forward.
            custSelectionStepSyntaxEditor.Document.Text = ""
            custSelectionStepSyntaxEditor.Visible = False
            CustomizationWizardDialog.Instance.CurrentWizard.NextEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if AppliesTo contains every control property, upper-cased, or if there are
    ''' none. For example, the list {"FieldValue", "TextBox"} needs both "FIELDVALUE" and "TEXTBOX".
    ''' </summary>
    Private Function CheckIfAddToTree(ByVal cc As Designer.CodeCustomization) As Boolean
        If _controlList.Count > 0 Then
            For cptr As Integer = 0 To _controlList.Count - 1
                If Not cc.AppliesTo.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(_controlList(cptr))) Then Return False
            Next
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds the filter keys for the invoking control from its compositor in the component
    ''' definition. The list is empty when there is no definition or no compositor for that control
    ''' name.
    ''' </summary>
    Private Function GetControlProperties() As System.Collections.ArrayList
        Dim clist As New ArrayList
        If Not CustomizationWizardDialog.Instance.ComponentDefinition Is Nothing Then
            Dim hasCompositor As Boolean = _
            CustomizationWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(CustomizationWizardDialog.Instance.ControlName)

            If hasCompositor Then
                Dim compositorObj As Designer.Cdf.ComponentAttributeGroup = _
                CustomizationWizardDialog.Instance.ComponentDefinition.GetCompositor(CustomizationWizardDialog.Instance.ControlName, False)
                Dim compositorType As String = compositorObj.GetAttribute("Type", Nothing)
                ' FieldValue and FieldFilter compositors also add their FieldDisplayStyle, so a
                ' customization must match both the compositor kind and the display style. Any
                ' other compositor adds only its Type.
                Select Case BaseClasses.Utils.StringUtils.InvariantLCase(compositorType)
                    Case BaseClasses.Utils.StringUtils.InvariantLCase("FieldValue")
                        clist.Add("FieldValue")
                        clist.Add(compositorObj.GetAttribute("FieldDisplayStyle", Nothing))
                    Case BaseClasses.Utils.StringUtils.InvariantLCase("FieldFilter")
                        clist.Add("FieldFilter")
                        clist.Add(compositorObj.GetAttribute("FieldDisplayStyle", Nothing))
                    Case Else
                        clist.Add(compositorType)
                End Select
            End If
        End If
        Return clist
    End Function

    ''' <summary>
    ''' Maps the customization type to an icon index set by CreateImageList. All the C# constructor
    ''' variants share one icon, and any unknown type falls back to the page icon.
    ''' </summary>
    Private Function InferImageIndex(ByVal cc As Designer.CodeCustomization) As Integer
        Dim custType As String = cc.CustomizationType
        Select Case custType
            Case "Page"
                Return _pageImageIndex
            Case "RecordControl"
                Return _recordControlImageIndex
            Case "TableControl"
                Return _tableControlImageIndex
            Case "DataAccessClass"
                Return _dataAccessImageIndex
            Case "SQLAccessClass"
                Return _sqlAccessImageIndex
            Case "BasePage"
                Return _customBasePageImageIndex
            Case "SignIn"
                Return _signInControlImageIndex
            Case "InstructionsOnly"
                Return _informationOnlyImageIndex
            Case "CSharpPageConstructor"
                Return _cSharpConstructorImageIndex
            Case "CSharpTableControlConstructor"
                Return _cSharpConstructorImageIndex
            Case "CSharpRecordControlConstructor"
                Return _cSharpConstructorImageIndex
            Case "RecordClass"
                Return _recordClassImageIndex
            Case "CSharpRecordClassConstructor"
                Return _cSharpConstructorImageIndex
            Case Else
                Return _pageImageIndex
        End Select
    End Function

    ''' <summary>
    ''' Each index field must equal the position of its image in the order added. Inserting an image
    ''' anywhere but the end shifts every later index and would mislabel nodes.
    ''' </summary>
    Private Sub CreateImageList()
        _imageList = New System.Windows.Forms.ImageList
        If Designer.AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
            ' Index 0 is the folder icon, chosen by code language. AfterSelect uses this index to
            ' recognise category nodes.
            _imageList.Images.Add(MainForm.LoadImageResource("folder_cs.gif"))
        Else
            _imageList.Images.Add(MainForm.LoadImageResource("folder_vb.gif"))
        End If
        _folderImageIndex = 0
        _imageList.Images.Add(MainForm.LoadImageResource("aspx.gif"))
        _pageImageIndex = 1
        _imageList.Images.Add(MainForm.LoadImageResource("CCWtable.gif"))
        _tableControlImageIndex = 2
        _imageList.Images.Add(MainForm.LoadImageResource("CCWrow.gif"))
        _recordControlImageIndex = 3
        _imageList.Images.Add(MainForm.LoadImageResource("database.gif"))
        _dataAccessImageIndex = 4
        _imageList.Images.Add(MainForm.LoadImageResource("sql.gif"))
        _sqlAccessImageIndex = 5
        _imageList.Images.Add(MainForm.LoadImageResource("about.gif"))
        _informationOnlyImageIndex = 6
        _imageList.Images.Add(MainForm.LoadImageResource("CCWinvalid.gif"))
        _invalidCustomizationImageIndex = 7
        _imageList.Images.Add(MainForm.LoadImageResource("CCWbasepage.gif"))
        _customBasePageImageIndex = 8
        _imageList.Images.Add(MainForm.LoadImageResource("toolbar_security.gif"))
        _signInControlImageIndex = 9
        _imageList.Images.Add(MainForm.LoadImageResource("cs.gif"))
        _cSharpConstructorImageIndex = 10
        _imageList.Images.Add(MainForm.LoadImageResource("CCWRecordClass.gif"))
        _recordClassImageIndex = 11

        tvCustomizationTree.ImageList = _imageList
    End Sub
#End Region

#Region "Tree View Event Handlers"
    ''' <summary>
    ''' Handles every selection change, whether made by the user or by PopulateCustomizationTree. It
    ''' resets any substitution values, fills both preview panes, publishes the customization to the
    ''' dialog, and sets Next, Finish and the substitution step's availability.
    ''' </summary>
    Private Sub tvCustomizationTree_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvCustomizationTree.AfterSelect
        Dim cc As Designer.CodeCustomization
        If Not IsNothing(CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep) AndAlso Not IsNothing(CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.SubstitutionBindings) Then
            ' Bindings and list entries belong to the previously chosen customization, so they are
            ' cleared before the new one is shown.
            CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.SubstitutionBindings.Clear()
            If Not IsNothing(CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.lstSubstitutions) AndAlso Not IsNothing(CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.lstSubstitutions.Items) AndAlso Not IsNothing(CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.lstSubstitutions.Items.Count) AndAlso CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.lstSubstitutions.Items.Count > 0 Then
                CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.lstSubstitutions.Items.Clear()
            End If
        End If

        If tvCustomizationTree.SelectedNode.ImageIndex = _folderImageIndex Then
            _webBrowser.Visible = False
            custSelectionStepSyntaxEditor.Visible = False
            btnPrint.Visible = False
        End If
        ' Only leaves carry a CodeCustomization in Tag. Category and message nodes take the Else
        ' branch, which clears the dialog's customization and disables moving forward.
        If Not tvCustomizationTree.SelectedNode Is Nothing AndAlso Not tvCustomizationTree.SelectedNode.Tag Is Nothing Then
            _webBrowser.Visible = True
            custSelectionStepSyntaxEditor.Visible = True
            btnPrint.Visible = True
            cc = CType(tvCustomizationTree.SelectedNode.Tag, Designer.CodeCustomization)

            ' The source file path is set here, before the Next and Finish state below, so it is
            ' in place once the user can move on.
            ShowDescriptionTextInBrowser(cc)
            SetSourceFilePathInDialog(cc)

            If cc.Customizations.Count > 0 Then
                ' Customizations with code fragments show the combined code in the editor,
                ' scrolled to the top.
                custSelectionStepSyntaxEditor.Document.Text = CustomizationWizardDialog.CollectCodeFragments(cc, False)
                custSelectionStepSyntaxEditor.Visible = True
                custSelectionStepSyntaxEditor.SelectedView.GoToLine(0)
                If Not _noCodeLabel Is Nothing Then
                    _noCodeLabel.Visible = False
                End If
            Else
                custSelectionStepSyntaxEditor.Document.Text = ""
                custSelectionStepSyntaxEditor.Visible = False
                ' The "no code" label is created once, on the first description-only
                ' customization, and afterwards only shown or hidden.
                If _noCodeLabel Is Nothing Then
                    _noCodeLabel = New System.Windows.Forms.Label
                    _noCodeLabel.Size = New System.Drawing.Size(500, 200)
                    _noCodeLabel.Text = "(This customization contains a description of how to " & vbCrLf & "effect the desired behavior, but no actual code.)"
                    _noCodeLabel.Location = New System.Drawing.Point(40, 40)
                    Me.tabpagePreview.Controls.Add(_noCodeLabel)
                End If
                _noCodeLabel.Visible = True
            End If

            CustomizationWizardDialog.Instance.Customization = cc
            If cc.Substitutions.Count < 1 Then
                ' With no substitutions, instructions-only customizations can't continue at all.
                ' Others can use Next or Finish straight away.
                If cc.CustomizationType = "InstructionsOnly" Then
                    Wizard.NextEnabled = False
                    Me.EnableSubsitutionStep(False)
                    EnableFinishStep(False)
                Else
                    Wizard.NextEnabled = True
                    Me.EnableSubsitutionStep(True)
                    EnableFinishStep(True)
                End If
            Else
                Wizard.NextEnabled = True
                If cc.Substitutions.Count > 0 Then
                    ' Finish stays off until there is a binding for each substitution. The user
                    ' can still go Next to supply them.
                    If CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.SubstitutionBindings Is Nothing OrElse CustomizationWizardDialog.Instance.CurrentWizard._parameterSubsitutionStep.SubstitutionBindings.Count < cc.Substitutions.Count Then
                        EnableSubsitutionStep(True)
                        EnableFinishStep(False)
                    Else
                        Wizard.NextEnabled = True
                        EnableSubsitutionStep(True)
                        EnableFinishStep(True)
                    End If
                Else
                    Wizard.NextEnabled = True
                    EnableSubsitutionStep(True)
                    EnableFinishStep(True)
                End If
            End If

            Dim path As New System.IO.FileInfo(cc.FilePath)

            ' Titles the dialog with the file name minus its extension. For example, ...\Data
            ' Grid\Sort.xml gives "Code Customization Wizard: Sort".
            CustomizationWizardDialog.Instance.Text = "Code Customization Wizard: " & path.Name.Replace(path.Extension, "")
        Else
            custSelectionStepSyntaxEditor.Document.Text = ""
            custSelectionStepSyntaxEditor.Visible = False
            If Not _noCodeLabel Is Nothing Then
                _noCodeLabel.Visible = False
            End If
            CustomizationWizardDialog.Instance.Customization = Nothing
            Wizard.NextEnabled = False
            Me.EnableSubsitutionStep(False)
            EnableFinishStep(False)
        End If
    End Sub

    ''' <summary>
    ''' Shows a sibling .html file named after the customization when one exists, e.g. Sort.xml
    ''' becomes Sort.html. Otherwise it writes the customization's inline description to a temporary
    ''' page and shows that.
    ''' </summary>
    Private Sub ShowDescriptionTextInBrowser(ByVal cc As Designer.CodeCustomization)
        Dim descriptionFileName As String = cc.FilePath.Replace(".xml", ".html")
        If IO.File.Exists(descriptionFileName) Then
            _webBrowser.Navigate("file:///" + descriptionFileName.Replace("\", "/"))
        Else
            DescriptionFilePath = Designer.CommonUtils.GetCodeCustomizationsPath("", "") & "\tempDescription.html"
            Dim rRef As String
            rRef = "<link rel=""stylesheet"" rev=""stylesheet"" type=""text/css"" href=""customization.css"">"

            Dim filePath As IO.FileInfo
            filePath = New IO.FileInfo(cc.FilePath)
            'Create Relative file names 
            Dim relative As String
            ' The base href points into the customization's own folder, so relative links and
            ' customization.css resolve there and not next to the temporary file. The dummy file
            ' name makes the folder itself the base directory.
            relative = "file://" + HttpUtility.HtmlEncode(filePath.DirectoryName.Replace("\", "/")) + "/dummy.html"

            ' Overwrites the previous temporary description. The writer is closed before
            ' navigating, so the browser reads the finished file.
            Dim strm As New StreamWriter(Me.DescriptionFilePath)
            strm.Write("<base HREF=""" & relative & """>" & vbCrLf)
            strm.Write(rRef & vbCrLf)
            strm.Write(cc.Description)
            strm.Close()
            _webBrowser.Navigate("file:///" + Me.DescriptionFilePath.Replace("\", "/"))
        End If
    End Sub

    Private Function RequiredSafeClassFilesExist(ByVal cc As Designer.CodeCustomization) As Boolean
        For Each cf As Designer.CodeFragment In cc.Customizations
            Select Case cf.TypeParam
                Case "Page", "RecordControl", "TableControl"
                    RequiredSafeClassFilesExist = False
                    Exit Function
                Case Else
                    RequiredSafeClassFilesExist = False
                    Exit Function
            End Select
        Next
    End Function

#End Region

#Region "Enable Next Button"

    ''' <summary>
    ''' Stops the wizard leaving this step when nothing is selected. It also stops it when the
    ''' Application Explorer tree is visible and the customization needs a page that the invocation
    ''' context lacks.
    ''' </summary>
    Public Overrides Sub OnValidateStep(e As System.ComponentModel.CancelEventArgs)
        If CustomizationWizardDialog.Instance.Customization Is Nothing Then
            MessageBox.Show("There are no customizations for the selected item. Please click the show all button to see all customizations.", "Selected Item Has No Customization", MessageBoxButtons.OK)
            e.Cancel = True
        ElseIf MainForm.Instance.objTreeView.Visible AndAlso CheckIfCBFIsNeededAndMissing() Then
            'the currently selected page is needed but not existing
            MessageBox.Show("Code customizations that apply to Pages, Record Controls, or Table Controls must be applied in the context of a selected page. To apply this customization, please cancel out of the Code Customization Wizard and re-invoke it by right-clicking on a Page node in the Application Explorer tree or in the Design panel of an existing page.", "Selected Customization Requires A Selected Page", MessageBoxButtons.OK)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Returns False whenever the node the wizard was opened from has a code-behind file. Otherwise
    ''' only the five page-independent types are checked further, and every other type needs a page.
    ''' </summary>
    Private Function CheckIfCBFIsNeededAndMissing() As Boolean
        If Not String.IsNullOrEmpty(CustomizationWizardDialog.Instance.CurrentNodeAtInvocation.CBFFile) Then
            Return False
        End If

        Dim cs As Designer.CodeSubstitution
        Select Case CustomizationWizardDialog.Instance.Customization.CustomizationType
            Case _
             "DataAccessClass", _
             "SQLAccessClass", _
             "BasePage", _
             "RecordClass", _
             "InstructionsOnly"
            Case Else
                Return True
        End Select

        ' A page-independent customization still needs a page if any substitution refers to page
        ' content (buttons, controls, fields, filters, tables, control classes). Name-only and
        ' file-style substitutions are skipped. For example, {TableName, FieldName} returns False,
        ' but adding a Button returns True.
        For Each cs In CustomizationWizardDialog.Instance.Customization.Substitutions
            Select Case cs.TypeParam
                Case "Button"
                    Return True
                Case "ColumnType"
                    Continue For 'ColumnType is used for inserting go to link column.
                Case "Control"
                    Return True
                Case "TableControl"
                    Return True
                Case "RecordControl"
                    Return True
                Case "FieldLabel"
                    Return True
                Case "FieldName"
                    Continue For
                Case "FieldValue"
                    Return True
                Case "Filter"
                    Return True
                Case "DropDownList"
                    Return True
                Case "Table"
                    Return True
                Case "TableName"
                    Continue For
                Case "ListItem"
                    Continue For
                Case "CrystalReportsClass"
                    Continue For
                Case "RecordControlClass"
                    Return True
                Case "TableControlClass"
                    Return True
                Case "File"
                    Continue For
            End Select

        Next
        Return False
    End Function

#End Region

#Region "Set substitution variables"
    ''' <summary>
    ''' Chooses which source file the customization will be applied to. The extension follows the
    ''' code language, e.g. "SignIn.aspx.cs" or "BaseApplicationPage.vb".
    ''' </summary>
    Private Sub SetSourceFilePathInDialog(ByVal cc As Designer.CodeCustomization)
        Dim cExtension As String
        If Designer.AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
            cExtension = ".cs"
        Else
            cExtension = ".vb"
        End If
        Select Case cc.CustomizationType
            Case "Page", "RecordControl", "TableControl", "DataAccessClass", "SQLAccessClass", "CSharpPageConstructor", "CSharpTableControlConstructor", "CSharpRecordControlConstructor", "RecordClass", "CSharpRecordClassConstructor"
                ' Page-bound and class types go back to the path captured when the wizard opened,
                ' undoing any SignIn or BasePage path set by an earlier selection.
                CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizardDialog.Instance.OriginalSafeClassPath
            Case "InstructionsOnly"
                CustomizationWizardDialog.Instance.SafeClassPath = ""
            ' Types not listed here leave SafeClassPath as it was.
            Case "SignIn", "CSharpSignInPageClassConstructor"
                CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Pages", "SignIn.aspx" & cExtension)
            Case "BasePage"
                CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Pages", "BaseApplicationPage" & cExtension)
        End Select
    End Sub
#End Region

#Region "Print menu event handler"

    ''' <summary>
    ''' Turns filtering off and rebuilds the tree, passing the current node's text so the same
    ''' customization stays selected. The flag is never reset, so later rebuilds on this step also
    ''' show everything.
    ''' </summary>
    Private Sub showAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles showAll.Click
        _showAllFlag = True
        Dim selectedNode As TreeNode = tvCustomizationTree.SelectedNode
        If Not selectedNode Is Nothing Then
            PopulateCustomizationTree(selectedNode.Text)
        Else
            PopulateCustomizationTree(Nothing)
        End If
    End Sub

    Private Sub toggleTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toggleTree.Click
        Toggle()
    End Sub

    ''' <summary>
    ''' Flips the expand state and keeps the selection where the user can see it. Expanding moves
    ''' the selection to the first child of the selected node. Collapsing moves it to the selected
    ''' node's parent. Layout is suspended so the tree redraws once.
    ''' </summary>
    Private Sub Toggle()
        Me.SuspendLayout()
        _showAllTree = Not _showAllTree
        If _showAllTree = True Then
            Dim selectedNode As TreeNode = tvCustomizationTree.SelectedNode
            tvCustomizationTree.ExpandAll()
            Me.toggleTree.Text = "Collapse Tree"
            ' Moving to the first child raises AfterSelect, so the previews switch to that
            ' customization.
            If Not IsNothing(selectedNode) AndAlso Not IsNothing(selectedNode.FirstNode) Then tvCustomizationTree.SelectedNode = selectedNode.FirstNode
        Else
            Dim selectedNode As TreeNode = tvCustomizationTree.SelectedNode
            tvCustomizationTree.CollapseAll()
            Me.toggleTree.Text = "Expand Tree"
            If Not IsNothing(selectedNode) AndAlso Not IsNothing(selectedNode.Parent) Then
                'Hack: changing the selected node picks up the parent node in expanded state.
                ' This code does something weird to the widths but keeps the selected node at the current parent
                tvCustomizationTree.SelectedNode = Nothing
                ' Clearing the selection first makes the parent assignment register as a change.
                tvCustomizationTree.SelectedNode = selectedNode.Parent
            End If
        End If
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Prints the description page through the browser with the print dialog shown. Any failure,
    ''' including having no page loaded, ends in the "not available" message.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Try
            'Print Code Customization description
            _webBrowser.ExecWB(SHDocVw.OLECMDID.OLECMDID_PRINT, SHDocVw.OLECMDEXECOPT.OLECMDEXECOPT_PROMPTUSER)
        Catch
            WizardUtils.ShowInfo(MainForm.Instance, "Print", "Print is not available.")
        End Try

    End Sub
#End Region

#Region "Explicitly manipulate tabs for preview and description"

    Private Sub tabCutomizationInfo_SelectionChanged(sender As Crownwood.DotNetMagic.Controls.TabControl, oldPage As Crownwood.DotNetMagic.Controls.TabPage, newPage As Crownwood.DotNetMagic.Controls.TabPage) Handles tabCutomizationInfo.SelectionChanged
        ' Print is enabled only while the description tab is showing, compared by tab caption
        ' without regard to case.
        btnPrint.Enabled = (BaseClasses.Utils.StringUtils.InvariantLCase(Me.tabCutomizationInfo.SelectedTab.Text) = BaseClasses.Utils.StringUtils.InvariantLCase(Me.tabpageDescription.Text))
    End Sub


#End Region

#Region "Data Members"
    ''' <summary>
    ''' Built afresh by CreateImageList on each tree population and attached to the tree.
    ''' </summary>
    Private _imageList As System.Windows.Forms.ImageList
    Private _folderImageIndex As Integer
    Private _pageImageIndex As Integer
    Private _recordControlImageIndex As Integer
    Private _tableControlImageIndex As Integer
    Private _dataAccessImageIndex As Integer
    Private _sqlAccessImageIndex As Integer
    Private _informationOnlyImageIndex As Integer
    Private _customBasePageImageIndex As Integer
    Private _signInControlImageIndex As Integer
    Private _invalidCustomizationImageIndex As Integer
    Private _cSharpConstructorImageIndex As Integer
    Private _recordClassImageIndex As Integer
    ''' <summary>
    ''' Filter keys from GetControlProperties. It is refilled on every population and also read by
    ''' CheckIfAddToTree.
    ''' </summary>
    Private _controlList As System.Collections.ArrayList
    Private _customizationsExist As Boolean = False
    ''' <summary>
    ''' Set by Show All to turn off control-based filtering.
    ''' </summary>
    Private _showAllFlag As Boolean = False
    ''' <summary>
    ''' True means the tree is expanded after population. Toggle keeps this in step with the toggle
    ''' button's caption.
    ''' </summary>
    Private _showAllTree As Boolean = True
    ''' <summary>
    ''' Created lazily in AfterSelect and placed on the preview tab.
    ''' </summary>
    Private _noCodeLabel As System.Windows.Forms.Label
#End Region

End Class
End Namespace
