' Holds shared flags for jumping to the tree or code telescope tab, plus an enum of primary tabs
' starting at Start.
#Region "Namespaces"

Imports System

#End Region

Namespace DesignerUI
	Friend Class AAAw

		Friend Shared _jumpToTreeComponentTab As Boolean
		Friend Shared _jumpToCodeTelescopeTab As Boolean

		Friend Enum PrimaryTabs
			Start
			Design
			Layout
			PageClass
			ControlClass
			CodeTelescope
		End Enum

	End Class
End Namespace
