Option Strict On
Imports System
Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Namespace Data
 
	''' <summary>
	''' Date column. It parses with the database format first, then the display format, and can
	''' store the value as a DateTime, a formatted string or a digits-only number.
	''' </summary>
	<Serializable()> _
    Public Class DateColumn
        Inherits BaseColumn

        Private _Format As String = ""

        Public Overrides ReadOnly Property ColumnType() As ColumnTypes
            Get
                Return ColumnTypes.Date
            End Get
        End Property

        Public Overrides Function IsValidDisplayFormat(ByVal format As String) As Boolean
            Return DateParser.IsValidDateFormat(format, True)
        End Function

        Public Overrides Function IsValidToDisplayStringFormat(ByVal format As String) As Boolean
            Return DateParser.IsValidDateFormat(format, False)
        End Function

        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal labelText As String)
            MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)
            ' the display format and column type are set here
            ' if you change theme, make sure that you set
            ' their values as well
            DisplayFormat = DEFAULT_FORMAT
            ' same as the default for Format property of any IDE date field
            ToDisplayStringFormat = "d"
            ColumnValueType = TypeCode.DateTime
        End Sub

        Public Overrides Function Clone() As Object
            Dim clonedColumn As New DateColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, "")
            clonedColumn.InitializePropertiesFromColumn(Me)
            Return clonedColumn
        End Function

        ''' <summary>
        ''' Returns Nothing, not a null value, when neither format parses, so callers can tell bad
        ''' input from empty input.
        ''' </summary>
        Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
            If (IsNothing(value)) Then
                Return Nothing
            End If

            ' Null and already-native values come back unchanged, before the empty-string check.
            If (value.IsNull OrElse IsColumnValueNativeFormat(value)) Then
                Return value
            End If
            If (value.IsEmptyString()) Then
                Return New ColumnValue(Nothing)
            End If
            ' First try parsing with the database format
            Try
                ' The database format is tried first, so input that fits both formats is read the
                ' database way.
                Dim dateResult As DateTime = DateParser.ParseDate(value.ToString(), Me.DbFormat)
                If (Not IsNothing(dateResult)) Then
                    Return New ColumnValue(dateResult)
                End If
            Catch
            End Try

            ' If it can't be parsed in db format, try parsing with the (display) value format
            Try
                ' Parse failures in both attempts are swallowed. Only the final Nothing reports
                ' them.
                Dim dateResult As DateTime = DateParser.ParseDate(value.ToString(), Me.DisplayFormat)
                If (Not (IsNothing(dateResult))) Then
                    Return New ColumnValue(dateResult)
                End If
            Catch
            End Try

            Return Nothing
        End Function

        ' return true if the given value is ok
        ' The provided value is in the native format (ie as an object)
        Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean

            Dim convertedValue As ColumnValue = ConvertToNativeFormat(value)
            If (IsNothing(convertedValue)) Then
                ' the underlying string value is bad
                Return False
            End If

            If (convertedValue.IsNull) Then
                ' all else being passed, so long as it is required then return
                ' true if this is a required value
                Return (Not Me.IsRequired)
            End If
            Dim type As System.TypeCode = Me.DbDataSystemType
            If (DataTypes.IsTypeCodeDateTime(type)) Then
                Dim dateValue As DateTime = convertedValue.ToDateTime()
                ' Dates before the SQL Server datetime minimum are rejected only when the database
                ' type is DateTime. String and numeric storage accept them.
                If (dateValue < CType(System.Data.SqlTypes.SqlDateTime.MinValue, DateTime)) Then
                    ' out of range
                    Return False
                End If
            End If
            Return True
        End Function

        ' parse column value from s, where being edited in format given by format
        Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
            Try
                ' A null format falls back to DisplayFormat.
                If (IsNothing(format)) Then
                    format = Me.DisplayFormat
                End If
                If (IsNothing(s) OrElse s = System.String.Empty) Then
                    ' caller will have to handle the conversion from null to required/not required,
                    ' as appropriate.
                    Return New ColumnValue(Nothing)
                End If
                ' Any parse failure is rethrown as a plain Exception with the column's
                ' invalid-value message.
                Dim d As DateTime = DateParser.ParseDate(s, format)
                Return New ColumnValue(d)
            Catch e As Exception
                ' got here via an exception, not in a normal way
                ' no format could be found - the value is unparseable
                Throw New Exception(RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
        End Function
	

        Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
            If (IsNothing(format)) Then
                format = Me.DisplayFormat
            End If
            ' Empty input is formatted as DefaultValue. If that is null as well, Nothing is
            ' returned.
            If (IsNothing(value) OrElse value.IsNull OrElse value.ToString = System.String.Empty) Then
                ' may change in the future
                value = New ColumnValue(DefaultValue)
            End If
            Dim convertedValue As ColumnValue = ConvertToNativeFormat(value)
            If (IsNothing(convertedValue)) Then
                ' the underlying string value is bad
                Return Nothing
            End If

            If (convertedValue.IsNull) Then
                Return Nothing
            End If

            Return CDate(convertedValue.Value).ToString(format)
        End Function

        Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object
            ' Null input falls back to DefaultValue before validation, so an invalid default
            ' raises the invalid-value exception.
            If (IsNothing(value) OrElse value.IsNull) Then
                value = New ColumnValue(DefaultValue)
            End If
            ' conversions
            Dim convertedValue As ColumnValue = Me.ConvertToNativeFormat(value)
            ' validations
            If (Not Me.IsValidValue(convertedValue)) Then
                Dim errMsg As String = RU.GetErrMsg_InvalidColumnValue(Me)
                Throw New Exception(errMsg)
            End If

            If (IsNothing(convertedValue) OrElse convertedValue.IsNull) Then
                Return Nothing
            End If
            ' convert to database format
            Try
                Dim type As System.TypeCode = Me.DbDataSystemType

                If (DataTypes.IsTypeCodeDateTime(type)) Then
                    Return convertedValue.Value

                ElseIf (DataTypes.IsTypeCodeString(type)) Then
                    Return CDate(convertedValue.Value).ToString(DbFormat)

                ElseIf (DataTypes.IsTypeCodeNumeric(type)) Then
                    ' this conversion is obsolete as to store as an integer a date format must not
                    ' contain any delimiters and any number to date conversion that mirrors this
                    ' transformation has a phantom time of midnight!
                    ' IE 10/12/2002 = 20021012 = 20021012:00:00 am
                    Dim longValue As Long = long.Parse(CDate(convertedValue.Value).ToString(DbFormat))
                    ' A target type too small for the number also throws, so it yields Nothing as
                    ' well.
                    Return Convert.ChangeType(longValue, DbDataSystemType)
                Else
                    Return Nothing
                End If
            Catch
                ' possibly the format is incorrect or there is no value
                Return Nothing
            End Try

        End Function

		Public Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As System.TypeCode) As Object
			' Shared members do not dispatch through subclasses, so this always uses DateColumn's
			' "O". CreditCardDateColumn declares its own overloads to default to "d".
			Return ParseVal(columnName, value, outType, DEFAULT_FORMAT)
		End Function
		
		Public Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As System.TypeCode, format As String) As Object
			Try
				' Nothing and an empty string give Nothing rather than an error.
				if(IsNothing(value) OrElse value = System.String.Empty) Then
					Return Nothing
				End If
				Dim d As DateTime = DateParser.ParseDate(value, format)
				If (DataTypes.IsTypeCodeDateTime(outType)) Then
					Return d
				ElseIf (DataTypes.IsTypeCodeString(outType)) Then
					' String output uses DateTime.ToString() with the current culture, not the
					' input format.
					Return d.ToString()
				Else
				    ' Any other outType yields Nothing.
				    Return Nothing
				End If
			Catch e As Exception
				' got here via an exception, not in a normal way
                ' no format could be found - the value is unparsable
                Throw New Exception(RU.GetErrMsg_InvalidColumnValue(columnName))
			End Try
		End Function
	
		Public Overloads shared Function FormatVal(byVal value as object) as string
			return FormatVal(value, DEFAULT_FORMAT)
		End Function
		
		Public Overloads shared Function FormatVal(ByVal value As Object, ByVal format As String) As String
    		Return NumberColumn.FormatVal(value, format)
		End Function
		
        ''' <summary>
        ''' "O" is the round-trip pattern, which keeps the full date, time and offset information.
        ''' </summary>
        Public Shadows Const DEFAULT_FORMAT As String = "O"
	End Class
 
End Namespace
