Imports GalvaVik.Designer

Namespace DesignerUI.IXVIVAN

	''' <summary>
	''' This cache maintians a list of audit trail formulas to write into web.config
	''' </summary>
	Friend Class AuditTrailFormulaCache
		Private Cache As New Hashtable(100)

        ''' <summary>
        ''' This class never sets the flag; callers must.
        ''' </summary>
        Private _isUpdated As Boolean = False
        Public Property IsUpdated() As Boolean
            Get
                Return _isUpdated
            End Get
            Set(ByVal value As Boolean)
                _isUpdated = value
            End Set
        End Property

		''' <summary>
		''' Add a Formula object
		''' <remarks>
		''' A key is computed based on the values of the Formula object. So, we do not need have a duplicate formula for web.config.
		''' </remarks>
		''' </summary>
		Friend Sub Add(ByVal obj As WebConfigDataAccessLayerWhereClauseSection.Formula)
			' The key joins Event, ColumnName and Value, so formulas with equal values share one
			' entry; e.g. "Insert", "Col", "1" gives "Insert Col = 1".
			Dim key As String = GetHashCode(obj)
			' Hashtable.Add throws on an existing key, so the old entry is removed first and the
			' newest object replaces it.
			If Cache.ContainsKey(key) Then Cache.Remove(key)
			Cache.Add(key, obj)
		End Sub

		''' <summary>
		''' Clear all the cache
		''' </summary>
		Friend Sub Clear()
			Cache.Clear()
		End Sub

		''' <summary>
		''' Get a collection of Formula objects present in the cache
		''' </summary>
		Friend Function Values() As ICollection
            ' Hashtable.Values is a live view with no defined order.
            Values = Cache.Values
        End Function

		''' <summary>
		''' Get an element from the cache with a key
		''' </summary>
		Default ReadOnly Property GetObject(ByVal key As String) As WebConfigDataAccessLayerWhereClauseSection.Formula
            Get
                ' A missing key returns Nothing rather than throwing.
                Return CType(Cache.Item(key), WebConfigDataAccessLayerWhereClauseSection.Formula)
            End Get
        End Property

		''' <summary>
		''' Remove an element from the cache using key
		''' </summary>
		Friend Sub Remove(ByVal key As String)
			If Cache.ContainsKey(key) Then Cache.Remove(key)
		End Sub

		''' <summary>
		''' Gets a hash code for the object
		''' </summary>
		Friend Overloads Function GetHashCode(ByVal obj As WebConfigDataAccessLayerWhereClauseSection.Formula) As String
			Return obj.Event & " " & obj.ColumnName & " = " & obj.Value
		End Function

		''' <summary>
		''' Determines if both the object are equal or not
		''' </summary>
		Public Overloads Function Equals(ByVal obj1 As WebConfigDataAccessLayerWhereClauseSection.Formula, ByVal obj2 As WebConfigDataAccessLayerWhereClauseSection.Formula) As Boolean
			Dim retVal As Boolean
			Try
				If IsNothing(obj1) And IsNothing(obj2) Then Return True
				' If obj2 is Nothing, reading its fields throws and the Catch returns False.
				If IsNothing(obj1) Then Return False
				retVal = obj1.Event.Equals(obj2.Event) AndAlso _
					   obj1.ColumnName.Equals(obj2.ColumnName) AndAlso _
					   obj1.Value.Equals(obj2.Value)

			Catch
				Return False
			End Try
			Return retVal
		End Function

	End Class

End Namespace
