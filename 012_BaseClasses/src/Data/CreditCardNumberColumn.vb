Option Strict On
Imports System
Imports BaseClasses.Data
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Namespace Data
 
	''' <summary>
	''' Card number column. Values are held as a string of 13 to 16 digits with no separators. It
	''' checks card type, length and checksum, and formats with optional dashes and masking.
	''' </summary>
	<Serializable()> _
	Public Class CreditCardNumberColumn
		Inherits StringColumn
 
		Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, _
									 ByVal tableDef As TableDefinition, ByVal size As Integer, _
									 ByVal constraintString As String, ByVal operators As StringOperators, ByVal labelText As String)
			
			MyBase.New(columnNumber, internalName, columnName, tableDef, size, constraintString, operators, labelText)
			' the display format and column type are set here
			' if you change theme, make sure that you set
			' their values as well
			DisplayFormat = DEFAULT_FORMAT
			' Shown strings are masked to the last four digits unless another format is set.
			ToDisplayStringFormat = FORMAT_LAST4
			ColumnValueType = TypeCode.String

		End Sub
		
		Public Overrides ReadOnly Property ColumnType() As ColumnTypes
			Get
				Return ColumnTypes.Credit_Card_Number
			End Get
		End Property
		
		Public Overrides Function Clone() As Object
			Dim clonedColumn As New CreditCardNumberColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize(), Me.GetConstraintString(), Me.GetOperators(), "")
			clonedColumn.InitializePropertiesFromColumn(Me)
			Return clonedColumn
		End Function
		
        ''' <summary>
        ''' An empty format is accepted. A format with "X" is refused here, even though FormatValue
        ''' reads "X" as masking, so the display format always shows the whole number. The
        ''' to-display-string format may still mask.
        ''' </summary>
        Public Overrides Function IsValidDisplayFormat(ByVal format As String) As Boolean
            If (Len(format) > 0) Then
                ' be sure that the number sign characters are there
                If (format.IndexOf("X"c) >= 0) Then
                    Return False
                End If
                ' Either a dash or a "#" must be present.
                If (format.IndexOfAny("-#".ToCharArray) < 0) Then
                    Return False
                End If
            End If
            Return True
        End Function
		
        Public Overrides Function IsValidToDisplayStringFormat(ByVal format As String) As Boolean
			If (Len(format) > 0) Then
                ' a number of some sort must be specified
                If (format.IndexOfAny("X-#".ToCharArray) < 0) Then
					Return False
				End If
			End If
			Return True
        End Function
		
        Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
            ' Nothing and an empty string both become a null value, not an error.
            If (IsNothing(value) OrElse value.IsEmptyString) Then
                Return New ColumnValue(Nothing)
            End If

            If (value.IsNull OrElse IsColumnValueNativeFormat(value)) Then
                Return value
            End If

            Try
                Dim strValue As String = value.ToString()
                If (Not IsNothing(strValue)) Then
                    ' Separators are dropped, e.g. "4111-1111-1111-1111" becomes
                    ' "4111111111111111".
                    strValue = StringUtils.RemoveInvalidCharsFromString("0123456789".ToCharArray, strValue)
                End If
                ' Only the digit count is checked here. Card type and checksum are left to
                ' IsValidValue.
                Select Case Len(strValue)
                    Case 13, 14, 15, 16
                        Return New ColumnValue(strValue)
                End Select
            Catch e As Exception
                ' got here via an exception, not in a normal way
                ' no format could be found - the value is unparseable
            End Try
            ' Reached for any other digit count, and for a conversion error swallowed above, so
            ' callers get a plain Exception rather than Nothing.
            Throw New Exception()  'raise an exception
        End Function
		
		Public Overrides Function IsColumnValueNativeFormat(ByVal value As ColumnValue) As Boolean
			
			If (Not MyBase.IsColumnValueNativeFormat(value)) Then
                ' underlying string value is bad
				' if it can't even be parsed into 
				' a string then stop looking
                Return False
            End If

            If (value.IsNull) Then
                Return True
			End If
            ' Separators are not stripped here, so a dashed number is not native even when its
            ' digits are valid.
            Dim strValue As String = value.ToString()
            Select Case Len(strValue)
                Case 13, 14, 15, 16
                Case Else
                    Return False
            End Select
            ' do we want to force numeric only content?
            Dim numericValue As String = StringUtils.RemoveInvalidCharsFromString("0123456789".ToCharArray, strValue)
            Return (strValue = numericValue)
        End Function
		
		Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
			' ConvertToNativeFormat throws on a wrong digit count, so this can throw rather than
			' return False.
			Dim convertedValue As ColumnValue = ConvertToNativeFormat(value)
			If (IsNothing(convertedValue)) Then
                ' cannot be null
				Return False
            End If
			If (Not MyBase.IsValidValue(convertedValue)) Then
				' meets the requirements of the base column type?
				Return False
			End If
			If (convertedValue.IsNull) Then
				' all else being passed, null is always ok here
				Return True
			End If
            Dim strValue As String = convertedValue.ToString()

            ' is a valid card number?
            If (Not IsValidCardNumber(strValue)) Then
				Return False
			End If
			Return True
		End Function
		
		Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
			Try
				' Any conversion failure is rethrown with the column's invalid-value message. The
				' format argument is not consulted.
				Return Me.ConvertToNativeFormat(New ColumnValue(s))
			Catch
				Throw New Exception(RU.GetErrMsg_InvalidColumnValue(Me))
			End Try
		End Function
		
		Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
			
            Dim bIncludeDashes As Boolean = True
            Dim bShowLastFourDigitsOnly As Boolean = True

            ' With no format, dashes and masking both stay on. With a format, each is on only if
            ' its marker character is present, so DEFAULT_FORMAT gives dashes without masking.
            If (Not IsNothing(format)) Then
                ' do they specifically request no dashes
                bIncludeDashes = (format.IndexOf("-"c) >= 0)
                bShowLastFourDigitsOnly = (format.IndexOf("X"c) >= 0)
			End If
			Return FormatValue(value, bIncludeDashes, bShowLastFourDigitsOnly)
			
		End Function
		
		Protected Overloads Function FormatValue(ByVal value As ColumnValue, ByVal bIncludeDashes As Boolean, ByVal bShowLastFourDigitsOnly As Boolean) As String
			
			Dim convertedValue As ColumnValue = ConvertToNativeFormat(value)
			If (IsNothing(convertedValue) OrElse convertedValue.IsNull) Then
                Return Nothing
			End If
			' interpret all of the value directives
            Dim strValue As String = convertedValue.ToString()

            Return FormatCreditCardNumber(strValue, bIncludeDashes, bShowLastFourDigitsOnly)
			
		End Function
		
		Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object
            If (IsNothing(value) OrElse value.IsNull) Then
                ' Null input falls back to DefaultValue before validation.
                value = New ColumnValue(DefaultValue)
            End If

            ' validations
            Dim convertedValue As ColumnValue = Me.ConvertToNativeFormat(value)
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
                If DataTypes.IsTypeCodeNumeric(type) Then
                    ' The digit string is converted whole. A target type too small for the number
                    ' throws, and the Catch below returns Nothing.
                    Return Convert.ChangeType(convertedValue.Value, DbDataSystemType)
                ElseIf (DataTypes.IsTypeCodeString(type)) Then
                    Dim bIncludeDashes As Boolean = False
                    If (Not IsNothing(DbFormat)) Then
                        ' does the user want dashes?
                        bIncludeDashes = (DbFormat.IndexOf("-"c) >= 0)
                    End If
                    ' Stored strings are never masked. Dashes appear only when DbFormat contains
                    ' "-".
                    Return FormatValue(convertedValue, bIncludeDashes, False)
                Else
                    Return Nothing
                End If
			Catch
				' possibly the format is incorrect or there is no value
				Return Nothing
			End Try
		End Function
        
		Public Enum CardTypes
			Unknown
			American_Express
			Diners_Club
			Carte_Blanche
			Discover
			EnRoute
			JCB
			Master_Card
			Visa
		End Enum
		
		''' <summary>
		''' Non-digits are ignored. Nothing, or fewer than four digits, is invalid. The length must
		''' match the card type, and every type except EnRoute must pass the checksum.
		''' </summary>
		Public Shared Function IsValidCardNumber(ByVal cardNumber As String) As Boolean
            If (IsNothing(cardNumber)) Then
                Return False
            End If

			' remove any non-numeric characters
			cardNumber = StringUtils.RemoveInvalidCharsFromString("0123456789".ToCharArray, cardNumber)
            ' This guards ParseCardNumberPrefix, which throws below four digits.
            If (cardNumber.Length < 4) Then
                Return False
            End If

            Dim cardType As CardTypes = CreditCardNumberColumn.ParseCardNumberPrefix(cardNumber)
            ' make sure that the card number is valid for the type of card it is
            Select Case cardType
                Case CardTypes.Visa
                    If (cardNumber.Length <> 16 AndAlso cardNumber.Length <> 13) Then
                        Return False
                    End If
                Case CardTypes.Master_Card, CardTypes.Discover
                    If (cardNumber.Length <> 16) Then
                        Return False
                    End If
                Case CardTypes.American_Express, CardTypes.EnRoute
                    If (cardNumber.Length <> 15) Then
                        Return False
                    End If
                Case CardTypes.Diners_Club, CardTypes.Carte_Blanche
                    If (cardNumber.Length <> 14) Then
                        Return False
                    End If
                Case CardTypes.JCB
                    ' JCB numbers starting with 3 need 16 digits. Those matched by 2131 or 1800
                    ' need 15.
                    If (CType(Left(cardNumber, 1), Integer) = 3) Then
                        If (cardNumber.Length <> 16) Then
                            Return False
                        End If
                    Else
                        If (cardNumber.Length <> 15) Then
                            Return False
                        End If
                    End If
                ' Unknown prefixes accept any length from 4 to 19 digits but still need a passing
                ' checksum.
                Case CardTypes.Unknown
                    ' a blank string is assumed to be Unknown
                    ' values up to 19 (default number of numbers for a bank card)
                    If (cardNumber.Length > 19) Then
                        Return False
                    End If
            End Select

            ' if it isn't an enroute card then check for valid checksum
            Select Case cardType
                Case CardTypes.EnRoute
                    ' do nothing
                Case Else
                    If (GetCardChecksum(cardNumber) <> 0) Then
                        Return False
                    End If
			End Select
			Return True
		End Function
		
        ''' <summary>
        ''' Get the card type of this credit card number
        ''' </summary>
        ''' <param name="cardNumber">the string containing the credit card number</param>
        ''' <returns>Card Type as CreditCardNumberColumn.type enumeration</returns>
		Public Shared Function GetCardType(ByVal cardNumber As String) As CardTypes
			' Throws ArgumentOutOfRangeException for an invalid number, so Unknown only comes back
			' for a valid number with an unrecognised prefix.
			If (Not IsValidCardNumber(cardNumber))
				Throw New ArgumentOutOfRangeException("cardNumber", cardNumber, Nothing)
            End If
			cardNumber = StringUtils.RemoveInvalidCharsFromString("0123456789".ToCharArray, cardNumber)
            Return CreditCardNumberColumn.ParseCardNumberPrefix(cardNumber)
		End Function

        ''' <summary>
        ''' Parse the prefix of the card number to determine the card type
        ''' </summary>
        ''' <param name="cardNumber"></param>
        ''' <returns>type of card determined from numbers given</returns>
        ''' <remarks>Note that the EnRoute card type has an invalid checksum</remarks>
        Private Shared Function ParseCardNumberPrefix(ByVal cardNumber As String) As CardTypes
			' save a copy of the original in the exception
			Dim cardNumberOriginal As String = cardNumber
			cardNumber = StringUtils.RemoveInvalidCharsFromString("0123456789".ToCharArray, cardNumber)
			If (cardNumber.Length < 4) Then
				Throw New ArgumentOutOfRangeException("cardNumber", cardNumberOriginal, Nothing)
            End If

			' Order matters: two-digit prefixes are tested first, then four, three and one digit.
			' So "36..." is Diners Club, and "35..." reaches JCB on its leading 3. "3056..."
			' matches no two- or four-digit case and becomes Diners Club on its first three
			' digits.
			Select Case (CType(Left(cardNumber, 2), Integer))
                Case 51 To 55
                    Return CreditCardNumberColumn.CardTypes.Master_Card
                Case 34, 37
                    Return CreditCardNumberColumn.CardTypes.American_Express
                Case 36
                    Return CreditCardNumberColumn.CardTypes.Diners_Club
                Case 38
                    Return CreditCardNumberColumn.CardTypes.Carte_Blanche
                Case Else
                    Select Case (CType(Left(cardNumber, 4), Integer))
                        Case 6011
                            Return CreditCardNumberColumn.CardTypes.Discover
                        Case 2014, 2149
                            Return CreditCardNumberColumn.CardTypes.EnRoute
                        Case 2131, 1800
                            Return CreditCardNumberColumn.CardTypes.JCB
                        Case Else
                            Select Case (CType(Left(cardNumber, 3), Integer))
                                Case 300 To 305
                                    Return CreditCardNumberColumn.CardTypes.Diners_Club
                                Case Else
                                    Select Case (CType(Left(cardNumber, 1), Integer))
                                        Case 4
                                            Return CreditCardNumberColumn.CardTypes.Visa
                                        Case 3
                                            Return CreditCardNumberColumn.CardTypes.JCB
                                        Case Else
                                            Return CreditCardNumberColumn.CardTypes.Unknown
                                    End Select
                            End Select
                    End Select

            End Select
		End Function
		
        ' assumes valid credit card number - does not check for validity
        Private Shared Function GetCardChecksum(ByVal cardNumber As String) As Short
            ' Luhn sum; a passing number returns 0. For "4111111111111111": the leading 4 doubles
            ' to 8 and seven doubled 1s give 14, so 22. The other eight 1s add 8, for 30, and 30
            ' mod 10 = 0.
            Dim oddDigit As Short
            Dim cardNumberArr As Char() = cardNumber.ToCharArray
            Dim p As Integer = (cardNumberArr.Length - 2)
            Dim eachDigit As Short
            Dim Sum As Integer
            Do While (p >= 0)
                ' starting from digit [Len-2] (ie second from the RIGHT)
                oddDigit = CType(CType(cardNumberArr(p), String), Short)
                ' Double the value of alternate digits, starting with the
                ' second digit from the Right (ie the first double)
                oddDigit *= 2S
                ' Sum the individual digits of the products from first step
                If (oddDigit > 9)
                    ' A doubled digit is at most 18, so 1 plus its last digit equals the sum of
                    ' its digits, e.g. 16 gives 7.
                    Sum += 1 + (oddDigit Mod 10)
                Else
                    Sum += oddDigit
                End If
                p -= 2
            Loop
            p = (cardNumberArr.Length - 1)
            Do While (p >= 0)
                ' starting from digit [Len-1] (ie the RIGHTmost digit)
                eachDigit = CType(CType(cardNumberArr(p), String), Short)
                Sum += eachDigit
                p -= 2
            Loop
            Return CType((Sum) Mod 10, Short)
        End Function

        ' these calcs are from http://www.webnet77.com/cgi-bin/helpers/cardnum.htm
        ' assumes valid credit card number - does not check for validity
        Private Shared Function GetCardChecksum2(ByVal cardNumber As String) As Short
            ' The same Luhn sum, walking from the right with a multiplier that alternates between
            ' 1 and 2.
            Dim Sum As Integer = 0
            Dim Multiplier As Integer = 1
            Dim Temp As Integer
            Dim CardLength As Integer = cardNumber.Length
            Dim StringCounter As Integer = 0
            Dim eachDigit As String
            While StringCounter < cardNumber.Length
                ' starting at far-right [Length] digit
                eachDigit = cardNumber.Substring(CardLength - StringCounter - 1, 1)
                Temp = Convert.ToInt32(eachDigit) * Multiplier
                If (Temp >= 10) Then
                    Sum += (Temp Mod 10) + 1
                Else
                    Sum += Temp
                End If
                If (Multiplier = 1) Then
                    Multiplier += 1
                Else
                    Multiplier -= 1
                End If
                StringCounter += 1
            End While
            Return CType((Sum Mod 10), Short)
        End Function

        Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As System.TypeCode) As Object
            Return ParseVal(columnName, value, outType, Nothing)
        End Function

        Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As System.TypeCode, ByVal format As String) As Object

            ' Only validity is checked. The string is returned as given, separators included, and
            ' outType and format are not consulted.
            If (Not IsValidCardNumber(value)) Then
                Throw New Exception(RU.GetErrMsg_InvalidColumnValue(columnName))
            End If
            Return value
        End Function

        Public Shared Shadows Function FormatVal(ByVal value As Object) As String
            Return FormatVal(value, Nothing)
        End Function

        Public Shared Shadows Function FormatVal(ByVal value As Object, ByVal format As String) As String
            Dim bIncludeDashes As Boolean = True
            Dim bShowLastFourDigitsOnly As Boolean = True

            If (value Is Nothing) Then
                Return Nothing
            End If

            If (Not IsNothing(format)) Then
                ' do they specifically request no dashes
                bIncludeDashes = (format.IndexOf("-"c) >= 0)
                bShowLastFourDigitsOnly = (format.IndexOf("X"c) >= 0)

            End If

            ' Separators are stripped before the value is passed on.
            If (TypeOf value Is String) Then
                Return FormatCreditCardNumber(StringUtils.RemoveInvalidCharsFromString("0123456789".ToCharArray, CType(value, String)), bIncludeDashes, bShowLastFourDigitsOnly)
            Else
                Return FormatCreditCardNumber(StringUtils.RemoveInvalidCharsFromString("0123456789".ToCharArray, value.ToString()), bIncludeDashes, bShowLastFourDigitsOnly)
            End If
        End Function

        ''' <summary>
        ''' In these public formats, "-" turns dashes on and "X" turns masking on. The digit
        ''' grouping itself comes from the length-specific formats below.
        ''' </summary>
        Public Shadows Const DEFAULT_FORMAT As String = "####-####-####-####"
        Public Const DEFAULT_FORMAT_NODASH As String = "################"
        Public Const FORMAT_LAST4 As String = "XXXX-XXXX-XXXX-####"
        Public Const FORMAT_LAST4_NODASH As String = "XXXXXXXXXXXX####"

		Private Const FORMAT_16 As String = "####-####-####-####"
		Private Const FORMAT_15 As String = "####-######-#####"
		Private Const FORMAT_14 As String = "####-######-####"
		Private Const FORMAT_13 As String = "####-#####-####"
		
		''' <summary>
		''' Each masked pattern has the same width as its number and shows only the last four
		''' digits.
		''' </summary>
		Private Const FORMAT_16_LAST4 As String = "XXXX-XXXX-XXXX-####"
		Private Const FORMAT_15_LAST4 As String =  "XXXX-XXXXXX-X####"
		Private Const FORMAT_14_LAST4 As String = "XXXX-XXXXXX-####"
		Private Const FORMAT_13_LAST4 As String = "XXXX-XXXXX-####"

        ''' <summary>
        ''' Expects digits only. The length selects the grouping.
        ''' </summary>
        Public Shared Function FormatCreditCardNumber(ByVal value As String, ByVal bIncludeDashes As Boolean, ByVal bShowLastFourDigitsOnly As Boolean) As String
            ' change the format according to the length of the number
            Dim format As String
            Dim value_ As Int64
            ' Credit card number storage adopted from recommendation found at:
            ' http://www.pcisecuritystandards.org/education/info/creditcard_numbers.shtml#CardNumber
            If (Not bShowLastFourDigitsOnly) Then
                Select Case value.Length
                    Case 16
                        format = FORMAT_16
                    Case 15
                        format = FORMAT_15
                    Case 14
                        format = FORMAT_14
                    Case 13
                        format = FORMAT_13
                    Case Else
                        format = Nothing
                End Select
            Else
                Select Case value.Length
                    Case 16
                        format = FORMAT_16_LAST4
                    Case 15
                        format = FORMAT_15_LAST4
                    Case 14
                        format = FORMAT_14_LAST4
                    Case 13
                        format = FORMAT_13_LAST4
                    Case Else
                        format = Nothing
                End Select
            End If

            If (format Is Nothing) Then
                ' no grouping is known for this length
                If (bShowLastFourDigitsOnly) Then
                    Return New String("X"c, Math.Max(0, value.Length - 4)) & Microsoft.VisualBasic.Right(value, 4)
                End If
                Return value
            End If

            If (Not bIncludeDashes) Then
                ' remove the dashes from the format
                format = format.Replace("-", "")
            End If
            ' replace #'s with 0's so these can be parsed into a number value
            format = format.Replace("#", "0")
            If (bShowLastFourDigitsOnly) Then
                ' Only the last four digits are ever converted, so masked digits never enter the
                ' result.
                value_ = CType(Microsoft.VisualBasic.Right(value, 4), Int64)
            Else
                ' Up to 18 digits fit in Int64, so 13 to 16 digits convert without loss.
                value_ = CType(value, Int64)
            End If

            Return value_.ToString(format)
        End Function
		        
    End Class
 
End Namespace
