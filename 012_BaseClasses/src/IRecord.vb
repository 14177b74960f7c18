' Base record contract: typed column and foreign-key values, string access, Save and Create, a
' default ID and expression evaluation. Several record interfaces here inherit it. Its SetValue
' overloads take the value before the column or key.
Imports BaseClasses.Data

Public Interface IRecord
	ReadOnly Property IsReadOnly() As Boolean
	ReadOnly Property IsCreated() As Boolean
	Property TableAccess() As BaseTable

	Function GetValue(col As BaseColumn) As ColumnValue
	Sub SetValue(val As ColumnValue, col As BaseColumn)
	Sub SetValue(val As Object, colName As String)

	Function GetValue(key As ForeignKey) As KeyValue
	Sub SetValue(val As KeyValue, key As ForeignKey)

	Function GetString(col As BaseColumn) As String
	Sub SetString(val As String, col As BaseColumn)

	Sub Save()
	Sub Create()

	Function GetDefaultID() As KeyValue
	Function EvaluateExpression(expression As String) As Object
End Interface
