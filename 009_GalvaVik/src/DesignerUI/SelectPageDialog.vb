' A Windows Forms dialog partial class; _instance and _settings are Shared across all dialogs,
' while the page, folder, node and result fields belong to each instance.
Namespace DesignerUI

	Partial Class SelectPageDialog
		Inherits System.Windows.Forms.Form

#Region "Private variables"
		Friend Shared _instance As SelectPageDialog
		Friend _project As GalvaVik.Designer.ApplicationProject
		Friend _selectedNode As PageTreeNode
		Friend _pageName As String
		Friend _pageTitle As String
		Friend _pagePath As String
		Friend _folderPath As String
		Friend _rootNode As PageTreeNode
		Friend _result As String
		Friend Shared _settings As PageSelectionSettings
#End Region

	End Class

End Namespace
