' Holds one raw value and converts it on demand into typed forms. The type code is derived from
' the value's runtime type each time it is read. Every To* conversion catches its own exceptions
' and returns a default instead, so a null value and a failed conversion look the same to the
' caller. ToBinary handles Guid, SqlHierarchyId, byte arrays, hex strings and UTF-8 text, and
' ToGuid builds on ToBinary and ToString. Equals needs both the type code and the value to match,
' and the IsValueType* helpers sort values into broad groups by that code.
Namespace Data

    Public Class ColumnValue
        Public Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal value As Object)
                _Value = value
            End Set
        End Property


        ''' <summary>
        ''' Recomputed on every read, so it follows each new assignment to Value. Nothing gives
        ''' Empty, an Integer 5 gives Int32, and a Byte() or Guid gives Object because neither has
        ''' its own TypeCode.
        ''' </summary>
        Public ReadOnly Property ValueType() As TypeCode
            Get
                If IsNothing(_Value) Then Return TypeCode.Empty
                Return System.Type.GetTypeCode(_Value.GetType)
            End Get
        End Property

        Private _Value As Object

        Public ReadOnly Property IsNull() As Boolean
            Get
                Return IsNothing(Value)
            End Get
        End Property

        ''' <summary>
        ''' True only when Value is a String of length zero; Nothing or "  " give False.
        ''' </summary>
        Public ReadOnly Property IsEmptyString() As Boolean
            Get
                Return String.Empty.Equals(Value)
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Stores the object as given, with no conversion and no type check.
        ''' </summary>
        Public Sub New(ByVal o As Object)
            If Not IsNothing(o) Then
                _Value = o
            Else
                _Value = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Explicitly sets the value and value type.
        ''' </summary>
        ''' <param name="o">Input value</param>
        ''' <param name="valueType">Type that the value should be converted to.</param>
        Public Sub New(ByVal o As Object, ByVal valueType As TypeCode)
            If Not IsNothing(o) Then
                ' Converts only when the runtime type code differs from the one requested. For
                ' example, "12" with Int32 becomes 12, while "abc" with Int32 throws inside
                ' ChangeType and leaves the value Nothing.
                If valueType <> System.Type.GetTypeCode(o.GetType) Then
                    Try
                        _Value = Convert.ChangeType(o, valueType)
                    Catch
                        _Value = Nothing
                    End Try
                Else
                    Value = o
                End If
            Else
                _Value = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Shared overload taking BaseColumn arguments. Two Nothing arguments are equal, a Nothing
        ''' first argument is unequal, and otherwise the first column's Equals decides.
        ''' </summary>
        Public Shared Overloads Function Equals(ByVal obj1 As BaseColumn, ByVal obj2 As BaseColumn) As Boolean
            If IsNothing(obj1) AndAlso IsNothing(obj2) Then Return True
            If IsNothing(obj1) Then Return False
            Return obj1.Equals(obj2)
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Try
                If IsNothing(obj) Then Return False
                If Not GetType(ColumnValue).IsInstanceOfType(obj) Then Return False
                Dim objColumnValue As ColumnValue = CType(obj, ColumnValue)
                ' The type code is checked before the value, so Int32 5 and Int64 5 are unequal
                ' even though they hold the same number.
                If Me.ValueType <> objColumnValue.ValueType Then
                    Return False
                End If
                ' Object.Equals compares arrays by reference, so two Byte() values with the same
                ' contents are unequal unless they are the same array.
                If Not Object.Equals(Me.Value, objColumnValue.Value) Then Return False
                Return True
            Catch
                Return False
            End Try
        End Function

        Public Overrides Function GetHashCode() As Integer
            Try
                ' A null value hashes to -1; otherwise the value's own hash is used, so values
                ' that are equal here also share a hash.
                If IsNothing(Value) Then Return -1
                Return Value.GetHashCode
            Catch
                Return -1
            End Try

        End Function


        ''' <summary>
        ''' Convert the internal datatype to a byte array.
        ''' </summary>
        Public Function ToBinary() As Byte()
            ' Returns Nothing rather than an empty array for a null value.
            If IsNull Then Return Nothing
            Try
                Dim s As String
                Dim encoding As System.Text.Encoding

                ' If the ValueType is a object, assume that it's already a byte array
                If Me.ValueType = TypeCode.Object Then

                    ' If we are handed the Guid, need to convert it to a byte array.
                    If TypeOf Me.Value Is Guid Then
                        ' A Guid is turned into its 16-byte array form.
                        Dim guidValue As Guid = CType(Me.Value, Guid)
                        Return guidValue.ToByteArray()
                    ElseIf Me.Value.GetType().Name = "SqlHierarchyId" Then
                        ' SqlHierarchyId is matched by type name rather than by type, and its
                        ' string form is encoded as UTF-8.
                        Return Text.Encoding.UTF8.GetBytes(Me.Value.ToString())
                    End If

                    ' Otherwise, it's already a Byte() array.
                    Return CType(Value, Byte())
                End If

                ' Convert all other values to a byte array.

                ' If the string is empty or starts with "0x", it is treated as a hex string.
                s = Me.ToString
                ' Non-Object values are first formatted with ToString. A string starting with "0x"
                ' goes to the hex parser; anything else is UTF-8 encoded, so Int32 65 becomes "65"
                ' and then the two bytes 0x36 0x35.
                If (Len(s) = 0) OrElse s.StartsWith("0x", StringComparison.InvariantCulture) Then
                    Return BinaryColumn.ParseHexString(s)
                End If

                ' Expecting the string to be encoded in UTF8 format.
                encoding = System.Text.Encoding.UTF8

                Return encoding.GetBytes(s)
            Catch
                ' Any failure returns Nothing, including the Byte() cast of an Object value that
                ' is not a byte array.
                Return Nothing
            End Try
        End Function

        Public Function ToGuid() As Guid

            ' Return Nothing in a Guid function yields the default Guid value; the other To*
            ' methods likewise yield their type's default for a null value.
            If IsNull Then Return Nothing
            Try
                If TypeOf Me.Value Is Guid Then
                    Return CType(Me.Value, Guid)
                ElseIf Me.ValueType = TypeCode.Object Then
                    ' Object values go through ToBinary, so a byte array must hold exactly 16
                    ' bytes; any other length throws and yields the default Guid.
                    Dim byteArray As Byte() = Me.ToBinary
                    Return New Guid(byteArray)

                Else
                    ' All other values are parsed from their string form.
                    Dim s As String = Me.ToString
                    Return New Guid(s)
                End If

            Catch
                Return Nothing
            End Try
        End Function


        Public Function ToBoolean() As Boolean
            If IsNull Then Return Nothing
            Try
                ' Convert.ToBoolean accepts "True" or "false" strings and numeric values, but the
                ' string "1" throws, so it returns False.
                Return Convert.ToBoolean(Value)
            Catch
                Return False
            End Try

        End Function

        Public Function ToByte() As Byte
            If IsNull Then Return Nothing
            Try
                ' A value out of range, such as 300, raises OverflowException and returns 0.
                Return Convert.ToByte(Value)
            Catch
                Return 0
            End Try

        End Function

        Public Function ToChar() As Char
            If IsNull Then Return Nothing
            Try
                ' A one-character string converts; a longer string throws and gives ChrW(0).
                Return Convert.ToChar(Value)
            Catch
                Return ChrW(0)
            End Try
        End Function

        Public Function ToDateTime() As Date
            If IsNull Then Return Nothing
            Try
                ' Strings are parsed with the current culture, and failure yields the default
                ' Date.
                Return Convert.ToDateTime(Value)
            Catch
                Return Nothing
            End Try
        End Function

        Public Function ToDecimal() As Decimal
            If IsNull Then Return Nothing
            Try
                Return Convert.ToDecimal(Value)
            Catch
                Return 0
            End Try
        End Function

        Public Function ToDouble() As Double
            If IsNull Then Return Nothing
            Try
                Return Convert.ToDouble(Value)
            Catch
                Return 0
            End Try
        End Function

        Public Function ToInt16() As Short
            If IsNull Then Return Nothing
            Try
                ' Convert rounds fractional values to the nearest even number, so 2.5 gives 2 and
                ' 3.5 gives 4.
                Return Convert.ToInt16(Value)
            Catch
                Return 0
            End Try
        End Function

        Public Function ToInt32() As Integer
            If IsNull Then Return Nothing
            Try
                Return Convert.ToInt32(Value)
            Catch
                Return 0
            End Try
        End Function

        Public Function ToInt64() As Long
            If IsNull Then Return Nothing
            Try
                Return Convert.ToInt64(Value)
            Catch
                Return 0
            End Try
        End Function

        <CLSCompliant(False)> _
        Public Function ToSByte() As SByte
            If IsNull Then Return Nothing
            Try
                Return Convert.ToSByte(Value)
            Catch
                Return 0
            End Try
        End Function

        Public Function ToSingle() As Single
            If IsNull Then Return Nothing
            Try
                Return Convert.ToSingle(Value)
            Catch
                Return 0
            End Try
        End Function

        Public Overrides Function ToString() As String
            ' Returns Nothing rather than an empty string for a null value. Numbers and dates are
            ' formatted with the current culture.
            If IsNull Then Return Nothing
            Try
                Return Convert.ToString(Value)
            Catch
                Return Nothing
            End Try

        End Function

        <CLSCompliant(False)> _
        Public Function ToUInt16() As UShort
            If IsNull Then Return Nothing
            Try
                Return Convert.ToUInt16(Value)
            Catch
                Return 0
            End Try

        End Function

        <CLSCompliant(False)> _
        Public Function ToUInt32() As UInteger
            If IsNull Then Return Nothing
            Try
                Return Convert.ToUInt32(Value)
            Catch
                Return 0
            End Try
        End Function

        <CLSCompliant(False)> _
        Public Function ToUInt64() As ULong
            If IsNull Then Return Nothing
            Try
                Return Convert.ToUInt64(Value)
            Catch
                Return 0
            End Try
        End Function

        ' Helper functions...

        Public Function IsValueTypeBoolean() As Boolean
            Return ValueType = System.TypeCode.Boolean
        End Function

        Public Function IsValueTypeBinary() As Boolean
            ' True for any value whose type code is Object, including Guid, not only Byte().
            Return ValueType = System.TypeCode.Object
        End Function

        Public Function IsValueTypeNumeric() As Boolean
            ' Char, Boolean and DateTime are excluded; Char is grouped with strings instead.
            Return (ValueType = System.TypeCode.Byte Or _
                ValueType = System.TypeCode.Decimal Or _
                ValueType = System.TypeCode.Double Or _
                ValueType = System.TypeCode.Int16 Or _
                ValueType = System.TypeCode.Int32 Or _
                ValueType = System.TypeCode.Int64 Or _
                ValueType = System.TypeCode.SByte Or _
                ValueType = System.TypeCode.Single Or _
                ValueType = System.TypeCode.UInt16 Or _
                ValueType = System.TypeCode.UInt32 Or _
                ValueType = System.TypeCode.UInt64)
        End Function
        'Decimal	Equivalent to System.Decimal.

        'Double	Equivalent to System.Double.

        'Single	Equivalent to System.Single.

        'Boolean	Equivalent to System.Boolean.

        'String	Equivalent to System.String.

        'DateTime	Equivalent to System.DateTime.

        'Byte	Equivalent to System.Byte.

        'Int16	Equivalent to System.Int16.

        'Int32	Equivalent to System.Int32.


        'Int64	Equivalent to System.Int64.

        'SByte	Equivalent to System.SByte.

        'UInt16	Equivalent to System.UInt16.

        'UInt32	Equivalent to System.UInt32.

        'UInt64	Equivalent to System.UInt64.

        Public Function IsValueTypeDateTime() As Boolean
            Return ValueType = System.TypeCode.DateTime
        End Function

        Public Function IsValueTypeString() As Boolean
            Return ValueType = System.TypeCode.Char _
                Or ValueType = System.TypeCode.String
        End Function
    End Class

End Namespace
