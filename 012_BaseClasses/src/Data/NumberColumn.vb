' Defines a serializable numeric column that reads a "precision.scale" string to decide whether
' its values are Int64, Decimal or Double. It then parses, validates, formats and converts values
' in that type. Text reaches the shared ParseVal through ParseValue; non-text values go through
' ConvertToNativeFormat. IsValidValue checks several things in turn: conversion, an optional list
' of allowed values, a digit-count test and a trial database conversion. ToDatabaseValue calls
' IsValidValue before building the stored object. The allowed values are kept as a serialized
' comma-separated string and reparsed lazily into a list that is not serialized.
Imports BaseClasses.Utils
Imports BaseClasses.Resources
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Data

    ''' <summary>
    ''' Scale picks the value type: 0 gives Int64, a positive scale gives Decimal and MIN_SCALE (-1)
    ''' gives Double. The constructor sets ColumnValueType once, and the Scale setter does not
    ''' change it afterwards.
    ''' </summary>
    <Serializable()> _
    Public Class NumberColumn
        Inherits BaseColumn

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.Number
            End Get
        End Property

        ''' <summary>
        ''' Holds the raw comma-separated list of allowed values; Nothing means no restriction. It
        ''' is serialized, unlike the parsed list, so it is the source from which that list is
        ''' rebuilt.
        ''' </summary>
        Private _ConstraintString As String
        Protected Overridable Function GetConstraintString() As String
            Return _ConstraintString
        End Function

        ''' <summary>
        ''' The string is parsed before anything is stored. A string that fails to parse leaves the
        ''' old string and list in place and is reported as ArgumentOutOfRangeException carrying the
        ''' rejected text. An empty or Nothing value clears only the stored string.
        ''' </summary>
        Protected Overridable Sub SetConstraintString(ByVal value As String)
            If Me.IsReadOnly Then
                Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
            End If
            If Len(value) < 1 Then
                _ConstraintString = Nothing
            Else
                Try
                    _ConstraintValues = ParseConstraintString(value)
                    _ConstraintString = value
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException("value", value, Nothing)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This field is not serialized, so it is Nothing after deserialization until
        ''' GetConstraintValues rebuilds it from _ConstraintString.
        ''' </summary>
        <NonSerialized()> _
        Private _ConstraintValues As ArrayList

        Public Overrides Function GetConstraintValues() As System.Collections.ArrayList

            'this is moved Here from the parse constraint string to allow the changes required to make
            'enum columns work on web pages. On web pages the constraint values are recreated from
            'the query string when the object is created (Not serialized from the viewstate) so they
            'can only be set on the first page load. there is code that checks to see if the constraint
            'values are already set before setting it.
            If IsNothing(_ConstraintValues) Then
                ' With no constraint string, ParseConstraintString returns Nothing, so this stays
                ' Nothing and is reparsed on each call; IsValidValue treats Nothing as no
                ' restriction.
                _ConstraintValues = ParseConstraintString(_ConstraintString)
            End If
            Return _ConstraintValues
        End Function

        ''' <summary>
        ''' Accepts the default format and one escaped-percent format outright and rejects the
        ''' standard percent specifiers. Any other format must pass NumberParser round-trip tests
        ''' chosen by the column's type and scale.
        ''' </summary>
        Public Overrides Function IsValidDisplayFormat(ByVal format As String) As Boolean
            Select Case format
                Case NumberColumn.DEFAULT_FORMAT, ""
                ' The backslash makes the percent sign a literal, so 12.5 displays as "12.5%"
                ' without the multiply-by-100 that the unescaped .NET % specifier applies.
                Case "0.##########\%" 'Most useful percentage format
                Case "P", "p"  'standard percentage symbols are not valid
                    Return False
                Case Else
                    'all other formats must pass RoundTrip test
                    If Not NumberParser.IsValidNumberColumnRoundTripFormat(format, ColumnValueType) Then Return False

                    'test against column scale
                    If Scale > 0 AndAlso Not NumberParser.IsValidDecimalRoundTripFormat(format) Then Return False
                    ' Scale 0 (Int64 columns) needs only the column-type round-trip test above;
                    ' Decimal and Double columns also need the round-trip test for their own type.
                    If Scale < 0 AndAlso Not NumberParser.IsValidDoubleRoundTripFormat(format) Then Return False

                    ' Rejects longer standard percent specifiers such as "P2" or "p0", which the
                    ' one-character case above does not match.
                    If Len(format) > 1 AndAlso NumberParser.IsStandardNumericFormat(format) AndAlso format.IndexOfAny("Pp".ToCharArray) = 0 Then Return False
            End Select
            'Otherwise valid
            Return True
        End Function

        ''' <summary>
        ''' Accepts a wider set than IsValidDisplayFormat: anything valid there, plus any format
        ''' NumberParser accepts as a Decimal or Double format.
        ''' </summary>
        Public Overrides Function IsValidToDisplayStringFormat(ByVal format As String) As Boolean
            If IsValidDisplayFormat(format) Then Return True
            Select Case format
                Case NumberColumn.DEFAULT_FORMAT, ""
                Case "0.##########\%" 'Most useful percentage format
                Case Else
                    If Not NumberParser.IsValidDecimalFormat(format) AndAlso Not NumberParser.IsValidDoubleFormat(format) Then Return False
            End Select
            'Otherwise valid
            Return True
        End Function

        '
        ' Stores the number of digits before and after the decimal, e.g. "9.2"
        '
        Protected Friend Overridable Property Precision() As Short
            Get
                Return _Precision
            End Get
            Set(ByVal Value As Short)
                ' Throws only for values below MIN_PRECISION, that is zero or negative; this
                ' setter makes no read-only check.
                If Value <= MAX_PRECISION AndAlso Value < MIN_PRECISION Then
                    Throw New System.ArgumentOutOfRangeException( _
                      "value", Value, Value & " < " & MIN_PRECISION)
                End If
                _Precision = Value
            End Set
        End Property

        '
        ' Stores the total number of digits displayable, including both digits before and after the decimal
        '
        Protected Friend Overridable Property Scale() As Short
            Get
                Return _Scale
            End Get
            Set(ByVal Value As Short)
                If Me.IsReadOnly Then
                    Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                ' The allowed range runs from MIN_SCALE (-1, the Double marker) to MAX_SCALE.
                ' IsValidValue uses Precision minus Scale as the digits left of the decimal point,
                ' so Scale acts as the count of digits after it.
                If Value > MAX_SCALE Then
                    Throw New System.ArgumentOutOfRangeException( _
                      "value", Value, Value & " > " & MAX_SCALE)
                End If
                If Value < MIN_SCALE Then
                    Throw New System.ArgumentOutOfRangeException( _
                      "value", Value, Value & " < " & MIN_SCALE)
                End If
                _Scale = Value
            End Set
        End Property


        '
        ' Insert spaces to fix scale.
        '
        Protected Friend Overridable Property EnforceScale() As Boolean
            Get
                Return _EnforceScale
            End Get
            Set(ByVal Value As Boolean)
                If Me.IsReadOnly Then
                    Throw New System.InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
                End If
                ' In the code shown, this value is only stored here and copied by Clone.
                _EnforceScale = Value
            End Set
        End Property ' EnforceScale As Boolean

        Public Sub New(ByVal columnNumber As Short, _
                       ByVal internalName As String, _
                       ByVal columnName As String, _
                       ByVal tableDef As TableDefinition, _
                       ByVal precisionScale As String, _
                       ByVal constraintString As String, _
                       ByVal labelText As String)
            MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)
            'set up internal sizing
            Me.Precision = NumberColumn.MAX_PRECISION
            Me.Scale = NumberColumn.MIN_SCALE


            Dim decPrecisionArray() As String
            If Not IsNothing(precisionScale) AndAlso precisionScale.Length > 0 Then
                ' Examples: "9.2" gives Precision 9 and Scale 2 (Decimal); "10" gives Precision 10
                ' and Scale MIN_SCALE (Double); "10.0" gives Scale 0 (Int64). A non-numeric part
                ' makes CType throw out of the constructor.
                decPrecisionArray = Split(precisionScale, ".")
                If decPrecisionArray.Length > 0 Then
                    Me.Precision = CType(decPrecisionArray(0), Short)
                    ' A string with three or more dot-separated parts also falls back to
                    ' MIN_SCALE.
                    If decPrecisionArray.Length = 2 Then
                        Me.Scale = CType(decPrecisionArray(1), Short)
                    Else
                        Me.Scale = NumberColumn.MIN_SCALE
                    End If
                End If
            End If
            ' Int64, Decimal or Double is fixed here from the final Scale; the later parsing and
            ' formatting code branches on this value.
            If Me.Scale = 0 Then
                MyBase.ColumnValueType = TypeCode.Int64
            ElseIf Me.Scale > 0 Then
                MyBase.ColumnValueType = TypeCode.Decimal
            ElseIf Me.Scale < 0 Then
                MyBase.ColumnValueType = TypeCode.Double
            End If

            ' Runs after ColumnValueType is set, and parses the constraint values through
            ' ParseDatabaseValue at this point. An unparsable constraint string makes construction
            ' fail.
            SetConstraintString(constraintString)
            'need to figure out correct display format and in format name.
            Select Case MyBase.ColumnValueType
                Case TypeCode.Double
                    ' "R" is the round-trip specifier, so displayed Doubles parse back to the same
                    ' value; ToDisplayStringFormat is set only for Double columns.
                    Me.DisplayFormat = "R"
                    Me.ToDisplayStringFormat = NumberColumn.DEFAULT_FORMAT
                Case Else
                    Me.DisplayFormat = NumberColumn.DEFAULT_FORMAT
            End Select

        End Sub 'New

        Public Overrides Function Clone() As Object
            Dim newCol As NumberColumn
            Dim precisionScale As String = ""

            ' With Scale -1 this yields "9.-1", which the constructor's Split turns back into
            ' Precision 9 and Scale -1, so the clone gets the same value type.
            precisionScale = Me.Precision.ToString() & "." & Me.Scale.ToString()
            newCol = New NumberColumn(Me.Number, _
                                        Me.InternalName, _
                                        Me.Name, _
                                        Me.TableDefinition, _
                                        precisionScale, _
                                        Me.GetConstraintString(), _
                                        "")
            ' Precision and Scale are reassigned from the source after construction, then
            ' EnforceScale is copied and InitializePropertiesFromColumn receives the source
            ' column.
            newCol.Precision = Me.Precision
            newCol.Scale = Me.Scale
            newCol.EnforceScale = Me.EnforceScale

            newCol.InitializePropertiesFromColumn(Me)

            Return newCol
        End Function

        ''' <summary>
        ''' Splits on commas and converts each piece with ParseDatabaseValue, so "1,2,5" becomes a
        ''' three-item list. Pieces are not trimmed, and any failure propagates to the caller. Empty
        ''' or Nothing input returns Nothing.
        ''' </summary>
        Protected Function ParseConstraintString(ByVal constraintString As String) As System.Collections.ArrayList
            Dim valList As String()
            Dim val As String
            Dim retVal As Object
            If Len(constraintString) > 0 Then
                Try
                    valList = Split(constraintString, ",")
                    Dim retList As New ArrayList(valList.Length)
                    For Each val In valList
                        retVal = ParseDatabaseValue(val)
                        retList.Add(retVal)
                    Next
                    Return retList
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                Return Nothing
            End If

        End Function
        ' ConvertToNativeFormat
        '
        '   Given a value of an unknown type, returns an object converted to
        '   the column's native data type.
        '
        '
        Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue

            Dim result As ColumnValue
            If IsNothing(value) Then
                Return Nothing
            End If

            'Already of the proper type and value
            If value.IsNull OrElse Me.IsColumnValueNativeFormat(value) Then
                ' Returns the same instance, not a new one, for nulls and for values already in
                ' the column's type.
                Return value
            End If
            If value.IsEmptyString Then
                ' An empty string becomes a ColumnValue wrapping Nothing, not zero.
                Return New ColumnValue(Nothing)
            End If

            ' Numeric and Boolean values go through Convert.ChangeType. True becomes 1, and a
            ' Double 2.5 becomes Int64 2 because that conversion rounds half to even. An overflow
            ' yields Nothing rather than an exception.
            If value.IsValueTypeNumeric() Or value.IsValueTypeBoolean() Then
                'value is a primitive numeric or boolean value
                Try
                    Dim changedVal As Object = Convert.ChangeType(value.Value, Me.ColumnValueType)
                    result = New ColumnValue(changedVal, Me.ColumnValueType)
                Catch ex As Exception
                    result = Nothing
                End Try
            Else
                ' Everything else is parsed as text in DbFormat; unlike the numeric branch, bad
                ' text throws from ParseValue.
                Return ParseValue(value.ToString, Me.DbFormat)
            End If

            Return result

        End Function

        ''' <summary>
        ''' Valid means all of these hold: the value converts without error, it is null only if the
        ''' column is not required, it appears in the constraint values when there are any, it fits
        ''' the digit limits, and it converts to a non-Nothing database value.
        ''' </summary>
        Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean

            Dim nativeValue As ColumnValue = Nothing

            Try
                nativeValue = Me.ConvertToNativeFormat(value)
            Catch ex As Exception
                'Squash
                Return False

            End Try

            If IsNothing(nativeValue) Then Return False

            'Technically a null value is always valid for a value type if the column is not required.
            If nativeValue.IsNull Then
                Return Not Me.IsRequired
            End If

            Dim enumerator As ArrayList = Me.GetConstraintValues()
            If Not IsNothing(enumerator) Then
                ' ArrayList.Contains compares with Equals, so each listed item must equal the
                ' converted ColumnValue.
                If Not enumerator.Contains(nativeValue) Then Return False
            End If

            Dim compValue As ColumnValue = nativeValue

            'Check decimal values for length
            If Me.Scale >= 0 Then
                Try
                    Dim prec As Integer = CInt(Me.Precision)
                    Dim sc As Integer = CInt(Me.Scale)
                    If sc >= 0 Then
                        prec = prec - sc
                        sc = -1
                    End If
                    If TypeOf (compValue.Value) Is Decimal Then
                        Dim decVal As Decimal = CType(compValue.Value, Decimal)
                        If Not NumberParser.IsValidFixedPoint(decVal, prec, sc) Then
                            Return False
                        End If
                    ElseIf TypeOf (compValue.Value) Is Double Then
                        Dim dblVal As Double = CType(compValue.Value, Double)
                        If Not NumberParser.IsValidFixedPoint(dblVal, prec, sc) Then
                            Return False
                        End If
                    ElseIf TypeOf (compValue.Value) Is Int64 Then
                        Dim int64Val As Long = CType(compValue.Value, Long)
                        If Not NumberParser.IsValidFixedPoint(int64Val, prec, sc) Then
                            Return False
                        End If
                    End If
                Catch ex As Exception
                    Return False
                End Try
            End If

            'Now check that the value can convert to the DbData.

            If Not nativeValue.IsNull Then
                Try 'to convert from Native format (probably Decimal) to sql Decimal
                    ' A Nothing from the helper marks the value invalid, including a Nothing
                    ' caused by a conversion failure that the helper squashed.
                    Dim databaseValue As Object = ToDatabaseValueHelper(nativeValue)
                    If IsNothing(databaseValue) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            End If
            Return True

        End Function

        '
        ' Given a string, parse out a value according to the column's data type
        '

        Public Overrides Function ParseValue(ByVal s As String, _
                                             ByVal format As String) As ColumnValue
            Try
                'If a format is not spcefied then use the DisplayFormat.
                If IsNothing(format) Then format = Me.DisplayFormat
                'This can happen for example if the user hits return in the number textbox in the web search form without
                'entering an actual string value.
                If IsNothing(s) OrElse s = "" Then
                    ' Empty input gives a ColumnValue wrapping Nothing, not an error.
                    Return New ColumnValue(Nothing)
                End If
                Dim result As Object = ParseVal(Me.InternalName, s, Me.ColumnValueType, format)
                ' A result type other than Int64, Decimal or Double yields Nothing. Any exception
                ' is replaced by the column's generic invalid-value message, and the original
                ' detail is dropped.
                If result Is Nothing Then Return Nothing
                If TypeOf (result) Is Int64 Then
                    Return New ColumnValue(result, System.TypeCode.Int64)
                ElseIf TypeOf (result) Is Decimal Then
                    Return New ColumnValue(result, System.TypeCode.Decimal)
                ElseIf TypeOf (result) Is Double Then
                    Return New ColumnValue(result, System.TypeCode.Double)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw New Exception(RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
        End Function 'ParseValue

        '
        ' Format the value according to the column's data type
        '
        Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As [String]) As [String]

            If IsNothing(format) Then format = Me.DisplayFormat

            ' Null or blank input is replaced by the column default before formatting; if the
            ' default also converts to null, the result is Nothing.
            If IsNothing(value) OrElse value.IsNull OrElse value.ToString = "" Then
                value = New ColumnValue(Me.DefaultValue)
            End If

            Dim nativeValue As ColumnValue = Me.ConvertToNativeFormat(value)
            If IsNothing(nativeValue) Then Return Nothing
            If Not nativeValue.IsNull Then
                If Me.ColumnValueType() = TypeCode.Int64 Then
                    Dim longValue As Long = CType(nativeValue.Value, Long)
                    ' ToString uses the current thread culture, so group and decimal separators
                    ' follow that culture.
                    Return longValue.ToString(format)
                ElseIf Me.ColumnValueType() = TypeCode.Decimal Then
                    Dim decValue As Decimal = CType(nativeValue.Value, Decimal)
                    Return decValue.ToString(format)
                ElseIf Me.ColumnValueType() = TypeCode.Double Then
                    Dim doubleValue As Double = CType(nativeValue.Value, Double)
                    Return doubleValue.ToString(format)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Function

        '
        ' Given a value, convert it to a value that can be stored in the database.
        '
        Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object

            'Use the column's default value for nulls
            If IsNothing(value) OrElse value.IsNull Then
                value = New ColumnValue(Me.DefaultValue)
            End If

            ' IsValidValue converts this value again. A Nothing here, from a failed numeric
            ' conversion, also fails validation and so throws.
            Dim nativeValue As ColumnValue = Me.ConvertToNativeFormat(value)

            'If not valid, throw an exception
            If Not Me.IsValidValue(nativeValue) Then
                Dim msg As String = RU.GetErrMsg_InvalidColumnValue(Me)
                Throw New Exception(msg)
            End If

            'At this point nativeValue is always non-Nothing and a valid representation of the value

            Return ToDatabaseValueHelper(nativeValue)

        End Function

        ''' <summary>
        ''' Chooses the output by the database type, not the column type. Numeric database types get
        ''' Convert.ChangeType, string types get text in DbFormat, and other types get Nothing. Any
        ''' exception also gives Nothing.
        ''' </summary>
        Private Function ToDatabaseValueHelper(ByVal nativeValue As ColumnValue) As Object

            'We will treat null as a primitive null and nto as a zero or blank string.
            If nativeValue.IsNull Then Return Nothing

            Try

                'Numeric datasystemTypes
                If DataTypes.IsTypeCodeNumeric(Me.DbDataSystemType) Then

                    Dim newValue As Object = Convert.ChangeType(nativeValue.Value, Me.DbDataSystemType)
                    Return newValue

                ElseIf DataTypes.IsTypeCodeString(Me.DbDataSystemType) Then

                    ' For a string database type, Decimal 12.5 with a DbFormat of "0.00" is
                    ' returned as "12.50" in a culture that uses a dot as decimal separator.
                    Select Case nativeValue.ValueType

                        'format hte value before converting to sql type. eventhough the client and server may use different formats.
                        Case TypeCode.Int64
                            Dim longValue As Long = CType(nativeValue.Value, Long)
                            Return longValue.ToString(Me.DbFormat)
                        Case TypeCode.Decimal
                            Dim decValue As Decimal = CType(nativeValue.Value, Decimal)
                            Return decValue.ToString(Me.DbFormat)
                        Case TypeCode.Double
                            Dim dblValue As Double = CType(nativeValue.Value, Double)
                            Return dblValue.ToString(Me.DbFormat)
                        Case Else
                            Return Nothing
                    End Select
                Else
                    Return Nothing
                End If
            Catch
                'squash
            End Try

            Return Nothing

        End Function

        ''' <summary>
        ''' With no format, the NumberParser step is skipped and only the culture-based CDec or CDbl
        ''' conversion below runs.
        ''' </summary>
        Public Shared Function ParseVal(ByVal columnName As String, _
                                        ByVal value As String, _
                                        ByVal outType As TypeCode) As Object
            Return ParseVal(columnName, value, outType, Nothing)
        End Function


        ''' <summary>
        ''' Cleans the text of currency and percent markers, tries a format-aware parse with
        ''' NumberParser, and falls back to culture-based conversion. Integer targets are rounded
        ''' from a Decimal.
        ''' </summary>
        Public Shared Function ParseVal(ByVal columnName As String, _
                                        ByVal value As String, _
                                        ByVal outType As TypeCode, _
                                        ByVal format As String) As Object

            Try

                Dim useExponential As Boolean
                Dim i As Integer
                Dim num As Integer
                Dim asChr As Char
                Dim prefix As String
                Dim suffix As String
                ' The character class allows currency symbols, percent, backslash, spaces,
                ' asterisk, digits, plus, minus, dots and commas; only a string containing
                ' something else enters this block.
                If Regex.IsMatch(value, "[^\p{Sc}%\\  *0-9\+\-\.\,]") Then
                    Dim currencySymbol As String = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencySymbol
                    num = 0
                    value = value.Trim()
                    ' Counts the non-space characters before the first occurrence of the culture's
                    ' currency symbol; the count is made only for one-character symbols.
                    If Not IsNothing(currencySymbol) AndAlso currencySymbol <> "" AndAlso currencySymbol.Length = 1 AndAlso Not String.IsNullOrEmpty(value) Then

                        For Each asChr In value
                            If asChr <> " " Then

                                If asChr = currencySymbol Then
                                    Exit For
                                Else
                                    num = num + 1
                                End If
                            End If
                        Next
                    End If
                    ' The value is accepted only when the symbol leads, with nothing but spaces
                    ' before it, or trails, and the remaining text has no disallowed characters.
                    ' Otherwise the column's invalid-value message is thrown.
                    If value.StartsWith(currencySymbol) AndAlso num < 1 Then
                        prefix = value.Substring(currencySymbol.Length)
                        If Regex.IsMatch(prefix, "[^%\\  *0-9\+\-\.\,]") Then
                            Throw New Exception(RU.GetErrMsg_InvalidColumnValue(columnName))
                        End If
                    ElseIf value.EndsWith(currencySymbol) Then
                        suffix = value.Substring(0, value.Length - currencySymbol.Length)
                        If Regex.IsMatch(suffix, "[^%\\  *0-9\+\-\.\,]") Then
                            Throw New Exception(RU.GetErrMsg_InvalidColumnValue(columnName))
                        End If
                    Else
                        Throw New Exception(RU.GetErrMsg_InvalidColumnValue(columnName))
                    End If
                End If
                ' A percent sign counts only after the first character, so "%5" is not treated as
                ' a percentage.
                useExponential = value.IndexOf("%") > 0
                Dim values() As String = Split(value, " ")

                Dim currValue As String

                For Each currValue In values

                    Dim sb As New StringBuilder
                    For i = 0 To value.Length - 1
                        If Char.IsDigit(value.Chars(i)) OrElse value.Chars(i) = "." OrElse value.Chars(i) = "," OrElse value.Chars(i) = "-" Then
                            sb.Append(value.Chars(i))
                        End If
                    Next

                    Try
                        Decimal.Parse(sb.ToString())
                        value = sb.ToString()
                        Exit For

                    Catch ex As Exception
                        sb.Remove(0, sb.Length)
                    End Try
                Next


                ' Example: "12.5%" is reduced to "12.5" by the digit filter above and divided by
                ' 100 here, giving "0.125". Percent signs are also removed from the format so
                ' NumberParser does not expect them.
                If useExponential Then

                    If Not format Is Nothing Then
                        format = format.Replace("\%", "")
                        format = format.Replace("%", "")
                    End If

                    If Not value Is Nothing AndAlso value.Length > 0 Then

                        value = System.Decimal.Divide(Decimal.Parse(value), 100D).ToString()

                    End If
                End If


                ' The format-based parse runs first; any failure in it is squashed, and control
                ' falls through to the culture-based conversion below.
                If Len(format) > 0 Then
                    Try
                        Select Case outType
                            Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.String
                                Dim pInt64 As Decimal = NumberParser.ParseDecimal(value, format)
                                If IsNothing(pInt64) Then Exit Select
                                ' Integer targets are rounded with Decimal.Round, which rounds
                                ' half to even: 2.5 gives 2 and 3.5 gives 4. A String target
                                ' receives the rounded integer as text.
                                Dim pInt64R As Long = Decimal.ToInt64(Decimal.Round(pInt64, 0))
                                If outType = TypeCode.Int64 Then
                                    Return pInt64R
                                ElseIf outType = TypeCode.String Then
                                    Return pInt64R.ToString
                                Else
                                    Return Convert.ChangeType(pInt64R, outType)
                                End If
                            Case TypeCode.Decimal
                                Dim pDecim As Decimal = NumberParser.ParseDecimal(value, format)
                                Return pDecim
                            Case TypeCode.Double
                                Dim pDouble As Double = NumberParser.ParseDouble(value, format)
                                Return pDouble
                            Case TypeCode.Single
                                Dim pSingle As Double = NumberParser.ParseDouble(value, format)
                                Return CType(pSingle, Single)
                        End Select
                    Catch
                        'squash
                    End Try
                End If

                ' This fallback uses CDec or CDbl, which follow the current culture; an unparsable
                ' string throws and is rewrapped below.
                Select Case outType
                    Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.String
                        Dim pInt64 As Decimal = CDec(value)
                        Dim pInt64R As Long = Decimal.ToInt64(Decimal.Round(pInt64, 0))
                        If outType = TypeCode.Int64 Then
                            Return pInt64R
                        ElseIf outType = TypeCode.String Then
                            Return pInt64R.ToString
                        Else
                            Return Convert.ChangeType(pInt64R, outType)
                        End If
                    Case TypeCode.Decimal
                        Dim pDecimal As Decimal = CDec(value)
                        Return pDecimal
                    Case TypeCode.Double
                        Dim pDouble As Double = CDbl(value)
                        Return pDouble
                    Case TypeCode.Single
                        Dim pSingle As Double = CDbl(value)
                        Return CType(pSingle, Single)
                    Case Else
                        Return Nothing
                End Select

            Catch ex As Exception
                ' Every failure, including an overflow in Decimal.ToInt64 or Convert.ChangeType,
                ' surfaces as the same invalid-value message for columnName.
                Throw New Exception(RU.GetErrMsg_InvalidColumnValue(columnName))
            End Try
        End Function

        Public Shared Function FormatVal( _
          ByVal value As Object) As String

            Return FormatVal(value, Nothing)
        End Function

        ''' <summary>
        ''' A string is first parsed with StringUtils.ParseDecimal; if that yields nothing, the
        ''' original string is returned untouched. Double quotes are stripped from the format before
        ''' it is placed inside a composite format.
        ''' </summary>
        Public Shared Function FormatVal( _
          ByVal value As Object, _
          ByVal format As String) As String

            If value Is Nothing Then
                Return Nothing
            End If

            Dim fmt As String = Nothing
            If Not format Is Nothing Then
                fmt = format.Replace("""", "")
            End If

            Dim pvalue As Object = Nothing

            If TypeOf (value) Is String Then

                Try
                    pvalue = StringUtils.ParseDecimal( _
                      CType(value, String), _
                      fmt)
                Catch ex As Exception
                    'squash
                End Try

                If pvalue Is Nothing Then
                    Return CType(value, String)
                End If
            Else
                pvalue = value
            End If

            If fmt Is Nothing Then

                Return String.Format("{0}", pvalue)

            Else
                ' Example: value 1234.5 with format "N2" builds "{0:N2}", which gives "1,234.50"
                ' under a culture that uses comma grouping.
                Return String.Format("{0:" + fmt + "}", pvalue)
            End If

        End Function


        ' Just use system numeric constants
        Public Shared ReadOnly MAX_PRECISION As Short = _
          System.Data.SqlTypes.SqlDecimal.MaxPrecision
        Public Shared ReadOnly MIN_PRECISION As Short = 1
        Public Shared ReadOnly MAX_SCALE As Short = _
          System.Data.SqlTypes.SqlDecimal.MaxScale
        ''' <summary>
        ''' Throughout the class, a scale of -1 marks a floating-point column stored as Double.
        ''' </summary>
        Public Shared ReadOnly MIN_SCALE As Short = -1

        Private _Precision As Short
        Private _Scale As Short
        ''' <summary>
        ''' Defaults to False; the constructor never sets it, so only Clone or a direct assignment
        ''' changes it.
        ''' </summary>
        Private _EnforceScale As Boolean = False

        ''' <summary>
        ''' An empty format makes ToString use general formatting. This shared field hides the base
        ''' class member of the same name, so references through NumberColumn read this value.
        ''' </summary>
        Public Shadows Shared DEFAULT_FORMAT As String = ""
    End Class

End Namespace
