Imports System.IO
Imports ComponentFactory.Krypton.Navigator
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Framework.Rendering
Imports GalvaVik.Designer
Imports GalvaVik.Framework.Common
Imports System.Windows.Forms
Imports GalvaVik.Framework.Common.Dbutilities
Namespace DesignerUI
	''' <summary>
	''' This class shows a program tree view.  It gets the actual data 
	''' from the Model layer, but it does not modify it.
	''' </summary>
	Partial Friend Class DesignerTreeView
		Inherits KryptonNavigator

		Friend Const _presentationLayerNodeName As String = "Presentation Layer (Pages)"
		Friend Const _businessLayerNodeName As String = "Business Layer"
		Friend Const _dataAccessLayerNodeName As String = "Data Access Layer"
		Friend Const _controllersNodeName As String = "Controllers"
		Private Const UnreachableMessage As String = " - OFFLINE"

		Private _forceRefreshDatabasesTree As Boolean
		Private _forceRefreshPagesTree As Boolean
		Private _forceInitializeNewMenu As Boolean
		Private _selectChangedNode As Boolean
		Private _LANRODEXIsActive As Boolean
		Private _isNewASCXorMaster As Boolean
		Private _showNewASPXPages As Boolean

		''' <summary>
		''' The code tree and the database tree are both PrunableTreeView, so the check-state, prune
		''' and dirty calls can cast any node's owning tree to it.
		''' </summary>
		Private WithEvents codeTree As New PrunableTreeView
		Private WithEvents dbTree As New PrunableTreeView
		Private WithEvents _mainFormInstance As MainForm

		Private WithEvents codeTab As New KryptonPage
		Private WithEvents dbTab As New KryptonPage
		Private WithEvents docTab As New KryptonPage

		Private WithEvents CustomPalette As New ComponentFactory.Krypton.Toolkit.KryptonPalette

		Private Const menuTextSuffix As String = " Page"

		''' <summary>
		''' If we have been looking at pages then we are supposed to be in single sign on mode.
		''' Conversely, if we have been looking at the database then we want to be in integrated 
		''' security for LANRODEX logon. This method poitns to the right current tree view and tree node.
		''' </summary>
		Friend previousNonDocNodeWasDB As Boolean

		''' <summary>
		''' The documentation tree is not one of this navigator's own trees; it lives in the main
		''' form's tab control, so MainForm.Instance must be set before any doc-tab call.
		''' </summary>
		Private Function GetDocTree() As TreeView
			Dim formInstance As MainForm = MainForm.Instance
			Return formInstance.objMainTabControl.CTUserControl.TreeView1
		End Function

		Friend Property SelectedNode() As TreeNode
			Get
				Dim currentMainForm As MainForm = MainForm.Instance
				' Reading this property has a side effect: choosing the code or database tab
				' records which tree was last used, so the documentation tab can fall back to it
				' below.
				If Me.SelectedPage Is codeTab Then
					previousNonDocNodeWasDB = False
					Return CType(Me.codeTree.SelectedNode, TreeNode)
				ElseIf Me.SelectedPage Is dbTab Then
					previousNonDocNodeWasDB = True
					Return CType(Me.dbTree.SelectedNode, TreeNode)
				ElseIf Me.SelectedPage Is docTab Then
					If previousNonDocNodeWasDB Then
						Return CType(Me.dbTree.SelectedNode, TreeNode)
					Else
						Return CType(Me.codeTree.SelectedNode, TreeNode)
					End If
				Else
					' No tab is selected, so there is no tree to ask.
					Return Nothing
				End If
			End Get
			Set(ByVal Value As TreeNode)
				' Setting Nothing clears the selection in both trees but leaves the current tab as
				' it is.
				If Value Is Nothing Then
					Me.codeTree.SelectedNode = Nothing
					Me.dbTree.SelectedNode = Nothing
					Return
				End If

				Dim displaysPages As Boolean = False
				If Value.TreeView Is Me.codeTree Then
					Me.SelectedPage = codeTab
					previousNonDocNodeWasDB = False
					displaysPages = True
				ElseIf Value.TreeView Is Me.dbTree Then
					' Moving to the database tab also switches the view buttons and menu items
					' from live preview or design mode to tables and fields, so the toolbar
					' matches the tree being shown.
					Me.ShowDatabaseTab()
					Dim formInstance As MainForm = MainForm.Instance
					'Checks the build tool button and menu item when the selected page is not selected
					formInstance.tbbLivePreview.Checked = False
					formInstance.miView_LivePreview.Checked = False
					formInstance.tbbDesignMode.Checked = False
					formInstance.miView_DesignMode.Checked = False
					formInstance.tbbTableAndFields.Checked = True
					formInstance.miView_TablesAndFields.Checked = True
					previousNonDocNodeWasDB = True
					displaysPages = False
				End If

				' Only sets the selected node in the tree if if that tree has been created. 
				' Sometimes (when tab setting is set to False), the databases tree or the pages tree will not yet appear.
				If Me.SelectedPage Is codeTab Then
					Me.codeTree.SelectedNode = Value
				ElseIf Me.SelectedPage Is dbTab Then
					Me.dbTree.SelectedNode = Value
				End If
			End Set
		End Property

		Friend Property LabelEdit() As Boolean
			Get
				' Only the code and database trees support label editing; on the documentation
				' tab, or with no tab selected, both get and set throw, so callers must check the
				' tab first.
				If Me.SelectedPage Is codeTab Then
					Return Me.codeTree.LabelEdit
				ElseIf Me.SelectedPage Is dbTab Then
					Return Me.dbTree.LabelEdit
				End If

				Throw New Exception("Fail on LabelEdit")
			End Get
			Set(ByVal Value As Boolean)
				If Me.SelectedPage Is codeTab Then
					Me.codeTree.LabelEdit = Value
				ElseIf Me.SelectedPage Is dbTab Then
					Me.dbTree.LabelEdit = Value
				Else
					Throw New Exception("Fail on LabelEdit")
				End If
			End Set
		End Property

		Friend ReadOnly Property TopNode() As TreeNode
			Get
				' Always the code tree's top node, whichever tab is showing.
				Return Me.codeTree.TopNode
			End Get
		End Property

		Friend Sub SetCheckState(ByVal node As DesignerTreeNode, ByVal state As Integer)
			' Works on the tree that owns the node, not the selected tab. The node must already be
			' in a PrunableTreeView: a node not in any tree gives Nothing here and the call below
			' fails.
			Dim tv As PrunableTreeView = CType(node.TreeView, PrunableTreeView)
			tv.SetCheckState(node, state)
		End Sub

		Friend Sub Prune(ByVal treeNode As PrunableTreeNode, ByVal b As Boolean)
			' Like SetCheckState, this goes to the node's own tree, so it works on trees whose tab
			' is hidden.
			Dim tv As PrunableTreeView = CType(treeNode.TreeView, PrunableTreeView)
			tv.Prune(treeNode, b)
		End Sub

		Friend Function GetNodeAt(ByVal x As Integer, ByVal y As Integer) As TreeNode
			'returns the node at the screen position x and y
			If Me.SelectedPage Is codeTab Then
				' TreeView.GetNodeAt takes coordinates relative to that tree's client area, so
				' callers must convert screen points first.
				Return Me.codeTree.GetNodeAt(x, y)
			ElseIf Me.SelectedPage Is dbTab Then
				Return Me.dbTree.GetNodeAt(x, y)
			ElseIf Me.SelectedPage Is docTab Then
				'This will get the Node at the selected coordinate on the Doc Tree.
				'Me.GetNodeAt(x, y) is the KryptonNavigator's coordinates on the form, and GetDocTree().GetNodeAt(x, y) gives the 
				'Treeview's actual coordinates on the TreeView itself.
				Return GetDocTree().GetNodeAt(x, y) 'This returns the selected node at the specified coordinate.
			End If
			' No tab selected, or no node at that point.
			Return Nothing
		End Function

		''' <summary>
		''' Before redrawing the tree, the caller set the pruning information from
		''' the tree view menu as it was saved in the proto file.
		''' </summary>
		Friend Sub SetSubtreeDirty(ByVal treeNode As PrunableTreeNode)
			' The node must belong to a PrunableTreeView; the owning tree is used, not the
			' selected tab.
			Dim tv As PrunableTreeView = CType(treeNode.TreeView, PrunableTreeView)
			tv.SetSubtreeDirty(treeNode)
		End Sub

		Friend Function HasNodes() As Boolean
			' we check this in Invalidate of MainForm which is fired before
			' all activated events. hence the need for this background activity
			' this just means that we have initialized something
			If Me.codeTree.Nodes.Count <= 0 AndAlso Me.dbTree.Nodes.Count <= 0 AndAlso GetDocTree().Nodes.Count <= 0 Then
				Return False
			End If
			Return True
		End Function

		Friend Sub BeginUpdate()
			' BeginUpdate and EndUpdate each pick the tree from the tab selected at the time of
			' the call. The tab must not change between them, or one tree stays frozen and the
			' other gets an unmatched EndUpdate.
			If Me.SelectedPage Is codeTab Then
				Me.codeTree.BeginUpdate()
			ElseIf Me.SelectedPage Is Me.dbTab Then
				Me.dbTree.BeginUpdate()
			ElseIf Me.SelectedPage Is docTab Then
				GetDocTree().BeginUpdate()
			End If
		End Sub

		Friend Sub EndUpdate()
			If Me.SelectedPage Is codeTab Then
				Me.codeTree.EndUpdate()
			ElseIf Me.SelectedPage Is Me.dbTab Then
				Me.dbTree.EndUpdate()
			ElseIf Me.SelectedPage Is docTab Then
				GetDocTree().EndUpdate()
			End If
		End Sub

		Private _applicationName As String
		Friend Property ApplicationName() As String
			Get
				Return _applicationName
			End Get
			Set(ByVal Value As String)
				_applicationName = Value
			End Set
		End Property

		Private _applicationDirectory As String
		Friend Property ApplicationDirectory() As String
			Get
				Return _applicationDirectory
			End Get
			Set(ByVal Value As String)
				_applicationDirectory = Value
			End Set
		End Property

		' Node shortcuts

		Private _rootNode As DesignerTreeNode

		''' <summary>
		''' Node shortcuts are read-only to callers; only this class assigns the layer and root
		''' nodes, while the start page and master page nodes can be set from outside.
		''' </summary>
		Friend ReadOnly Property RootNode() As DesignerTreeNode
			Get
				Return _rootNode
			End Get
		End Property

		Private _databaseNode As DesignerTreeNode
		Friend ReadOnly Property DatabaseNode() As DesignerTreeNode
			Get
				Return _databaseNode
			End Get
		End Property

		'Return the "Generated Application" node. Unlike PresentationLayer, BusinessLayer, DataAccessLayer, code can 
		'get child nodes of this node to generate application. Somehow, the Documentation node is selected
		'when users click on other node top-level nodes like Database, PresentationLayer, BusinessLayer, etc.
		'The only way to run valid code when users do that is to add an empty child node.
		Private _generatedApplicationNode As DesignerTreeNode
		Friend ReadOnly Property GeneratedApplicationNode() As DesignerTreeNode
			Get
				Return _generatedApplicationNode
			End Get
		End Property

		''' <summary>
		''' The root node that gives access to documentation information - document this application
		''' and document this database tables.
		''' </summary>
		Private _documentationNode As DesignerTreeNode
		Friend ReadOnly Property DocumentationNode() As DesignerTreeNode
			Get
				Return _documentationNode
			End Get
		End Property

		'Presentation Layer and Deployment node has a different structure in code behind application
		'PresnetationLayer will have NCDeployment and Pages as child nodes. 
		'Controllers, server controls, and views covered by NCDeployment node and Pages 
		'covered by Pages node will together cover what will be covered by presentation layer node
		'in other applications. 
		Private _presentationLayerNode As DesignerTreeNode
		Friend ReadOnly Property PresentationLayerNode() As DesignerTreeNode
			Get
				Return _presentationLayerNode
			End Get
		End Property

		Private _businessLayerNode As DesignerTreeNode
		Friend ReadOnly Property BusinessLayerNode() As DesignerTreeNode
			Get
				Return _businessLayerNode
			End Get
		End Property

		Private _dataAccessLayerNode As DesignerTreeNode
		Friend ReadOnly Property DataAccessLayerNode() As DesignerTreeNode
			Get
				Return _dataAccessLayerNode
			End Get
		End Property

		'Controller node for backward compatibility purpose. When desingers open applications 
		'which are created by old version of GalvaVik Designer, there is no Controller node
		'Therefore, users would not get the delete capability. ControllersNode guarantee the
		'creation of Controller node when designers open old applications. 
		Private _controllersNode As DesignerTreeNode
		Friend ReadOnly Property ControllersNode() As DesignerTreeNode
			Get
				Return _controllersNode
			End Get
		End Property

		Private _startPageNode As DesignerTreeNode
		Friend Property StartPageNode() As DesignerTreeNode
			Get
				Return _startPageNode
			End Get
			Set(ByVal Value As DesignerTreeNode)
				_startPageNode = Value
			End Set
		End Property

		Private _mobileStartPageNode As DesignerTreeNode
		Friend Property MobileStartPageNode() As DesignerTreeNode
			Get
				Return _mobileStartPageNode
			End Get
			Set(ByVal Value As DesignerTreeNode)
				_mobileStartPageNode = Value
			End Set
		End Property

		'Holds a reference to the default master page Note Node.
		Private _defaultMasterPageNode As DesignerTreeNode
		Friend Property DefaultMasterPageNode() As DesignerTreeNode
			Get
				Return _defaultMasterPageNode
			End Get
			Set(ByVal Value As DesignerTreeNode)
				_defaultMasterPageNode = Value
			End Set
		End Property

		'Holds a reference to the default mobile master page Node.
		Private _defaultMobileMasterPageNode As DesignerTreeNode

		Private _defaultTopMasterPageNode As DesignerTreeNode

		Private _defaultTopMasterPageMobileNode As DesignerTreeNode

		'Holds a reference to the default mobile menu Node.
		Private _defaultMobileMenuNode As DesignerTreeNode

		'Holds a reference to the default menu Node.
		Private _defaultMenuNode As DesignerTreeNode

		'Holds a reference to the database layer node.
		Private _databaseLayerNode As DesignerTreeNode

		'Holds a reference to the base class files node
		Private _baseClassFilesNode As DesignerTreeNode

		Private _isCollapsing As Boolean

		Private _previousSelectedNode As DesignerTreeNode
		Private _CurrentSelectedNode As TreeNode

		Friend WithEvents ctxMenu As ContextMenu

		' Specific menu items
		Friend WithEvents miNewASPXPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miNewASPXPageToolbar As ToolStripMenuItem
		Friend WithEvents miNewASCXPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miNewASCXPageToolbar As ToolStripMenuItem

		Friend WithEvents miNewMasterPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miNewMobileMasterPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miNewMasterPageToolbar As ToolStripMenuItem
		Friend WithEvents miNewMobileMasterPageToolbar As ToolStripMenuItem
		Friend WithEvents miNewPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miNewDB As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miSetAsStartPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miSetAsMobileStartPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miRunPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miBuildCurrentPage As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miSetAsDefaultMaster As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miSetAsMobileDefaultMaster As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miSetAsDefaultTopMaster As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miSetAsDefaultTopMasterMobile As Genghis.Windows.Forms.CoolMenuItem

		Friend WithEvents miSetAsDefaultMenu As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miSetAsMobileDefaultMenu As Genghis.Windows.Forms.CoolMenuItem

		Friend WithEvents miShowContentPages As Genghis.Windows.Forms.CoolMenuItem

		' General menu items
		Friend WithEvents miCopy As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miDelete As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miRename As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miConfigure As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miScanForChanges As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miIncludeInApplication As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miAcceptChanges As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miIncludeTable As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miAllowEditing As Genghis.Windows.Forms.CoolMenuItem

		Friend WithEvents miCodeCustomizations As Genghis.Windows.Forms.CoolMenuItem

		' A special menu item added only to those codes with code behind pages.
		Friend WithEvents miCodeTelescope As Genghis.Windows.Forms.CoolMenuItem
		'Documentation files for Code Behind architecture
		Friend WithEvents miCodeTelescopeForCodeBehind As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miBaseClassDocumentationForCodeBehind As Genghis.Windows.Forms.CoolMenuItem
		'Code customizations for Code Behind architecture
		Friend WithEvents miCodeCustomizationsForCodeBehind As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miLaunchVisualStudioForCodeBehind As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miBuildCurrentPageForCodeBehind As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miRunPageForCodeBehind As Genghis.Windows.Forms.CoolMenuItem

		Friend WithEvents miDatabase As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miDatabase_SynchronizDatabaseSchemaScanOnly As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miDatabase_SynchronizDatabaseSchema As Genghis.Windows.Forms.CoolMenuItem
		Friend WithEvents miDatabase_AcceptChangesForSelectedTab As Genghis.Windows.Forms.CoolMenuItem

		Private _controllersNotRefreshYet As Boolean
		Private _businessLayerNotRefreshYet As Boolean
		Private _databaseLayerNodeNotRefreshYet As Boolean
		Private _storedProceduresNodeNotRefreshYet As Boolean
		Private _databaseNodeNotRefreshYet As Boolean

		Private Shared _ignoreTab As Boolean = False

		Private inSave As Boolean
		Private _ignoreNodeSelection As Boolean
		Private lastSelectedNode As TreeNode
		Private Shared freeMsg As String = "The schema of the sample database you are using has been changed." & ControlChars.CrLf + " Applications using this database in Trial Edition will no longer" & ControlChars.CrLf + " be able to use the complete feature set of GalvaVik Designer."

		Public Shared Function HasMobileStartPage() As Boolean
			' The licence check gives the starting value; a missing start page can only turn it
			' off, never on.
			Dim result As Boolean = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Mobile)

			Dim startPage As String = ApplicationFunctions.GetStartPage(Designer.Cdf.Constants.DeviceSizeEnum.Small)
			' Nothing and an empty string both mean no mobile start page has been set.
			If IsNothing(startPage) OrElse startPage = "" Then
				result = False
			End If

			Return result
		End Function

		Public Shared Function HasMobile() As Boolean
			' The result matches HasMobileStartPage, because that method checks the same licence
			' feature as well as the start page.
			Dim result As Boolean = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Mobile)

			If Not DesignerTreeView.HasMobileStartPage() Then
				result = False
			End If

			Return result
		End Function

	End Class

End Namespace
