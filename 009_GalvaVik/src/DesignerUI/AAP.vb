#Region "Namespaces"

Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	''' <summary>
	''' Panel for a table statistic: table, field, and Count or Sum.
	''' </summary>
	Friend Class AAP

#Region "Member variables"

		''' <summary>
		''' Key names held as constants so each key is spelled in one place.
		''' </summary>
		Friend Const TableNameString As String = "TableName"
		Friend Const QueryFunctionString As String = "QueryFunction"
		Friend Const QueryParametersString As String = "QueryParameters"
		Friend Const CountQueryFunctionString As String = "Count"	'Shared variable, MUST be as same the one in AlphaDataGrid.cs
		Friend Const SumQueryFunctionString As String = "Sum"		'Shared variable, MUST be as same the one in AlphaDataGrid.cs

		Friend _entity As String

#End Region

	End Class
End Namespace
