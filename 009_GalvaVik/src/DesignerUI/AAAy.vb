' Event arguments that carry which kind of entity was affected, what happened to it, its name and
' a custom flag.
#Region "Namespaces"

Imports System
Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	Friend Class AAAy
		Inherits EventArgs

#Region "Properties"
		Friend _eType As EntityType
		Friend _eAction As EntityAction

		Friend _entityName As String
		Friend _customData As Boolean
		'------------------------------------------------------------------------------------------ 

		Friend Enum EntityAction
			''' <summary>
			''' Explicit values keep each action's number fixed if members are reordered.
			''' </summary>
			Added = 0
			Deleted = 1
			Changed = 2
			Renamed = 3
			Selected = 4
		End Enum

		Friend Enum EntityType
			BuildOptions = 0
			DBServer = 1
			DBConnection = 2

			Table = 3
			ASPXFile = 4
			Menu = 5
			StartPage = 6
			PageBindings = 7
			PageLayout = 8
			Theme = 9

			''' <summary>
			''' All sits at 10 among the kinds, so a check such as value &lt; All leaves out Culture
			''' and SelectorControl.
			''' </summary>
			All = 10
			Culture = 11

			SelectorControl = 12
		End Enum

#End Region
	End Class
End Namespace
