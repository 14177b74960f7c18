' Describes a header that can be dragged onto a designer surface. It is identified by a single
' name and reports object type "Header" with no field, table or alias. GetGenTagPrototype turns
' the name into a GEN:HEADER tag. Clone creates a new object from the drop panel purpose and the
' stored text.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI

Partial Friend Class HeaderDropItem
	Inherits DesignerBase

#Region "IDragNDropObj"

	Partial Private Class HeaderDropObject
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

		''' <summary>
		''' Wraps the name in a new one-element array on every read.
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
				Return "Header"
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

		Friend Property DropPanelPurpose() As GalvaVik.DesignerUI.AAR.HeaderDropPanel
			Get
				Return Me._dropPanelPurpose
			End Get
			Set(ByVal Value As GalvaVik.DesignerUI.AAR.HeaderDropPanel)
				Me._dropPanelPurpose = Value
			End Set
		End Property

		Friend ReadOnly Property GetGenTagPrototype() As String()
			Get
				' Example: a name of "Title" yields the single tag <GEN:HEADER Name="Title" />,
				' with the name inserted as is.
				Dim result(0) As String
				result(0) = "<GEN:HEADER Name=""" & Me._name & """ />"
				Return result
			End Get
		End Property

		Friend Function Clone() As HeaderDropObject
			Dim newObj As New HeaderDropObject(Me._dropPanelPurpose, Me._text)

			Return newObj
		End Function

	End Class

#End Region

End Class
