' Holds ten list item fields for page size choices, with an empty Methods region.
#Region "Namespaces"

Imports System.Windows.Forms

Imports TSWizards

#End Region

Namespace DesignerUI
	Friend Class AAI

#Region "Member Variables"


		''' <summary>
		''' The full type name is written out because System.Web.UI.WebControls is not imported
		''' here; each ListItem pairs display Text with a Value.
		''' </summary>
		Friend ltiPageSize1 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize2 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize3 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize4 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize5 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize6 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize7 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize8 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize9 As System.Web.UI.WebControls.ListItem
		Friend ltiPageSize10 As System.Web.UI.WebControls.ListItem

#End Region

#Region "Methods"


#End Region
	End Class
End Namespace
