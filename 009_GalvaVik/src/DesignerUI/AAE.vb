' Holds one shared image URL string; being Shared, all instances see one value.
#Region "Imports Statements"

Imports System
Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	Friend Class AAE

#Region "member Variables"

		Friend Shared _cbImageUrlStr As String

#End Region

	End Class
End Namespace
