' Describes a generic item that can be dragged onto a designer surface, carrying a title, a
' subtitle, option names and a fixed drop permission. It reports object type "GEN" and returns
' Nothing for field, table and alias, so it is not bound to a database column. Options fills the
' array that Names returns. Clone builds a new instance from the same stored values.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI

Partial Friend Class GenericDropItem
	Inherits DesignerBase

#Region "IDragNDropObject"

	Partial Private Class GenericDropObject
		Implements IDragNDropObject

#Region "NonDBInfo"

		Friend Property Title() As String
			Get
				Return Me._title
			End Get
			Set(ByVal Value As String)
				Me._title = Value
			End Set
		End Property

		Friend Property Subtitle() As String
			Get
				Return Me._subtitle
			End Get
			Set(ByVal Value As String)
				Me._subtitle = Value
			End Set
		End Property

		''' <summary>
		''' Stores the options as an array, which Names later returns.
		''' </summary>
		Friend Sub Options(ByVal Value As List(Of String))
			Me._options = Value.ToArray()
		End Sub

#Region " IDragNDropObject member "

		Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
			Get
				Return Me._options
			End Get
		End Property

		''' <summary>
		''' The section argument is ignored, and the result is the flag stored on the object.
		''' </summary>
		Friend Function CanDrop(ByVal sectionName As RowSectionType) As Boolean Implements IDragNDropObject.CanDrop
			Return Me._canDrop
		End Function

		Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
			Get
				Return "GEN"
			End Get
		End Property
		Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
			Get
				Return Nothing
			End Get
		End Property
		Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
			Get
				Return Nothing
			End Get
		End Property
		Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
			Get
				Return Nothing
			End Get
		End Property

		Friend Property DropPanelPurpose() As GalvaVik.DesignerUI.AAR.GenericDropPanel
			Get
				Return Me._dropPanelPurpose
			End Get
			Set(ByVal Value As GalvaVik.DesignerUI.AAR.GenericDropPanel)
				Me._dropPanelPurpose = Value
			End Set
		End Property

#End Region

#End Region

		Friend Function Clone() As GenericDropObject
			' The new object receives the stored subtitle, options, title, drop flag and drop
			' panel purpose.
			Dim newObj As New GenericDropObject(Me._subtitle, Me._options, Me._title, Me._canDrop, Me._dropPanelPurpose)

			Return newObj
		End Function

	End Class

#End Region

End Class
