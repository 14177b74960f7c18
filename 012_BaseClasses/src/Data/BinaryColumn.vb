Option Strict On

Imports System.Text
Imports System.Globalization
Imports System.Data
Imports System.Data.Common

Imports BaseClasses.Data.SqlProvider


Namespace Data


'
' Represents the columns that can hold binary values in the form of a byte array.  Binary values can be use to store
' such data as an MD5 digest or to store embedded icon images.
'
<Serializable()> Public Class BinaryColumn
    Inherits BaseColumn

    Public Overrides ReadOnly Property ColumnType() As ColumnTypes
        Get
            Return ColumnTypes.Binary
        End Get
    End Property

    ' <summary>
    '	Creates a Binary column.
    ' </summary>
    Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As BaseClasses.Data.TableDefinition, ByVal labelText As String)
        MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)
        ' Byte arrays have no TypeCode of their own, so the value type is Object.
        Me.ColumnValueType = TypeCode.Object 
    End Sub

    ''
    '' Creates a new instance of this type of object
    ''
    Public Overrides Function Clone() As Object
        Dim column As New BinaryColumn(Me.Number, Me.InternalName, Me.Name, MyBase.TableDefinition, "")
        column.InitializePropertiesFromColumn(Me)
        Return column
    End Function

	Public Overridable Function GetDefaultFileExtension() As String
		Return "bin"
	End Function
	
	'
	' Converts Column Values to the native data type of the column.  Valid form inputs are String, Char(), Boolean and Numeric.
	'
	Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
        If IsNothing(value) Then
            Return New ColumnValue()
        End If

		' Null values and values already in native form skip conversion and are returned unchanged
		' at the end.
		If (Not value.IsNull AndAlso Not Me.IsColumnValueNativeFormat(value)) Then
            ' validator: Returns False if the value does not represent a valid value in the
            ' native type associated with this Column.
            ' A "Null" value is considered valid only if this Column can accommodate null values
            If value.IsEmptyString Then
                ' An empty string becomes a null value, not a zero-length byte array.
                Return New ColumnValue()
            End If
			Try
				Return New ColumnValue(value.ToBinary())
            Catch
                ' A failed conversion returns Nothing rather than throwing. IsValidValue treats
                ' Nothing as invalid, so callers must check for it.
                Return Nothing
            End Try
        End If
        Return value

    End Function

    ''
    ''Returns False if the value does not represent a valid value in the
    ''native type associated with this Column.
    ''A "Null" value is considered valid only if this Column can accommodate null values
    ''
    Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
        ' make an attempt to convert the value to a native type
        Dim cv As ColumnValue = Me.ConvertToNativeFormat(value)
        If IsNothing(cv) Then
            Return False
        End If

        ' A null value is valid only when the column is not required.
        If cv.IsNull Then
            If Me.IsRequired Then
                Return False
            Else
                Return True
            End If
        End If

        Return True
    End Function

    '
    ' Parse the string into an Object for this column, using the class formatter.  If the string does not parse properly,
    ' Return Nothing.
    '
	Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
		' Nothing or an empty string is always parsed as a Nothing
        If IsNothing(s) OrElse s = "" Then
            Return New ColumnValue()
        End If

        Try
            Return Me.ConvertToNativeFormat(New ColumnValue(s))
		Catch
			Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me))
        End Try

    End Function

    ' 
    ' Displays the value.
    '
    Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
        Dim newValue As ColumnValue = Me.ConvertToNativeFormat(value)
        If IsNothing(newValue) OrElse newValue.IsNull Then
            Return Nothing
		End If
		
		Dim retVal As String
		
		' For hierarchyid the original value's string form is shown, not the converted one, and no
		' hex formatting is applied.
		If DbDataType = "hierarchyid" Then
			retVal = value.Value.ToString()
		Else
			' For example, the bytes &H0A,&HFF display as "0x0AFF".
			retVal = BinaryColumn.ToHexString(CType(newValue.Value, Byte()))
		End If
	
        Return retVal
	End Function


    ''
    '' Converts a ColumnValue to a database write value
    ''
    Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object

        ' A null is replaced by DefaultValue before validation. If there is no default and the
        ' column is required, the check below throws.
        If IsNothing(value) OrElse value.IsNull Then
            value = New ColumnValue(DefaultValue)
        End If

        Dim cv As ColumnValue = Me.ConvertToNativeFormat(value)
        If Not Me.IsValidValue(cv) Then
            Dim msg As String = BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me)
            Throw New Exception(msg)
        End If

        If IsNothing(cv) OrElse cv.IsNull Then
            Return Nothing
        End If
		
		If DbDataType = "hierarchyid" Then
			' hierarchyid is written as a string decoded from the bytes with the system default
			' code page.
			Return Encoding.Default.GetString(cv.ToBinary())
		Else
			Return cv.ToBinary()
		End If
		
	End Function

    '
    ' convert a byte array to a hex string
    '
    Public Shared Function ToHexString(ByVal bytes As Byte()) As String
        If IsNothing(bytes) Then
            Return Nothing
        End If
        ' move all bytes to builder.
        Dim builder As New StringBuilder("0x", 2 * bytes.Length + 2)
        For i As Integer = 0 To bytes.Length - 1
            Dim byteString As String = ToByteString(bytes(i))
            builder.Append(byteString)
        Next i
        Return builder.ToString()
    End Function

    '
    ' convert a hex string to a byte array
    '
    Public Shared Function ParseHexString(ByVal s As String) As Byte()
        ' Len of Nothing is 0, so both Nothing and "" return Nothing.
        If Len(s) < 1 Then
            Return Nothing
        End If

        s = s.Trim()

        ' Parity is checked before "0x" is removed. The prefix has two characters, so the result
        ' is the same; "0xABC" throws.
        If Len(s) Mod 2 <> 0 Then
            Throw New ArgumentOutOfRangeException("s", s, Nothing)
        End If

        ' chop off leading 0x
        If (s.StartsWith("0x", StringComparison.InvariantCulture)) Then
            s = s.Substring(2)
        End If

        ' convert the string to a byte array.

        Dim byteArray As Byte() = DirectCast(System.Array.CreateInstance(GetType(Byte), CInt(Math.Round(s.Length / 2))), Byte())
        For i As Integer = 0 To byteArray.Length - 1
            Dim byteString As String = s.Substring(i * 2, 2)
            Dim b As Byte = ParseByteString(byteString)
            byteArray(i) = b
        Next i
        Return byteArray
    End Function

    '
    ' format a byte to hex(2).
    '
    Private Shared Function ToByteString(ByVal b As Byte) As String
        Return b.ToString("X2", CultureInfo.InvariantCulture)
    End Function

    '
    ' convert a hex(2) string to a byte.
    '
    Private Shared Function ParseByteString(ByVal s As String) As Byte
        ' Each pair must be plain hex digits. Any other character makes Byte.Parse throw.
        Return Byte.Parse(s, NumberStyles.AllowHexSpecifier)
    End Function


    '
    ' Parse the string s into the specified outType object.
    '
    Public Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object
        Return ParseVal(columnName, value, outType, Nothing)
    End Function


    '
    '
    ' Parse the string s into the specified outType object with the given format
    '
    Public Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object
        If value Is Nothing Then
            Return Nothing
        End If

        Try
            ' take care of the easy cases first.
            If Len(value) = 0 OrElse value.StartsWith("0x", StringComparison.InvariantCulture) Then
                Return ParseHexString(value)
            End If

            Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
            Return enc.GetBytes(value)
        Catch
            ' we swallow the exception quietly.
        End Try
        ' Any parse failure, such as odd length or a bad digit, ends here as Nothing.
        Return Nothing
    End Function


    '
    ' Format the specified object as a string using the given format.
    '
    Public Shared Function FormatVal(ByVal value As Object) As String
        Return FormatVal(value, Nothing)
    End Function

    '
    ' Format the specified object as a string using the given format.
    '
    Public Shared Function FormatVal(ByVal value As Object, ByVal format As String) As String
        ' The format is ignored. The value must be a Byte() or Nothing, otherwise CType throws.
        Return BinaryColumn.ToHexString(CType(value, Byte()))
    End Function


End Class

End Namespace
