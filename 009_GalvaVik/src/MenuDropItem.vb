' Describes a menu entry that can be dragged onto a designer surface. It reports object type
' "Menu", a one-element Names array holding its name, and no field, table or alias. Clone creates
' a new object from the drop panel purpose and the stored text.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI

Partial Friend Class MenuDropItem
	Inherits DesignerBase

#Region "IDragNDropObj"

	Partial Private Class MenuDropObject
		Implements IDragNDropObject

#Region "NonDBInfo"
		Friend Property Name() As String
			Get
				Return Me._name
			End Get
			Set(ByVal Value As String)
				Me._name = Value
			End Set
		End Property
#End Region

#Region " IDataItem Member "

		''' <summary>
		''' A new array is built on each read, so a caller changing its element does not affect
		''' _name.
		''' </summary>
		Friend ReadOnly Property Names() As String()
			Get
				Dim result As String()
				result = New String() {Me._name}
				Return result
			End Get
		End Property

		Friend ReadOnly Property ObjectType() As String
			Get
				Return "Menu"
			End Get
		End Property

		Friend ReadOnly Property FieldName() As String
			Get
				Return Nothing
			End Get
		End Property

		Friend ReadOnly Property TableName() As String
			Get
				Return Nothing
			End Get
		End Property

		Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
			Get
				Return Nothing
			End Get
		End Property

#End Region

		Friend Property DropPanelPurpose() As GalvaVik.DesignerUI.AAR.MenuDropPanel
			Get
				Return Me._dropPanelPurpose
			End Get
			Set(ByVal Value As GalvaVik.DesignerUI.AAR.MenuDropPanel)
				Me._dropPanelPurpose = Value
			End Set
		End Property

		Friend Function Clone() As MenuDropObject
			Dim newObj As New MenuDropObject(Me._dropPanelPurpose, Me._text)

			Return newObj
		End Function

	End Class

#End Region

End Class
