' Defines a date column whose display string shows only month and year, and reuses DateColumn for
' parsing, validation and database conversion. The constructor replaces the formats set by
' DateColumn. Clone rebuilds a column of the same kind and copies its settings. The shared
' ParseVal and FormatVal overloads hide the base ones, so calls made through this class default to
' "d" instead of DateColumn's "O".
Option Strict On
Imports System
Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Namespace Data
 
	<Serializable()> _
	Public Class CreditCardDateColumn
		Inherits DateColumn

		Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal labelText As String)	
			MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)		
			DisplayFormat = DEFAULT_FORMAT
			' Display strings show a two-digit month, a slash and a four-digit year.
			ToDisplayStringFormat = "MM/yyyy"
		End Sub 
		
		Public Overrides ReadOnly Property ColumnType() As ColumnTypes
			Get
				Return ColumnTypes.Credit_Card_Date
			End Get
		End Property
		
		Public Overrides Function Clone() As Object
			' The label is passed as empty, and InitializePropertiesFromColumn then copies the
			' source's settings onto the new column.
			Dim clonedColumn As New CreditCardDateColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, "")
			clonedColumn.InitializePropertiesFromColumn(Me)
			Return clonedColumn
		End Function
        
		Public Shadows Const DEFAULT_FORMAT As String = "d"
	
		Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As System.TypeCode) As Object
			Return ParseVal(columnName, value, outType, CreditCardDateColumn.DEFAULT_FORMAT)
		End Function
		
		Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As System.TypeCode, ByVal format As String) As Object
			Return DateColumn.ParseVal(columnName, value, outType, format)
		End Function
		
		Public Shared Shadows Function FormatVal(ByVal value As Object) As String
			Return FormatVal(value, CreditCardDateColumn.DEFAULT_FORMAT)
		End Function
		
		Public Shared Shadows Function FormatVal(ByVal value As Object, ByVal format As String) As String
			Return DateColumn.FormatVal(value, format)
		End Function
	End Class
 
End Namespace
