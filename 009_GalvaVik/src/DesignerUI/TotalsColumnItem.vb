' Describes a totals entry that can be dragged onto a designer surface, exposing its name, field,
' table and scope. GetGenTagPrototype turns the scope into a generated tag. Caption and FieldName
' fall back to defaults when their backing fields are blank, and Payload hands drop targets the
' scope string.
Imports GalvaVik.Designer

Namespace DesignerUI

	Partial Friend Class TotalsColumnItem
		Inherits Global.DesignerBase

		Partial Private Class TotalsDropObject
			Implements IDragNDropObject

			Friend ReadOnly Property Caption() As String
				Get
					' A blank caption is replaced by FieldName and stored, so later reads keep
					' that value even if the field name changes afterwards.
					If Me._caption Is Nothing OrElse Me._caption.Trim() = "" Then
						Me._caption = FieldName
					End If
					Return Me._caption
				End Get
			End Property

			Friend Property Name() As String
				Get
					Return Me._name
				End Get
				Set(ByVal Value As String)
					Me._name = Value
				End Set
			End Property

			Friend ReadOnly Property Names() As String()
				Get
					Dim result As String()
					result = New String() {Me._name}
					Return result
				End Get
			End Property

			Friend ReadOnly Property ObjectType() As String
				Get
					Return "Totals"
				End Get
			End Property

			Friend ReadOnly Property Payload() As Object
				Get
					Return Me.Scope
				End Get
			End Property

			Friend ReadOnly Property GetGenTagPrototype() As String()
				Get
					Dim tag As String = ""
					' Scope is compared exactly and case-sensitively. "Grand Total" yields a
					' FIELDSTATISTIC tag with Scope AllPages and "Page Total" one with
					' CurrentPage. Any other scope, Nothing included, yields a plain GEN:Text tag.
					If Me._scope = "Grand Total" Then
						tag = "<GEN:FIELDSTATISTIC Name=""" & Me._name & """ Scope=""AllPages"" />"
					ElseIf Me._scope = "Page Total" Then
						tag = "<GEN:FIELDSTATISTIC Name=""" & Me._name & """ Scope=""CurrentPage"" />"
					Else
						tag = "<GEN:Text Name=""" & Me._name & """ />"
					End If
					Return New String() {tag}
				End Get
			End Property

			Friend ReadOnly Property FieldName() As String
				Get
					' Blank or Nothing field names read as the literal "FieldName".
					If Me._fieldName Is Nothing OrElse Me._fieldName.Trim() = "" Then
						Return "FieldName"
					End If
					Return Me._fieldName
				End Get
			End Property

			Friend Property Table() As DesignerTable
				Get
					Return Me._table
				End Get
				Set(ByVal Value As DesignerTable)
					Me._table = Value
				End Set
			End Property

			Friend ReadOnly Property TableName() As String
				Get
					' A linked table's name takes precedence over the stored _tableName.
					If Me._table IsNot Nothing Then
						Return Me._table.Name
					End If
					Return Me._tableName
				End Get
			End Property

			Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
				Get
					If Me._table IsNot Nothing Then
						Return Me._table.AliasName
					End If
					Return Nothing
				End Get
			End Property

			Friend ReadOnly Property Scope() As String
				Get
					Return Me._scope
				End Get
			End Property

		End Class

	End Class

End Namespace
