Option Strict On

Imports System.Data.Common

Imports BaseClasses.Data.SqlProvider


Namespace Data


'<summary>
'Represents the columns that can hold long character values. Browser interactivity is limited to strings of up to 64 Kilobytes, however; larger
'strings can be stored in the database and are accessible by reading the entire field into memory.
'</summary>
<Serializable()> Public Class ClobColumn
    Inherits BaseColumn

    ''' <summary>
    ''' The maximum size of a CLOB field.
    ''' </summary>
    Public Shared ReadOnly MAX_SIZE As Long = 4000000000  ' 4 Billion, which can be used with SQL Server's TEXT field.

    Public Overrides ReadOnly Property ColumnType() As ColumnTypes
        Get
            Return ColumnTypes.Very_Large_String
        End Get
    End Property

    ' <summary>
    ' Creates a CLOB column.
    ' </summary>
    Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As BaseClasses.Data.TableDefinition, ByVal labelText As String)
        MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)
        ' CLOB values are kept as plain strings.
        Me.ColumnValueType = TypeCode.String
    End Sub

    ''
    '' Creates a new instance of this type of object
    ''
    Public Overrides Function Clone() As Object
        Dim column As New ClobColumn(Me.Number, Me.InternalName, Me.Name, MyBase.TableDefinition, "")
        column.InitializePropertiesFromColumn(Me)
        Return column
    End Function

	Public Overridable Function GetDefaultFileExtension() As String
		Return "txt"
	End Function
	
    ''
    '' Converts Column Values to the native data type of the column.  Valid from inputs are String, Char(), Bool and Numeric.
    ''
    Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
        If IsNothing(value) Then
            Return New ColumnValue()
        End If

        ' Null values and strings already in native form are returned unchanged.
        If value.IsNull OrElse Me.IsColumnValueNativeFormat(value) Then
            Return value
        End If

        'validator: Returns False if the value does not represent a valid value in the native type associated with this Column.
        'A "Null" value is considered valid only if this Column can accommodate null values
        Try
            ' Any other value is stored as its string form.
            Dim sValue As String = value.ToString()
            Return New ColumnValue(sValue)
        Catch
            Return Nothing
        End Try
    End Function


    ''
    '' Returns False if the value does not represent a valid value in the native type associated with this Column.
    '' A "Null" value is considered valid only if this Column can accommodate null values
    ''
    Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
        ' make an attempt to convert the value to a native type
		
        Dim cv As ColumnValue = Me.ConvertToNativeFormat(value)
		
		If IsNothing(cv) Then
			Return False
		End If
		
		If cv.IsNull Then
			Return Not Me.IsRequired
		End If

		Dim val As String = cv.ToString()
		' The length is counted in characters and compared with MAX_SIZE.
		If val.Length > MAX_SIZE Then
			Return False
		End If

		Return True
    End Function

    ''
    '' Parse the string into an Object for this column, using the class formatter.  If the string does not parse properly,
    '' Return Nothing.
    ''
    Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue    ' format is not used as in other functions
        ' Nothing or an empty string is always parsed as a Nothing
        If IsNothing(s) OrElse s = "" Then
            ' An empty string becomes a null value. The format is not used.
            Return New ColumnValue()
        End If

        Return New ColumnValue(s)
    End Function

    '
    ' Displays the value.
    '
    Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
        If IsNothing(value) OrElse value.IsNull Then
            ' A null is displayed as DefaultValue.
            value = New ColumnValue(Me.DefaultValue)
		End If
		
        Dim newValue As ColumnValue = Me.ConvertToNativeFormat(value)
		If IsNothing(newValue) Then
			Return Nothing
		Else
			Return newValue.ToString()
		End If
	End Function

	''
	'' Converts a ColumnValue to a database write value
	''
	Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object
		' A null is written as DefaultValue. If that is also null and the column is required,
		' validation below throws.
		If IsNothing(value) OrElse value.IsNull Then
			value = New ColumnValue(Me.DefaultValue)
		End If

		Dim cv As ColumnValue = Me.ConvertToNativeFormat(value)
		  If Not IsValidValue(cv) Then
		    Dim msg As String = BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me)
			Throw New Exception(msg)
		  End If

		  If IsNothing(cv) OrElse cv.IsNull Then
		    Return Nothing
		  End If

		  ' The value is always written as a string.
		  Return cv.ToString()

	End Function

End Class

End Namespace
