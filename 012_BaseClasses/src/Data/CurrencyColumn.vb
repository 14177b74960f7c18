' Defines a numeric column for money values on top of NumberColumn, and adds only currency
' defaults and accounting-style negatives. The constructor sets an empty display format and the
' standard .NET currency format "C" for display strings. ParseValue handles parenthesised input
' before it hands the text to NumberColumn.ParseValue. The shared ParseVal and FormatVal overloads
' default their format to "C" and then delegate to NumberColumn. Clone keeps the source's
' precision, scale and scale enforcement.
Option Strict On
Imports System
Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Namespace Data
 
	<Serializable()> _
	Public Class CurrencyColumn
		Inherits NumberColumn
 
        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, _
                                     ByVal tableDef As TableDefinition, ByVal precisionScale As String, _
                                     ByVal constraintString As String, ByVal labelText As String)
            
			MyBase.New(columnNumber, internalName, columnName, tableDef, precisionScale, constraintString, labelText)
			DisplayFormat = DEFAULT_FORMAT	
			ToDisplayStringFormat = "C"
		End Sub
		
		Public Overrides ReadOnly Property ColumnType() As ColumnTypes
			Get
				Return ColumnTypes.Currency
			End Get
		End Property
		
		Public Overrides Function Clone() As Object
			Dim precisionScale As String = ""
			' Rebuilds the precision-scale text the constructor expects; for example, Precision 10
			' and Scale 2 give "10.2".
			precisionScale = Me.Precision.ToString & "." & Me.Scale.ToString
			Dim clonedColumn As New CurrencyColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, precisionScale, Me.GetConstraintString(), "")
			' These values are also assigned directly, so the copy carries the source's values
			' however the constructor reads the text.
			clonedColumn.Precision = Me.Precision
			clonedColumn.Scale = Me.Scale
			clonedColumn.EnforceScale = Me.EnforceScale
			
			clonedColumn.InitializePropertiesFromColumn(Me)
			Return clonedColumn
		End Function
		
		Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
			' allow a string consisting entirely of numeric digits
			' or a negative number in parentheses (x) to mean -x
			Dim result As Decimal = 1D
			' Input wrapped in parentheses is an accounting negative: "(12.50)" is cut to "12.50",
			' and result becomes -1 as a flag. Text without both parentheses passes through
			' unchanged.
			If (Not s Is Nothing AndAlso (s.StartsWith("(", StringComparison.InvariantCulture) And s.EndsWith(")", StringComparison.InvariantCulture))) Then
				s = s.Substring(1, s.Length - 2)
				result = -1
			End If
			Dim cv As ColumnValue = MyBase.ParseValue(s, format)
			' The base result is negated, so "(12.50)" ends as -12.50. If Value cannot be
			' converted to Decimal, Value is cleared to Nothing instead of throwing. Errors raised
			' by MyBase.ParseValue itself still propagate.
			If (result = -1) Then
				Try
					cv.Value = result * CType(cv.Value, Decimal)
				Catch ex As Exception
					cv.Value = Nothing
				End Try
			End If
			Return cv
		End Function
	
		Public Overloads shared Function ParseVal(byVal columnName as String, byVal value as string, byVal outType as system.TypeCode) as object
			Return ParseVal(columnName, value, outType, "C")
		End Function
		
		Public Overloads shared Function ParseVal(byVal columnName as String, byVal value as string, byVal outType as system.TypeCode, byVal format as string) as object
			return NumberColumn.ParseVal(columnName, value, outType, format)
		End Function
		
		Public Overloads Shared Function FormatVal(ByVal value As Object) As String
			Return FormatVal(value, "C")
		End Function
		
		Public Overloads Shared Function FormatVal(ByVal value As Object, ByVal format As String) As String
			Return NumberColumn.FormatVal(value, format)
		End Function
		
		''' <summary>
		''' Shadows NumberColumn's constant, and the constructor assigns this empty string as
		''' DisplayFormat.
		''' </summary>
		Public Shadows Const DEFAULT_FORMAT As String = ""
		
	End Class
 
End Namespace
