' Holds a value/display pair used to build HTML option lists. Pairs sort by display text and
' render themselves as OPTION elements with a case-insensitive selected check. Many pairs can be
' parsed at once from one comma-separated line of alternating values and displays.
Namespace Designer
	Friend Class OptionValuePair
		Implements IComparable


		Private _value As String
		Private _display As String

		Friend Property value() As String
			Get
				Return _value
			End Get
			Set(ByVal Value As String)
				_value = Value
			End Set
		End Property
		Friend Property display() As String
			Get
				Return _display
			End Get
			Set(ByVal Value As String)
				_display = Value
			End Set
		End Property
		Friend Sub New(ByVal value As String, ByVal display As String)
			Me.value = value
			Me.display = display
		End Sub

		Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

			' Only an object of exactly this type is compared, by display text using the string's
			' culture-sensitive comparison. An object of any other type makes this pair sort after
			' it.
			If obj.GetType Is Me.GetType Then
				Dim other As OptionValuePair = CType(obj, OptionValuePair)
				Return display.CompareTo(other.display)
			Else
				Return 1
			End If

		End Function

		Public Function CompareTo(ByVal obj As OptionValuePair) As Integer

			Return display.CompareTo(obj.display)

		End Function

		Function toHTML(Optional ByVal selectedValue As String = "", Optional ByVal multiSelect As Boolean = False) As String
			Dim strSelected As String = ""
			Dim selectedList As String = ""
			If Not IsNothing(selectedValue) AndAlso selectedValue <> "" Then

				selectedList = selectedValue.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
			End If
			Dim lUpperValue As String = CType(value.ToUpper(System.Globalization.CultureInfo.InvariantCulture), String)
			If multiSelect Then
				' In multi-select mode the selected value is a comma list, and wrapping both sides
				' in commas matches whole entries only. For example, "a,bc" selects value "a" but
				' not "b".
				If ("," & selectedList & ",").IndexOf("," & lUpperValue & ",", StringComparison.InvariantCulture) >= 0 OrElse selectedList = lUpperValue Then
					strSelected = "SELECTED"
				End If
			Else
				If selectedList = lUpperValue Then
					strSelected = "SELECTED"
				End If
			End If
			Return String.Format("<OPTION VALUE=""{0}"" {2}>{1}</OPTION>", HTMLBuilder.HTMLAttributeEncode(value), HTMLBuilder.HTMLEncode(display), strSelected)
		End Function

		''' <summary>
		''' Builds pairs from consecutive fields of the first decoded row. For example,
		''' "1,One,2,Two,3" yields (1,One) and (2,Two) and drops the unpaired 3. Null or blank input
		''' gives an empty array.
		''' </summary>
		Friend Shared Function GetOptionValuePairFromCSV(ByVal str As String) As OptionValuePair()
			Dim ovpList As New ArrayList
			Dim list As ArrayList
			Dim maxColumns As Integer

			If Not IsNothing(str) AndAlso str.Trim.Length > 0 Then
				'find all , to decide where value ends and display begins
				list = (New BaseClasses.Utils.DelimitedDecoder(","C)).Decode(str & vbCrLf, -1, maxColumns)
				'need to keep adding 2 all the time
				If Not IsNothing(list) AndAlso list.Count > 0 Then
					list = list(0)
					If Not IsNothing(list) AndAlso list.Count > 0 Then
						For i As Integer = 0 To list.Count - 1 Step 2
							If i + 1 < list.Count Then
								ovpList.Add(New OptionValuePair(list(i), list(i + 1)))
							End If
						Next
					End If
				End If
			End If
			Return CType(ovpList.ToArray(GetType(OptionValuePair)), OptionValuePair())
		End Function

	End Class

End Namespace
