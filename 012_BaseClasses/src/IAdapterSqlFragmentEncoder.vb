' Declares how SQL text fragments are produced: identifiers, column and table references,
' operations and literal values of each listed .NET type come back as strings to splice into a
' statement. Every member takes the IRelationalDataAdapter it serves, so one encoder instance can
' give different SQL for different adapters.
Imports BaseClasses.Data

Public Interface IAdapterSqlFragmentEncoder
	Function EncodeIdentifier(name As String, encodeAsUnicode As Boolean, adapter As IRelationalDataAdapter) As String
	Function Encode(operation As SqlBuilderColumnOperation.OperationType, adapter As IRelationalDataAdapter) As String
	Function Encode(col As BaseClasses.Data.BaseColumn, aliasInfo As BaseClasses.Data.IdentifierAliasInfo, _
			 operation As SqlBuilderColumnOperation.OperationType, adapter As IRelationalDataAdapter) As String
	Function Encode(tableDef As TableDefinition, adapter As IRelationalDataAdapter) As String
	Function ToCaseInsensitiveSql(sqlExpression As String, adapter As IRelationalDataAdapter) As String
	''' <summary>
	''' String literals carry the same encodeAsUnicode flag as EncodeIdentifier.
	''' </summary>
	Function Encode(operand As String, encodeAsUnicode As Boolean, adapter As IRelationalDataAdapter) As String
	Function Encode(operand As DateTime, adapter As IRelationalDataAdapter, Optional timeOnly As Boolean = False) As String
	Function Encode(operand As Long, adapter As IRelationalDataAdapter) As String
	Function Encode(operand As Double, adapter As IRelationalDataAdapter) As String
	Function Encode(operand As Decimal, adapter As IRelationalDataAdapter) As String
	Function Encode(operand() As Byte, adapter As IRelationalDataAdapter) As String
	Function Encode(operand As Guid, adapter As IRelationalDataAdapter) As String
	Function EscapeLikeExpression(operand As String, isLiteral As Boolean, adapter As IRelationalDataAdapter) As String
	Function ExplicitlyCastExpression(operand As String, toType As System.Data.OleDb.OleDbType, adapter As IRelationalDataAdapter) As String
	''' <summary>
	''' Returns an Exception rather than throwing one, so the caller decides whether to throw the
	''' converted result.
	''' </summary>
	Function ConvertDBException(e As Exception, msg As String, adapter As IRelationalDataAdapter) As Exception
	''' <summary>
	''' This is a read-only property with a parameter, so it is read as
	''' IsEmptyStringEqualsNull(adapter) and can differ per adapter.
	''' </summary>
	ReadOnly Property IsEmptyStringEqualsNull(adapter As IRelationalDataAdapter) As Boolean
	Function GetConcatOperator(adapter As IRelationalDataAdapter) As String
	Function GetTrueValue(ByVal adapter As IRelationalDataAdapter) As String
	Function GetFalseValue(ByVal adapter As IRelationalDataAdapter) As String
End Interface
