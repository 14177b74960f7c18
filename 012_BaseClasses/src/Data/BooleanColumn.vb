Option Strict On

Imports System.Globalization

Imports BaseClasses.Data.SqlProvider


Namespace Data


'The Boolean column type
<Serializable()> Public Class BooleanColumn
    Inherits StringColumn

    '
    'default format for boolean.
    '
    Public Shadows Const DEFAULT_FORMAT As String = "Yes,No"

    Public Overrides ReadOnly Property ColumnType() As ColumnTypes
        Get
            Return ColumnTypes.Boolean
        End Get
    End Property

    '
    '   Creates a Boolean column.
    '
    Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal size As Integer, ByVal constraintString As String, ByVal operators As StringOperators, ByVal labelText As String)
        MyBase.New(columnNumber, internalName, columnName, tableDef, size, constraintString, operators, labelText)
        ' The format is "true wording,false wording". The first item is shown for True and the
        ' second for False.
        Me.DisplayFormat = DEFAULT_FORMAT
        Me.ColumnValueType = TypeCode.Boolean
    End Sub

    ''
    '' Creates a new instance of this type of object
    ''
    Public Overrides Function Clone() As Object
        Dim column As New BooleanColumn(Me.Number, Me.InternalName, Me.Name, MyBase.TableDefinition, MyBase.GetSize(), MyBase.GetConstraintString(), MyBase.GetOperators(), "")
        column.InitializePropertiesFromColumn(Me)
        Return column
    End Function

    ''' <summary>
    ''' Input is upper-cased with the invariant culture before it is looked up in these lists.
    ''' </summary>
    Private Shared TrueValues() As String = New String() {"1", "TRUE", "T", "YES", "Y", "ON"}
    Private Shared FalseValues() As String = New String() {"0", "FALSE", "F", "NO", "N", "OFF"}
    Private Function TrueValueOfFormat(ByVal formatString As String) As String
        ' For example, "Yes,No" gives "Yes".
        Dim a() As String = Split(formatString, ",")
        If (a.Length >= 1) Then
            Return a(0)
        End If
        Return ""
    End Function

    Private Function FalseValueOfFormat(ByVal formatString As String) As String
        Dim a() As String = Split(formatString, ",")
        ' A format without a comma has no false wording, so "" is returned.
        If (a.Length > 1) Then
            Return a(1)
        End If
        Return ""
    End Function

    '
    ' Converts Column Values to the native data type of the column.  Valid form inputs are String, Char(), Boolean and Numeric.
    '
    Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
        ' An empty string is treated as null before any parsing is attempted.
        If IsNothing(value) OrElse value.IsEmptyString Then
            Return New ColumnValue()
        End If
		
		If (Not value.IsNull AndAlso Not Me.IsColumnValueNativeFormat(value)) Then
			Try
				If (value.IsValueTypeNumeric()) Then
					' Zero is False and any other number is True, so -1 and 2 are both True.
					If CType(value.Value, Double) = 0 Then
						Return New ColumnValue(False)
					Else
						Return New ColumnValue(True)
					End If
				End If

				Dim s As String = value.ToString.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
				' Text is parsed against DbFormat, so the database wording is accepted in addition
				' to the fixed lists.
				Return Me.ParseValue(s, Me.DbFormat)
			Catch
			End Try
			' Unrecognised or failing input returns Nothing, which IsValidValue reports as
			' invalid.
			Return Nothing
		End If

        Return value
    End Function

    '
    ' Returns False if the value does not represent a valid value in the native type associated with this Column.
    ' A "Null" value is considered valid only if this Column can accommodate null values.
    '
    Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
        ' make an attempt to convert the value to a native type
        Dim cv As ColumnValue = Me.ConvertToNativeFormat(value)
		If IsNothing(cv) Then
			Return False
		End If
		
        If cv.IsNull Then
            Return (Not Me.IsRequired)
        End If
		
		Return True
    End Function

    '
    ' Parse the string into an Object for this column, using the class formatter.  If the string does not parse properly,
    ' Return Nothing.  Nothing or an empty string is always parsed as Nothing.
    ' In the interest of being explicit, to break the ambiguity of precedence between TrueFalseFormat in case of both DisplayFormat and DbFormat
	' being specified, parameter format is always used. The function that calls ParseValue, like HttpAdapter.ControlToColumnValue will specify
	' the correct format
    '
	Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
		' A Nothing format falls back to DisplayFormat. An empty string is kept as given.
		If IsNothing(format) Then
			' if it is H.T.T.P. this.DisplayFormat is never nothing
			format = Me.DisplayFormat
		End If
        ' validate format first
        s = MyBase.ParseValue(s, format).ToString()
        If Not IsNothing(s) Then
            Try
                If Not IsNothing(s) Then
                    s = Utils.StringUtils.InvariantUCase(s)
                    ' The fixed lists are checked before the format wording, so "1" or "no" keep
                    ' their meaning whatever the format says.
                    If Array.IndexOf(TrueValues, s) >= 0 Then
                        Return New ColumnValue(True)
                    End If
                    If Array.IndexOf(FalseValues, s) >= 0 Then
                        Return New ColumnValue(False)
                    End If
                    ' For example, with format "Active,Inactive" the input "inactive" gives False.
                    If Len(format) > 0 Then
                        If s = Utils.StringUtils.InvariantUCase(TrueValueOfFormat(format)) Then
                            Return New ColumnValue(True)
                        End If
                        If s = Utils.StringUtils.InvariantUCase(FalseValueOfFormat(format)) Then
                            Return New ColumnValue(False)
                        End If
                    End If
                End If
            Catch
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
            ' A value matching neither list nor the format gives Nothing, not an exception.
            Return Nothing
        Else
            Return New ColumnValue()
        End If
    End Function

    ' 
    ' Displays the value. True or False. Value is not valid if we can not 
    '
	Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
		If IsNothing(format) Then
			format = Me.DisplayFormat
		End If
        
        If IsNothing(value) OrElse value.IsNull Then
            ' A null is displayed as DefaultValue.
            value = New ColumnValue(Me.DefaultValue)
        End If
		
		Dim cv As ColumnValue = Me.ConvertToNativeFormat(value)
        
		If IsNothing(cv) Then
			Return Nothing
        ElseIf cv.IsNull Then
            Return Nothing
        End If

        ' A blank format falls back to Boolean.ToString, which gives "True" or "False".
        If Len(Trim(format)) > 0 Then
			' some formatting specified so localize it.
            If CType(cv.Value, Boolean) Then
                ' For example, with format "Yes,No", True is shown as "Yes".
                Return TrueValueOfFormat(format)
            Else
                Return FalseValueOfFormat(format)
            End If
        Else
            Return CType(cv.Value, Boolean).ToString()
        End If
	End Function


    ''
    '' Converts a ColumnValue to a database write value
    ''
    Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object

        If IsNothing(value) OrElse value.IsNull Then
            value = New ColumnValue(Me.DefaultValue)
        End If

        Dim cv As ColumnValue = Me.ConvertToNativeFormat(value)
        If Not Me.IsValidValue(cv) Then
            Dim msg As String = BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me)
            Throw New Exception(msg)
        End If

        If IsNothing(cv) OrElse cv.IsNull Then
            Return Nothing
        End If

        Try
            ' The stored type decides the write form. Booleans pass as they are, numbers go
            ' through Convert (True becomes 1), and strings use the DbFormat wording.
            If DataTypes.IsTypeCodeBoolean(Me.DbDataSystemType) Then
                Return cv.Value
            ElseIf DataTypes.IsTypeCodeNumeric(Me.DbDataSystemType) Then
                Return System.Convert.ChangeType(cv.Value, Me.DbDataSystemType)
            ElseIf DataTypes.IsTypeCodeString(Me.DbDataSystemType) Then
                Return Me.FormatValue(cv, Me.DbFormat)
            End If
        Catch
        End Try
        ' A failed conversion or any other stored type writes Nothing.
        Return Nothing
    End Function

    '- ToDatabaseString

    Public Overrides Function ToDatabaseString(ByVal value As ColumnValue, ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As String

        If generationArgs Is Nothing Then
            Throw New ArgumentNullException("generationArgs")
        End If

        Dim adapter As BaseClasses.IRelationalDataAdapter = generationArgs.Adapter
        If adapter Is Nothing Then
            Throw New ArgumentNullException("The adapter is nothing.")
        End If

        Dim encoder As BaseClasses.IAdapterSqlFragmentEncoder = generationArgs.Encoder
        If encoder Is Nothing Then
            Throw New ArgumentNullException("The adapter encoder is nothing.")
        End If

        Dim retStr As String = Me.ToDatabaseStringHelper(value, generationArgs)

        ' Encoding is skipped only for a non-null result on an Access adapter. A Nothing result is
        ' always passed to the encoder.
        If retStr Is Nothing OrElse adapter.AdapterMetaData.AdapterType <> BaseClasses.Data.SqlProvider.AdapterMetaData.SQLAdapterType.Access Then
            retStr = encoder.Encode(retStr, BaseClasses.Data.DataTypes.IsDbTypeUnicodeString(Me.DbDataType), adapter)
        End If

        Return retStr
    End Function

    Private Function ToDatabaseStringHelper(ByVal value As ColumnValue, ByVal generationArgs As BaseClasses.Data.SqlProvider.SqlGenerationArgs) As String

        If IsNothing(value) OrElse value.IsNull Then
            value = New ColumnValue(Me.DefaultValue)
        End If

        Dim cv As ColumnValue = Me.ConvertToNativeFormat(value)
        If Not Me.IsValidValue(cv) Then
            Dim msg As String = BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me)
            Throw New Exception(msg)
        End If

        If IsNothing(cv) OrElse cv.IsNull Then
            Return Nothing
        End If


        Try
            If DataTypes.IsTypeCodeBoolean(Me.DbDataSystemType) Or DataTypes.IsTypeCodeNumeric(Me.DbDataSystemType) Then

                Dim adapter As BaseClasses.IRelationalDataAdapter = generationArgs.Adapter
                Dim encoder As BaseClasses.IAdapterSqlFragmentEncoder = generationArgs.Encoder

                ' The string form of the value is compared case-insensitively with TrueValues, so
                ' Boolean True ("True") matches "TRUE".
                For Each trueVal As String In TrueValues
                    If trueVal.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Equals(cv.ToString().ToUpper(System.Globalization.CultureInfo.InvariantCulture)) Then
                        Return encoder.GetTrueValue(adapter)
                    End If
                Next trueVal

                ' Anything that did not match a true entry is written as the adapter's false
                ' literal.
                Return encoder.GetFalseValue(adapter)
            ElseIf DataTypes.IsTypeCodeString(Me.DbDataSystemType) Then
                Return Me.FormatValue(cv, Me.DbFormat)
            End If
        Catch
        End Try
        Return Nothing
    End Function

    '- ToDatabaseStringHelper

End Class

End Namespace
