Imports GalvaVik.Designer

Namespace DesignerUI

	''' <summary>
	''' Base of the role configuration panels (Windows user groups, Access Manager roles, role
	''' management). The panel keeps the item being configured, its project item, the connection the
	''' roles are read from and whether the user changed anything; each panel says whether roles can
	''' be picked, how tagged roles are read and how a role is shown.
	''' </summary>
	Friend MustInherit Class ConfigurationPanelBase
		Inherits System.Windows.Forms.UserControl

		Friend MustOverride ReadOnly Property SupportsRoleSelection() As Boolean

		Friend Overridable Property IsModified() As Boolean

		Friend Overridable Property CurrentItem() As DesignerItemGroup.DesignerItem

		Friend Overridable Property CurrentProjectItem() As ProjectItem

		Friend Overridable Property Connection() As BaseClasses.Configuration.DatabaseConnection

		''' <summary>
		''' Brings the panel's controls in line with the current item.
		''' </summary>
		Friend MustOverride Sub RefreshState()

		''' <summary>
		''' Returns the roles this panel's kind stores inside a tagged role string.
		''' </summary>
		Friend MustOverride Function ExtractTaggedRoles(ByVal taggedRoles As String) As String

		Friend MustOverride Function FormatRole(ByVal role As String) As String

	End Class

End Namespace
