' Records one foreign-key change as a name, the kind of change, and the key before and after it,
' and drops both key references when disposed.
Namespace Designer.SchemaManagement
	Friend Class ForeignKeyChange
		Implements IDisposable

		Private _Name As String
		Private _ActionType As Action
		Private _CurrentForeignKey As ForeignKey
		Private _NewForeignKey As ForeignKey

		''' <summary>
		''' Values are stored as given with no checks, so either key may be Nothing.
		''' </summary>
		Friend Sub New(ByVal nameValue As String, ByVal actionTypeValue As ForeignKeyChange.Action, ByVal currentForeignKeyValue As ForeignKey, ByVal newForeignKeyValue As ForeignKey)
			Name = nameValue
			ActionType = actionTypeValue
			CurrentForeignKey = currentForeignKeyValue
			NewForeignKey = newForeignKeyValue
		End Sub

		Friend Property Name() As String
			Get
				Return _Name
			End Get
			Set(ByVal Value As String)
				_Name = Value
			End Set
		End Property

		Friend Property ActionType() As Action
			Get
				Return _ActionType
			End Get
			Set(ByVal Value As Action)
				_ActionType = Value
			End Set
		End Property

		Friend Property CurrentForeignKey() As ForeignKey
			Get
				Return _CurrentForeignKey
			End Get
			Set(ByVal Value As ForeignKey)
				_CurrentForeignKey = Value
			End Set
		End Property

		Friend Property NewForeignKey() As ForeignKey
			Get
				Return _NewForeignKey
			End Get
			Set(ByVal Value As ForeignKey)
				_NewForeignKey = Value
			End Set
		End Property

		''' <summary>
		''' Hashes by Name alone, so changes sharing a name hash equally whatever their action or
		''' keys; a Nothing Name throws here.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Return Name.GetHashCode
		End Function

		''' <summary>
		''' Only clears this object's references to both keys; the key objects themselves are not
		''' disposed.
		''' </summary>
		Friend Sub Dispose()
			If CurrentForeignKey IsNot Nothing Then
				CurrentForeignKey = Nothing
			End If

			If NewForeignKey IsNot Nothing Then
				NewForeignKey = Nothing
			End If
		End Sub

		''' <summary>
		''' Routes IDisposable and Using blocks to the Friend Dispose above.
		''' </summary>
		Private Sub System_IDisposable_Dispose() Implements System.IDisposable.Dispose
			Dispose()
		End Sub

#Region " Action enum "

		''' <summary>
		''' Kinds of change a caller can store in ActionType.
		''' </summary>
		<Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Enum Action
			Add
			Delete
			Rename
			Change
		End Enum

#End Region

	End Class
End Namespace
