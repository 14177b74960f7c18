Option Strict On
Option Explicit On


Namespace Data
    ''' <summary>
    ''' This class contains various utility methods to parse numbers from formatted strings.
    '''	</summary>
    Public Class NumberParser

        ''' <summary>
        ''' There are only shared members, and the private constructor prevents instances.
        ''' </summary>
        Private Sub New()
        End Sub 'New


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Given a formatted number, this method will return a long integer.
        ''' </summary>
        ''' <param name="formattedNumber">The formatted number</param>
        ''' <returns>A long integer.</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function ParseInteger(ByVal formattedNumber As String) As Long
            Return ParseInteger(formattedNumber, Nothing)
        End Function 'ParseInteger


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Given a formatted number and a format string, this method will return a long integer.
        ''' </summary>
        ''' <param name="formattedNumber">The formatted number</param>
        ''' <param name="formatString">The format string</param>
        ''' <returns>A long integer.</returns>
        ''' <remarks>
        ''' If format string is null, then you must use General Number "G" format.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function ParseInteger(ByVal formattedNumber As String, ByVal formatString As String) As Long
            ' The helper calls IndexOf on the text, so Nothing is rejected here first.
            If IsNothing(formattedNumber) Then
                Throw New ArgumentNullException("formattedNumber")
            End If
            If Not IsValidIntegerFormat(formatString) Then
                Throw New ArgumentOutOfRangeException("formatString", formatString, Nothing)
            End If

            Return ParseIntegerHelper(formattedNumber, formatString)
        End Function 'ParseInteger


        ''' <summary>
        ''' This is shared by ParseInteger and by the round-trip check, which calls it without the
        ''' public argument checks.
        ''' </summary>
        Private Shared Function ParseIntegerHelper(ByVal formattedNumber As String, ByVal formatString As String) As Long
            ' Only the culture's decimal separator is looked for, and only when every digit after it is zero:
            ' "1,234.00" becomes "1,234", while "12.50" is left whole. This runs before every
            ' branch below. That is what lets the Integer-style parse in the custom branch accept
            ' text such as "123,456.00".
            Dim decimalSeparator As String = Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
            Dim index As Integer = formattedNumber.IndexOf(decimalSeparator)
            ' CommonStringFormattingXXX methods adds an unnecessary .00 at the end,
            ' so, strip it off.
            If index >= 0 AndAlso (formattedNumber.Substring(index + decimalSeparator.Length).Replace("0", "") = "") Then
                formattedNumber = formattedNumber.Substring(0, index)
                ' Text such as ".00" or "-.00" leaves nothing or a lone minus sign, which no
                ' parser accepts, so it becomes zero.
                If formattedNumber = "" OrElse formattedNumber = "-" Then
                    formattedNumber = "0"
                End If
            End If
            ' General Number "G" format.
            If formatString = "" AndAlso IsNumeric(formattedNumber) Then
                ' A period still present here means a nonzero fraction survived the strip above,
                ' so the value is rounded rather than rejected. Decimal.Round rounds half to even,
                ' so "2.5" gives 2 and "3.5" gives 4.
                If formattedNumber.IndexOf(".") >= 0 Then
                    Dim n As Decimal
                    n = ParseDecimal(formattedNumber, "")
                    Return CType(Decimal.Round(n, 0), Int64)
                Else
                    ' Number style accepts group separators and a leading or trailing sign, so
                    ' "1,234" gives 1234.
                    Return Long.Parse(formattedNumber, Globalization.NumberStyles.Number)
                End If
            End If

            If IsStandardNumericFormat(formatString) Then
                ' This is reached with an empty or missing format only when IsNumeric rejected the
                ' text. In Visual Basic, Nothing equals "", so both cases land here.
                If formatString = "" Then
                    Return Long.Parse(formattedNumber)
                End If

                ' Only the first character selects the parser; a precision suffix such as the 2 in
                ' "N2" is ignored.
                Dim formatType As String = formatString.Substring(0, 1)
                If formatType = "C" OrElse formatType = "c" Then
                    ' Regional Settings / Currency / <Negative Text> and <Negative Values> 
                    ' like "($1)" cause problems, so, let us discard " ".
                    formattedNumber = formattedNumber.Replace("- ", "-")
                    ' Only a literal dollar sign loses a following space. NumberStyles.Currency
                    ' then accepts the current culture's symbol, parentheses and group separators.
                    formattedNumber = formattedNumber.Replace("$ ", "$")
                    Return Long.Parse(formattedNumber, Globalization.NumberStyles.Currency)
                ElseIf formatType = "E" OrElse formatType = "e" Then
                    Return Long.Parse(formattedNumber, Globalization.NumberStyles.Number Or Globalization.NumberStyles.AllowExponent)
                ElseIf formatType = "F" OrElse formatType = "f" OrElse formatType = "G" OrElse formatType = "g" OrElse formatType = "N" OrElse formatType = "n" Then
                    Return Long.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "P" OrElse formatType = "p" Then
                    ' The percent symbol comes from the current culture, and only its first
                    ' occurrence is removed.
                    Dim pct As String = Globalization.NumberFormatInfo.CurrentInfo.PercentSymbol
                    ' Case-sensitive 
                    index = formattedNumber.IndexOf(pct)
                    If index >= 0 Then
                        formattedNumber = formattedNumber.Substring(0, index) + formattedNumber.Substring(index + pct.Length)
                    End If
                    ' CommonStringFormattingXXX methods adds an unnecessary .00 at the end,
                    ' so, strip it off.
                    index = formattedNumber.IndexOf(decimalSeparator)
                    If index >= 0 AndAlso (formattedNumber.Substring(index + decimalSeparator.Length).Replace("0", "") = "") Then
                        formattedNumber = formattedNumber.Substring(0, index)
                    End If

                    ' This is parsed as Int64, matching the Long the method returns.
                    Dim n As Int64
                    n = Int64.Parse(formattedNumber, Globalization.NumberStyles.Number)
                    ' See if we lose precision in the division below. 
                    If CDec(0.01 * n) = CLng(0.01 * n) Then
                        ' Only a whole result is returned. For example, "12,300 %" gives 123 and
                        ' passes. "150 %" gives 1.5, which CLng rounds to 2, so the two sides
                        ' differ and the text is rejected.
                        Return CLng(0.01 * n)
                    Else
                        Throw New ArgumentOutOfRangeException("formattedNumber", formattedNumber, Resources.RU.GetErrMsg(Resources.RU.ErrRes.MustBeNumeric_Int))
                    End If
                ElseIf formatType = "R" OrElse formatType = "r" Then
                    Return Long.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "D" OrElse formatType = "d" Then
                    Return Long.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "X" OrElse formatType = "x" Then
                    ' HexNumber allows no sign and no "0x" prefix; "1E240" gives 123456.
                    Return Long.Parse(formattedNumber, Globalization.NumberStyles.HexNumber)
                Else
                    ' This is reached for any other letter that passed IsStandardNumericFormat.
                    Throw New ArgumentOutOfRangeException("formatString", formatString, Nothing)
                End If
            Else
                ' For custom formats, everything except exponent letters, signs, digits and the
                ' currency decimal separator is dropped. Group separators and currency and percent
                ' symbols therefore disappear before parsing. The decimal separator is taken from
                ' the currency settings whatever the format is.
                Dim numericFormatTypeChars As String = "eE+-1234567890" + Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator
                formattedNumber = Utils.StringUtils.RemoveInvalidCharsFromString(numericFormatTypeChars.ToCharArray, formattedNumber)
                ' Text that kept no characters at all is read as zero.
                If formattedNumber = "" Then formattedNumber = "0"

                Dim n As Int64
                If formattedNumber.IndexOfAny("eE".ToCharArray) >= 0 Then
                    n = Int64.Parse(formattedNumber, Globalization.NumberStyles.AllowExponent Or Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowTrailingWhite)
                Else
                    ' A decimal separator is allowed, so a zero fraction kept by the filter, as in
                    ' "1200.00%", parses, while a nonzero fraction throws OverflowException.
                    n = Int64.Parse(formattedNumber, Globalization.NumberStyles.Integer Or Globalization.NumberStyles.AllowDecimalPoint)
                End If

                ' The displayed figure is 100 times the value, so it is scaled back.
                ' Convert.ToInt64 rounds half to even: 1250 gives 12 and 1350 gives 14.
                If IsCustomPercentageFormat(formatString) Then 'e.g. "#0.00%"
                    n = Convert.ToInt64(0.01D * CDec(n))
                End If

                Return n
            End If
        End Function 'ParseIntegerHelper


        ''' <summary>
        ''' This is true whenever the format contains a percent sign anywhere, including inside a
        ''' quoted literal or another section.
        ''' </summary>
        Private Shared Function IsCustomPercentageFormat(ByVal formatString As String) As Boolean
            If Len(formatString) < 1 Then Return False
            If formatString.IndexOf("%"c) >= 0 Then Return True
            Return False
        End Function 'IsCustomPercentageFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Given a formatted number, this method will return a decimal.
        ''' </summary>
        ''' <param name="formattedNumber">The formatted number</param>
        ''' <returns>A decimal.</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function ParseDecimal(ByVal formattedNumber As String) As Decimal
            Return ParseDecimal(formattedNumber, Nothing)
        End Function 'ParseDecimal


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Given a formatted number and a format string, this method will return a decimal.
        ''' </summary>
        ''' <param name="formattedNumber">The formatted number</param>
        ''' <param name="formatString">The format string</param>
        ''' <returns>A decimal.</returns>
        ''' <remarks>
        ''' If format string is null, then you must use General Number "G" format.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function ParseDecimal(ByVal formattedNumber As String, ByVal formatString As String) As Decimal
            If IsNothing(formattedNumber) Then
                Throw New ArgumentNullException("formattedNumber")
            End If
            If Not IsValidDecimalFormat(formatString) Then
                Throw New ArgumentOutOfRangeException("formatString", formatString, Nothing)
            End If

            Return ParseDecimalHelper(formattedNumber, formatString)
        End Function 'ParseDecimal


        ''' <summary>
        ''' This uses the same dispatch as ParseIntegerHelper but without the trailing-zero strip.
        ''' </summary>
        Private Shared Function ParseDecimalHelper(ByVal formattedNumber As String, ByVal formatString As String) As Decimal
            ' General Number "G" format.
            If formatString = "" AndAlso IsNumeric(formattedNumber) Then Return Decimal.Parse(formattedNumber)

            If IsStandardNumericFormat(formatString) Then
                If formatString = "" Then
                    Return Decimal.Parse(formattedNumber)
                End If

                Dim formatType As String = formatString.Substring(0, 1)
                If formatType = "C" OrElse formatType = "c" Then
                    ' Regional Settings / Currency / <Negative Text> and <Negative Values> 
                    ' like "($1)" cause problems, so, let us discard " ".
                    formattedNumber = formattedNumber.Replace("- ", "-")
                    formattedNumber = formattedNumber.Replace("$ ", "$")
                    Return Decimal.Parse(formattedNumber, Globalization.NumberStyles.Currency)
                ElseIf formatType = "E" OrElse formatType = "e" OrElse formatType = "F" OrElse formatType = "f" OrElse formatType = "G" OrElse formatType = "g" Then
                    Return Decimal.Parse(formattedNumber, Globalization.NumberStyles.Float)
                ElseIf formatType = "N" OrElse formatType = "n" Then
                    Return Decimal.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "P" OrElse formatType = "p" Then
                    Dim pct As String = Globalization.NumberFormatInfo.CurrentInfo.PercentSymbol
                    ' Case-sensitive 
                    Dim index As Integer = formattedNumber.IndexOf(pct)
                    If index >= 0 Then
                        formattedNumber = formattedNumber.Substring(0, index) + formattedNumber.Substring(index + pct.Length)
                    End If
                    ' Scaling is exact in Decimal: "12.5 %" gives 0.125.
                    Return 0.01D * Decimal.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "R" OrElse formatType = "r" Then
                    Return Decimal.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "D" OrElse formatType = "d" Then
                    Return Decimal.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "X" OrElse formatType = "x" Then
                    ' The text is parsed as a Long and widened to Decimal, so hex text beyond the
                    ' Long range throws OverflowException.
                    Return Long.Parse(formattedNumber, Globalization.NumberStyles.HexNumber)
                Else
                    Throw New ArgumentOutOfRangeException("formatString", formatString, Nothing)
                End If
            Else
                Dim numericFormatTypeChars As String = "eE+-1234567890" + Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator
                formattedNumber = Utils.StringUtils.RemoveInvalidCharsFromString(numericFormatTypeChars.ToCharArray, formattedNumber)

                ' Unlike the integer path, there is no zero fallback here. Text with nothing left
                ' after filtering makes Decimal.Parse throw FormatException.
                Dim n As Decimal
                If formattedNumber.IndexOfAny("eE".ToCharArray) >= 0 Then
                    ' An exponent needs Float style, which allows a decimal point but not group
                    ' separators; those were already removed above.
                    n = Decimal.Parse(formattedNumber, Globalization.NumberStyles.Float)
                Else
                    n = Decimal.Parse(formattedNumber, Globalization.NumberStyles.Number)
                End If

                If IsCustomPercentageFormat(formatString) Then 'e.g. "#0.00%"
                    n = 0.01D * n
                End If

                Return n
            End If
        End Function 'ParseDecimalHelper


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Given a formatted number, this method will return a double.
        ''' </summary>
        ''' <param name="formattedNumber">The formatted number</param>
        ''' <returns>A double.</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function ParseDouble(ByVal formattedNumber As String) As Double
            Return ParseDouble(formattedNumber, Nothing)
        End Function 'ParseDouble


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Given a formatted number and a format string, this method will return a double.
        ''' </summary>
        ''' <param name="formattedNumber">The formatted number</param>
        ''' <param name="formatString">The format string</param>
        ''' <returns>A double.</returns>
        ''' <remarks>
        ''' If format string is null, then you must use General Number "G" format.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function ParseDouble(ByVal formattedNumber As String, ByVal formatString As String) As Double
            If IsNothing(formattedNumber) Then
                Throw New ArgumentNullException("formattedNumber")
            End If
            ' This validates against Double samples, so specifiers that Double can format are
            ' accepted.
            If Not IsValidDoubleFormat(formatString) Then
                Throw New ArgumentOutOfRangeException("formatString", formatString, Nothing)
            End If

            Return ParseDoubleHelper(formattedNumber, formatString)
        End Function 'ParseDouble


        Private Shared Function ParseDoubleHelper(ByVal formattedNumber As String, ByVal formatString As String) As Double
            ' General Number "G" format.
            If formatString = "" AndAlso IsNumeric(formattedNumber) Then Return Double.Parse(formattedNumber)

            If IsStandardNumericFormat(formatString) Then
                If formatString = "" Then
                    Return Double.Parse(formattedNumber)
                End If

                Dim formatType As String = formatString.Substring(0, 1)
                If formatType = "C" OrElse formatType = "c" Then
                    ' Regional Settings / Currency / <Negative Text> and <Negative Values> 
                    ' like "($1)" cause problems, so, let us discard " ".
                    formattedNumber = formattedNumber.Replace("- ", "-")
                    formattedNumber = formattedNumber.Replace("$ ", "$")
                    Return Double.Parse(formattedNumber, Globalization.NumberStyles.Currency)
                ElseIf formatType = "E" OrElse formatType = "e" OrElse formatType = "F" OrElse formatType = "f" OrElse formatType = "G" OrElse formatType = "g" Then
                    Return Double.Parse(formattedNumber, Globalization.NumberStyles.Float)
                ElseIf formatType = "N" OrElse formatType = "n" Then
                    Return Double.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "P" OrElse formatType = "p" Then
                    Dim pct As String = Globalization.NumberFormatInfo.CurrentInfo.PercentSymbol
                    ' Case-sensitive 
                    Dim index As Integer = formattedNumber.IndexOf(pct)
                    If index >= 0 Then
                        formattedNumber = formattedNumber.Substring(0, index) + formattedNumber.Substring(index + pct.Length)
                    End If
                    ' 0.01 is not exact in binary, so the result can differ in the last bits from
                    ' the displayed figure divided by 100.
                    Return 0.01 * Double.Parse(formattedNumber, Globalization.NumberStyles.Number)
                ElseIf formatType = "R" OrElse formatType = "r" Then
                    ' See if 17 digit triggers exponent format like 1E-04, 
                    ' in which case, we need Globalization.NumberStyles.Float.
                    Return Convert.ToDouble(Decimal.Parse(formattedNumber, Globalization.NumberStyles.Number))
                ElseIf formatType = "D" OrElse formatType = "d" Then
                    ' The text is parsed through Decimal, so it may not carry an exponent and must
                    ' fit the Decimal range.
                    Return Convert.ToDouble(Decimal.Parse(formattedNumber, Globalization.NumberStyles.Number))
                ElseIf formatType = "X" OrElse formatType = "x" Then
                    Return Convert.ToDouble(Decimal.Parse(formattedNumber, Globalization.NumberStyles.HexNumber))
                Else
                    Throw New ArgumentOutOfRangeException("formatString", formatString, Nothing)
                End If
            Else
                Dim numericFormatTypeChars As String = "eE+-1234567890" + Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator
                formattedNumber = Utils.StringUtils.RemoveInvalidCharsFromString(numericFormatTypeChars.ToCharArray, formattedNumber)

                Dim n As Double
                If formattedNumber.IndexOfAny("eE".ToCharArray) >= 0 Then
                    n = Double.Parse(formattedNumber, Globalization.NumberStyles.Float)
                Else
                    n = Double.Parse(formattedNumber, Globalization.NumberStyles.Number)
                End If

                If IsCustomPercentageFormat(formatString) Then 'e.g. "#0.00%"
                    n = 0.01 * n
                End If

                Return n
            End If
        End Function 'ParseDoubleHelper


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method returns true if the format string is a standard numeric format string.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <returns>true if standard numeric format string.</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsStandardNumericFormat(ByVal formatString As String) As Boolean
            ' This accepts a letter followed by at most two digits: "C", "N2" and "D10" pass,
            ' while "N100" and "#,##0" do not. Nothing and "" count as standard and lead to the
            ' general parse. Any letter passes here; unknown ones are stopped by ToString in the
            ' validity checks or by the final Else in each helper.
            If IsNothing(formatString) Then Return True
            If formatString.Length = 0 Then Return True
            If formatString.Length > 3 Then Return False
            If Not Char.IsLetter(formatString, 0) Then Return False
            If formatString.Length > 1 AndAlso Not Char.IsDigit(formatString, 1) Then Return False
            If formatString.Length > 2 AndAlso Not Char.IsDigit(formatString, 2) Then Return False

            Return True
        End Function 'IsStandardNumericFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method will return true if this is a valid .NET numeric format string for a Integer value.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <returns>True if a valid format string.</returns>
        ''' <remarks>
        ''' Note that this method simply checks for valid syntax, no type checking is done.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidIntegerFormat(ByVal formatString As String) As Boolean
            ' Positive, negative and zero samples are all formatted because a custom format can
            ' have a separate section for each, e.g. "#;(#);Zero". This way every section that
            ' could apply is exercised.
            If Not IsValidFormat(formatString, 123456L) Then Return False
            If Not IsValidFormat(formatString, -123456L) Then Return False
            If Not IsValidFormat(formatString, 0L) Then Return False
            Return True
        End Function 'IsValidIntegerFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method will return true if this is a valid .NET numeric format string for a Double value.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <returns>True if a valid format string.</returns>
        ''' <remarks>
        ''' Note that this method simply checks for valid syntax, no type checking is done.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidDoubleFormat(ByVal formatString As String) As Boolean
            If Not IsValidFormat(formatString, 123.456) Then Return False
            If Not IsValidFormat(formatString, -123.456) Then Return False
            If Not IsValidFormat(formatString, 0.0) Then Return False
            Return True
        End Function 'IsValidDoubleFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method will return true if this is a valid .NET numeric format string for a Decimal value.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <returns>True if a valid format string.</returns>
        ''' <remarks>
        ''' Note that this method simply checks for valid syntax, no type checking is done.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidDecimalFormat(ByVal formatString As String) As Boolean
            ' Integral-only specifiers such as "D" and "X" make Decimal.ToString throw
            ' FormatException, so they fail here. ParseDecimal validates with this method and
            ' therefore never accepts them.
            If Not IsValidFormat(formatString, 123.456D) Then Return False
            If Not IsValidFormat(formatString, -123.456D) Then Return False
            If Not IsValidFormat(formatString, 0.0D) Then Return False
            Return True
        End Function 'IsValidDecimalFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method will return true if this is a valid .NET numeric format string
        ''' that has wide enough precision to support round-trip to Integer without loss.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <returns>True if a valid format string.</returns>
        ''' <remarks>
        ''' Note that this method does full type checking.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidIntegerRoundTripFormat(ByVal formatString As String) As Boolean
            If Not IsValidRoundTripFormat(formatString, 123456L) Then Return False
            If Not IsValidRoundTripFormat(formatString, -123456L) Then Return False
            If Not IsValidRoundTripFormat(formatString, 0L) Then Return False
            Return True
        End Function 'IsValidIntegerRoundTripFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method will return true if this is a valid .NET numeric format string
        ''' that has wide enough precision to support round-trip to Double without loss.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <returns>True if a valid format string.</returns>
        ''' <remarks>
        ''' Note that this method does full type checking.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidDoubleRoundTripFormat(ByVal formatString As String) As Boolean
            If Not IsValidRoundTripFormat(formatString, 123.45) Then Return False
            If Not IsValidRoundTripFormat(formatString, -123.45) Then Return False
            If Not IsValidRoundTripFormat(formatString, 0.0) Then Return False
            Return True
        End Function 'IsValidDoubleRoundTripFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method will return true if this is a valid .NET numeric format string
        ''' that has wide enough precision to support round-trip to Decimal without loss.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <returns>True if a valid format string.</returns>
        ''' <remarks>
        ''' Note that this method does full type checking.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidDecimalRoundTripFormat(ByVal formatString As String) As Boolean
            ' 123.45 needs two fractional digits: "N2" round-trips, while "N0" formats as "123"
            ' and fails.
            If Not IsValidRoundTripFormat(formatString, 123.45D) Then Return False
            If Not IsValidRoundTripFormat(formatString, -123.45D) Then Return False
            If Not IsValidRoundTripFormat(formatString, 0.0D) Then Return False
            Return True
        End Function 'IsValidDecimalRoundTripFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method will return true if this is a valid .NET numeric format string
        ''' that has wide enough precision to support round-trip to the Decimal value 
        ''' stored in the DB column without loss.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <returns>True if a valid format string.</returns>
        ''' <remarks>
        ''' Note that this method does full type checking.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidNumberColumnRoundTripFormat(ByVal formatString As String) As Boolean
            Return IsValidNumberColumnRoundTripFormat(formatString, TypeCode.Decimal)
        End Function 'IsValidNumberColumnRoundTripFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method will return true if this is a valid .NET numeric format string
        ''' that has wide enough precision to support round-trip to the specified back-end
        ''' column value type without loss.
        ''' </summary>
        ''' <param name="formatString">The format string.</param>
        ''' <param name="valueTypeCode">The table column value type.</param>
        ''' <returns>True if a valid format string.</returns>
        ''' <remarks>
        ''' Note that this method does full type checking.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidNumberColumnRoundTripFormat(ByVal formatString As String, ByVal valueTypeCode As TypeCode) As Boolean
            ' Assign dummy values -123, 0, 123
            ' Let us allow an exception for now
            Try
                ' All integer codes, signed or unsigned, are tested with Long samples, and Single
                ' is tested with Double samples.
                Select Case valueTypeCode
                    Case TypeCode.Byte, _
                         TypeCode.SByte, _
                         TypeCode.Int16, _
                         TypeCode.Int32, _
                         TypeCode.Int64, _
                         TypeCode.UInt16, _
                         TypeCode.UInt32, _
                         TypeCode.UInt64
                        Dim positiveInteger As Long = 123
                        Dim negativeInteger As Long = -123
                        Dim zeroInteger As Long = 0
                        Return IsValidRoundTripFormat(formatString, positiveInteger) AndAlso IsValidRoundTripFormat(formatString, negativeInteger) AndAlso IsValidRoundTripFormat(formatString, zeroInteger)
                    Case TypeCode.Single, TypeCode.Double
                        Dim positiveDecimal As Double = 123.0
                        Dim negativeDecimal As Double = -123.0
                        Dim zeroDecimal As Double = 0.0
                        Return IsValidRoundTripFormat(formatString, positiveDecimal) AndAlso IsValidRoundTripFormat(formatString, negativeDecimal) AndAlso IsValidRoundTripFormat(formatString, zeroDecimal)
                    Case TypeCode.Decimal
                        ' The samples are whole numbers, so a format with no decimals such as "N0"
                        ' passes for a Decimal column too, unlike in
                        ' IsValidDecimalRoundTripFormat.
                        Dim positiveDecimal As Decimal = 123.0D
                        Dim negativeDecimal As Decimal = -123.0D
                        Dim zeroDecimal As Decimal = 0.0D
                        Return IsValidRoundTripFormat(formatString, positiveDecimal) AndAlso IsValidRoundTripFormat(formatString, negativeDecimal) AndAlso IsValidRoundTripFormat(formatString, zeroDecimal)
                    Case Else
                        ' This is thrown inside the Try and caught below, so an unsupported type
                        ' code returns False instead of raising.
                        Throw New ArgumentOutOfRangeException("valueTypeCode", valueTypeCode, Nothing)
                End Select
            Catch ex As FormatException
            Catch ex As Exception
            End Try

            ' This is reached only after an exception was swallowed.
            Return False
        End Function 'IsValidNumberColumnRoundTripFormat


        Private Shared Function IsValidFormat(ByVal formatString As String, ByVal n As Decimal) As Boolean
            ' An empty or missing format means the general parse and is always accepted.
            If formatString = "" Then Return True

            Try
                ' The formatted text is discarded; only whether ToString throws matters.
                Dim formattedNumber As String = n.ToString(formatString)
                Return True
            Catch
            End Try
            Return False
        End Function 'IsValidFormat


        Private Shared Function IsValidRoundTripFormat(ByVal formatString As String, ByVal n As Decimal) As Boolean
            If formatString = "" Then Return True

            Try
                ' The sample is formatted and parsed back with the helper, skipping the public
                ' argument checks. Any exception from either step means False.
                If n = ParseDecimalHelper(n.ToString(formatString), formatString) Then
                    Return True
                End If
            Catch
            End Try
            Return False
        End Function 'IsValidRoundTripFormat


        Private Shared Function IsValidFormat(ByVal formatString As String, ByVal n As Double) As Boolean
            If formatString = "" Then Return True

            Try
                Dim formattedNumber As String = n.ToString(formatString)
                Return True
            Catch
            End Try
            Return False
        End Function 'IsValidFormat


        Private Shared Function IsValidRoundTripFormat(ByVal formatString As String, ByVal n As Double) As Boolean
            If formatString = "" Then Return True

            Try
                If n = ParseDoubleHelper(n.ToString(formatString), formatString) Then
                    Return True
                End If
            Catch
            End Try
            Return False
        End Function 'IsValidRoundTripFormat


        Private Shared Function IsValidFormat(ByVal formatString As String, ByVal n As Long) As Boolean
            If formatString = "" Then Return True

            Try
                Dim formattedNumber As String = n.ToString(formatString)
                Return True
            Catch
            End Try
            Return False
        End Function 'IsValidFormat


        Private Shared Function IsValidRoundTripFormat(ByVal formatString As String, ByVal n As Long) As Boolean
            If formatString = "" Then Return True

            Try
                If n = ParseIntegerHelper(n.ToString(formatString), formatString) Then
                    Return True
                End If
            Catch
            End Try
            Return False
        End Function 'IsValidRoundTripFormat


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method tests if the given value is within limits of the specified fixed 
        ''' point precision and scale. Note, scale takes precedence over precision. 
        ''' </summary>
        ''' <param name="value">The integer value to check</param>
        ''' <param name="maxPrecision">Maximum significant digits allowed</param>
        ''' <param name="maxScale">A positive value indicates the maximum fractional digits allowed.
        '''	 A negative value indicates use the whole value unless maxPrecision is non-negative</param>
        ''' <returns>True if the value is valid</returns>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidFixedPoint( _
            ByVal value As Long, _
            ByVal maxPrecision As Integer, _
            ByVal maxScale As Integer) _
                As Boolean

            ' A negative scale is treated as zero, leaving all of maxPrecision for integer digits.
            If maxScale < 0 Then maxScale = 0

            If value = 0 Then Return True

            If maxScale > 0 Then
                ' The scale reserves fractional places, so an integer may use only maxPrecision -
                ' maxScale digits. Precision 5 with scale 2 allows 999 but not 1000.
                maxPrecision = maxPrecision - maxScale
            End If

            ' The "#" pattern drops leading zeros, so the length is the digit count: 1000 gives 4.
            ' A negative maxPrecision makes every nonzero value fail.
            Dim valLength As Integer = Math.Abs(value).ToString("###################").Length

            Return valLength <= maxPrecision
        End Function 'IsValidFixedPoint


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method tests if the given value is within limits of the specified fixed 
        ''' point precision and scale. Note, scale takes precedence over precision. 
        ''' </summary>
        ''' <param name="value">The value to check</param>
        ''' <param name="maxPrecision">Maximum significant digits allowed</param>
        ''' <param name="maxScale">A positive value indicates the maximum fractional digits allowed.
        ''' A negative value indicates use the whole value unless maxPrecision is non-negative</param>
        ''' <returns>True if the value is valid</returns>
        ''' <remarks>
        ''' The maxPrecision and maxScale values will normally come from the Fields.xml file.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidFixedPoint( _
            ByVal value As Decimal, _
            ByVal maxPrecision As Integer, _
            ByVal maxScale As Integer) _
                As Boolean

            ' Without a scale, the value is first rounded to a whole number. Math.Round rounds
            ' half to even, so 2.5 is checked as 2.
            If maxScale < 0 Then
                value = Math.Round(value, 0)
                maxScale = 0
            End If

            If value = 0 Then Return True

            ' A negative precision means the SqlDecimal maximum of 38 digits.
            If maxPrecision < 0 Then maxPrecision = SqlTypes.SqlDecimal.MaxPrecision

            Try
                Dim testValue As New SqlTypes.SqlDecimal(value)
                ' ConvertToPrecScale rounds to maxScale fractional digits. If that changed the
                ' value, the input had more fractional digits than allowed: with scale 2, 123.456
                ' becomes 123.46 and fails.
                Dim testResult As SqlTypes.SqlDecimal = SqlTypes.SqlDecimal.ConvertToPrecScale(testValue, maxPrecision, maxScale)

                If Not testValue.Equals(testResult) Then Return False
            Catch e As SqlTypes.SqlTruncateException
                Return False 'The integer digits exceed maxPrecision - maxScale.
            Catch e As OverflowException
                Return False
            Catch e As Exception
                Return False
            End Try

            Return True
        End Function 'IsValidFixedPoint


        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' This method tests if the given value is within limits of the specified fixed 
        ''' point precision and scale. Note, scale takes precedence over precision. 
        ''' </summary>
        ''' <param name="value">The value to check</param>
        ''' <param name="maxPrecision">Maximum significant digits allowed</param>
        ''' <param name="maxScale">A positive value indicates the maximum fractional digits allowed.
        ''' A negative value indicates use the whole value unless maxPrecision is non-negative</param>
        ''' <returns>True if the value is valid</returns>
        ''' <remarks>
        ''' The maxPrecision and maxScale values will normally come from the Fields.xml file.
        ''' </remarks>
        ''' -----------------------------------------------------------------------------
        Public Shared Function IsValidFixedPoint( _
            ByVal value As Double, _
            ByVal maxPrecision As Integer, _
            ByVal maxScale As Integer) _
                As Boolean

            ' Without a scale, the value is truncated toward zero rather than rounded as in the
            ' Decimal overload: 2.7 is checked as 2 and -2.7 as -2.
            If maxScale < 0 Then
                If value > 0 Then
                    value = Math.Floor(value)
                Else
                    value = Math.Ceiling(value)
                End If
                maxScale = 0
            End If

            ' If the Double survives a trip through Decimal unchanged, the exact Decimal check is
            ' used. New Decimal throws OverflowException for NaN, infinities and magnitudes beyond
            ' the Decimal range.
            If (value = Convert.ToDouble(New Decimal(value))) Then
                Return IsValidFixedPoint(CType(value, Decimal), maxPrecision, maxScale)
            End If

            If value = 0 Then Return True

            ' Not an exact decimal representation.
            Dim x As Double = Math.Abs(value)
            Dim integerPart As Double = Math.Floor(x)
            Dim fractionPart As Double = x - integerPart

            ' Get exponents (also accounts for number groupings).
            Dim integerDigits As Integer = CType(integerPart.ToString("0.0E0").Substring(4), Integer)
            If integerPart >= 1 Then integerDigits = integerPart.ToString("0").Length
            ' The exponent of the "0.0E0" text starts after the four characters "d.dE". For
            ' example, 123456789 formats as "1.2E8", giving 8, and a fraction of 0.000012 formats
            ' as "1.2E-5", giving 5, the position of its first nonzero digit.
            Dim fractionDigits As Integer = -1 * CType(fractionPart.ToString("0.0E0").Substring(4), Integer)

            If maxScale < 0 Then ' Scale is ignored in this case.
                If integerDigits > maxPrecision Then Return False
            Else ' Scale is used to determine precision req.
                ' Both the exponent of the integer part and the position of the first fractional
                ' digit are checked against the places left after the scale.
                maxPrecision = maxPrecision - maxScale

                If integerDigits > maxPrecision Then Return False
                If fractionDigits > maxPrecision Then Return False
            End If

            Return True
        End Function 'IsValidFixedPoint

    End Class 'NumberParser 
End Namespace 'BaseClasses.Data
