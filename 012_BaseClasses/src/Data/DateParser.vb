Option Strict On
Option Explicit On

Imports BaseClasses.DataInterfaces
Imports BaseClasses.Utils

Imports System.Globalization
Imports System.Threading

Namespace Data

	Public Class DateParser

		''' <summary>
		''' The constructor is private because the class has only shared members and is never
		''' instantiated.
		''' </summary>
		Private Sub New()
			' Do nothing
		End Sub

		Private Shared _ValidDateFormats As New Hashtable

		Public Shared Function ParseDate(ByVal formattedDate As String, ByVal formatString As String) As Date
			If IsNothing(formattedDate) Then
				Throw New ArgumentNullException("formattedDate")
			End If
			' Validation here also requires that the format can re-parse what it formats. An
			' invalid format throws before any parsing is attempted.
			If Not IsValidDateFormat(formatString, True) Then
				Throw New ArgumentOutOfRangeException("formatString", formatString, Nothing)
			End If

			' In Visual Basic a Nothing string equals "", so a null format takes this
			' general-parsing path as well.
			If formatString = "" Then
				' Attempt to parse data based upon language/locale of
				' currently logged in user.
				' We specify all formats in all languages/locales so that we can
				' at least get an attempt to parse a date in a standard format.

				Try
					Return Date.Parse(formattedDate)
				Catch
					' These formats are tried only after Date.Parse fails. With a Nothing provider
					' ParseExact uses the current culture, and it throws FormatException if none
					' of the formats match.
					Dim formatStrings() As String = _
					 New String() {"D", "d", _
					  "T", "t", _
					  "F", "f", _
					  "G", "g", _
					  "M", "m", _
					  "R", "r", _
					  "s", _
					  "U", "u", _
					  "Y", "y", _
					  "M-d-yy"}

					' Try to parse using the standard format strings.
					Return Date.ParseExact(formattedDate, formatStrings, Nothing, System.Globalization.DateTimeStyles.AllowWhiteSpaces)
				End Try
			Else
				' Only attempt to use a specific format if it is truly a formatString and not just
				'    an empty string.

				If Len(formatString) > 0 Then
					Try
						' No DateTimeStyles are passed, so leading or trailing white space makes
						' this exact parse fail and falls through to Date.Parse.
						Return Date.ParseExact(formattedDate, formatString, Nothing)

					Catch
						' A FormatException may be thrown if the string was not in the correct format.
					End Try

					' Didn't succeed, so try a more lenient approach.

				End If
				Try
					Dim dt As Date = Date.Parse(formattedDate)

					' can throw a FormatException or an ArgumentOutOfRangeException, in theory
					Return dt

				Catch e As FormatException
					' In other cultures the FormatException is rethrown to the caller. An
					' ArgumentOutOfRangeException from Date.Parse is not caught here and reaches
					' the caller.
					If System.Globalization.CultureInfo.CurrentCulture.Name.StartsWith("es") Then
						' In Spanish cultures "mar" is swapped for "ene" and two months are added
						' back, so "12 mar 2010" parses as 12 January 2010 and becomes 12 March
						' 2010. The Replace is case-sensitive, so only lowercase "mar" is swapped.
						formattedDate = formattedDate.Replace("mar", "ene")
						Dim dt As Date = Date.Parse(formattedDate)
						dt = dt.AddMonths(2)
						Return dt
					End If
					Throw
				End Try
			End If
		End Function

		''' --------------------------------------------------------------------
		''' <summary>
		''' This tells whether a format string is one of the standard date format
		''' strings, like "d," or "F" or whatever.
		''' </summary>
		''' <param name="formatString">the format string; must be
		'''		<c>Null</c> or a format description like "d" or "D".</param>
		''' <returns><c>True</c> if <c>formatString</c> is
		''' <c>Null</c> or if it matches one of the .NET Framework standard
		''' date formats, such as "d," or "F" or whatever.</returns>
		''' <remarks>Does not accept custom date/time formats like "MM/dd/yy."
		''' See also IsValidDateFormat 
		''' for a routine that will accept any valid date format, including custom
		''' formats.</remarks>
		''' --------------------------------------------------------------------
		Public Shared Function IsStandardDateFormat(ByVal formatString As String, ByVal bValidateLengthOnly As Boolean) As Boolean
			Dim length As Integer = Len(formatString)

			' Len of Nothing is 0, so a null format is accepted too.
			Select Case length
				Case Is < 1

					' Empty string uses the application culture's
					'    general format to format the value, long date + long time ("G").
					Return True

				Case 1

					' With bValidateLengthOnly any single character passes. Formats of two or more
					' characters always return False, so custom formats like "MM/dd/yy" are
					' rejected.
					If Not bValidateLengthOnly Then

						Dim c As Char = formatString.Chars(0)
						Select Case c
							Case "d"c, _
						 "D"c, _
						 "F"c, _
						 "f"c, _
						 "g"c, _
						 "G"c, _
						 "M"c, _
						 "m"c, _
						 "R"c, _
						 "r"c, _
						 "s"c, _
						 "T"c, _
						 "t"c, _
						 "U"c, _
						 "u"c, _
						 "Y"c, _
						 "y"c

								' These are all "Standard" (predefined) DateTimeFormats
								Return True

							Case Else

								Return False
						End Select
					End If
					Return True

				Case Else

					Return False

			End Select
		End Function

		''' --------------------------------------------------------------------
		''' <summary>
		''' This tells whether a format string is one of the standard date format
		''' strings, like "d," or "F" or whatever, or whether it is a custom date/time
		''' format, like "MM/dd/yy".</summary>
		''' <param name="formatString">the format string; may be
		''' 	<c>Null</c>.</param>
		''' <param name="bValidateReparseability">if
		''' 	<c>true</c>, a value formatted using <c>formatString</c>
		''' 	must also be able to be parsed again using the same format.</param>
		''' <returns><c>True</c> if <c>formatString</c> is <c>Null</c>, empty,
		''' or can be used to format (and, if requested, re-parse) a date.
		''' <c>False</c> otherwise.</returns>
		''' <remarks>See also
		''' <see cref="IsStandardDateFormat">IsStandardDateFormat</see> if
		''' you want a more simple test.</remarks>
		''' --------------------------------------------------------------------
		Public Shared Function IsValidDateFormat(ByVal formatString As String, ByVal bValidateReparseability As Boolean) As Boolean

			If IsNothing(formatString) Then
				' Null format string means General. This is a valid date format.
				Return True
			End If

			' Empty string means General. This is a valid date format.
			If formatString.Length = 0 Then
				Return True
			End If

			' see if it's there and use it if so.
			Dim key As String = MiscUtils.IIff(bValidateReparseability, "y", "n") _
			 & formatString
			' Results are cached under a key of "y" or "n" (the reparse flag) plus the format, so
			' "yd" and "nd" are cached separately. Null and empty formats return before this and
			' are never cached.
			If _ValidDateFormats.ContainsKey(key) Then
				Return CType(_ValidDateFormats.Item(key), Boolean)
			End If

			Dim result As Boolean = False
			' Any exception from ToString or ParseExact skips the assignment below, so result
			' stays False and False is cached for this key.
			Try
				Dim dtNow As Date = Now
				Dim formattedDnow As String = dtNow.ToString(formatString)

				If bValidateReparseability Then

					' The date has been formatted using the format string provided.
					' Now parse the date with the same format string.
					Dim dtReparsed As Date = Date.ParseExact(formattedDnow, formatString, Nothing)

					' See if the date and time are the same.
					If Date.Equals(dtNow, dtReparsed) Then
						' The format string was reparseable.
						result = True

					ElseIf Date.Equals(dtReparsed, DateTime.ParseExact(dtNow.ToString("d"), "d", Nothing)) Then
						' The reparsed value equals the date formatted and parsed
						' using the .NET "d" format string.
						result = True
					End If
				End If
				result = True

			Catch
				' except want it to fail when invalid.
			End Try

			' Writes to the shared Hashtable are serialized by this lock. ContainsKey is checked
			' again because another thread may have added the key since the unlocked check above.
			SyncLock _ValidDateFormats
				' Ensure that at least our key has not been added by another concurrent thread.
				Try
					If Not _ValidDateFormats.ContainsKey(key) Then
						_ValidDateFormats.Add(key, result)
					End If

				Catch e As Exception
					' Ignore.  We'll accept that a concurrent thread beat us to the Add() statement.

				End Try
			End SyncLock
			Return result
		End Function
	End Class

	<Serializable()> _
	Public Class EmailColumn
		Inherits StringColumn

		Public Overrides ReadOnly Property ColumnType() As ColumnTypes
			Get
				Return ColumnTypes.Email
			End Get
		End Property

		Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal size As Integer, ByVal constraintString As String, ByVal operators As StringOperators, ByVal labelText As String)
			MyBase.New(columnNumber, internalName, columnName, tableDef, size, constraintString, operators, labelText)
		End Sub

		Public Overrides Function Clone() As Object
			' The label is passed empty, and InitializePropertiesFromColumn is then given this
			' column as its source.
			Dim col As New EmailColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize(), Me.GetConstraintString(), Me.GetOperators(), "")
			col.InitializePropertiesFromColumn(Me)
			Return col
		End Function

		Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
			Dim nativeValue As ColumnValue = ConvertToNativeFormat(value)
			If IsNothing(nativeValue) Then
				Return False
			End If

			If Not MyBase.IsValidValue(nativeValue) Then
				Return False
			End If

			' NULL passes as valid once the base checks succeed.
			If nativeValue.IsNull Then
				Return True
			End If

			Dim sVal As String = nativeValue.ToString()
			' Trailing spaces are trimmed before validation here. ParseVal below validates the
			' value untrimmed.
			If Not ValidateEmail(RTrim(sVal), False) Then
				' If the string value is not a valid email address...
				Return False
			End If

			Return True
		End Function

		Public Shared Function ValidateEmail(ByVal emailAddress As String, ByVal bValidateTld As Boolean) As Boolean
			If Len(emailAddress) < 1 Then
				Return False
			End If

			Dim account As String
			Dim domain As String

			' The last "@" is the dividing line between account and domain, according
			' to RFC 822.
			Dim i As Integer = emailAddress.LastIndexOf("@")
			If i < 0 Then
				' An email address must contain an "@"
				Return False
			End If

			account = emailAddress.Substring(0, i)
			domain = emailAddress.Substring(i + 1)

			' Check the validity of "account" and of "domain"
			If Not IsValidAccount(account) Then
				Return False
			End If
			If Not IsValidDomain(domain, bValidateTld) Then
				Return False
			End If

			Return True
		End Function

		Private Shared Function IsValidAccount(ByVal account As String) As Boolean
			If Len(account) < 1 Then
				Return False
			End If

			Return True
		End Function

		Private Shared Function IsValidDomain(ByVal domain As String, ByVal bValidateTld As Boolean) As Boolean
			If Len(domain) < 1 Then
				Return False
			End If

			' The "domain" part of the email address can sometimes "look" like
			' an IP address - a series of numbers separated by ".".
			' Each "part" of the "IP address" may not be
			' a number greater than 255 and may not be less than zero.
			' Also, if it DOES look like an IP address, we do not validate
			' the "domain extension" as its top level domain name does
			' not have to be a known official "TLD" name.
			Dim asArray() As String = Split(domain, ".")

			' Check the format of "domain"
			Dim bIsIpAddress As Boolean = False
			If asArray.Length = 4 Then
				Dim ipAddr As System.Net.IPAddress
				Try
					ipAddr = System.Net.IPAddress.Parse(domain)
					' If parse is successful, it is an ip address; if
					' not, an exception is thrown
					bIsIpAddress = True
				Catch
					' If the domain name is not an IP address, we
					' continue on; otherwise, we quit here.
					' In other words, we just fall through here.
				End Try
			End If
			If Not bIsIpAddress Then
				Dim i As Integer
				' Every label but the last must match [a-z0-9-]+, so an empty label from "a..com"
				' or a trailing "." fails. A single-label domain runs this loop zero times.
				For i = 0 To asArray.Length - 2
					If Not IsValidSubDomain(asArray(i)) Then
						Return False
					End If
				Next

				' Check the validity of the "domain extension" (the string after
				' the last "."), the "domain type" (TLD)
				Dim domainExtension As String = asArray(asArray.Length - 1)
				If bValidateTld Then
					If Not IsValidDomainExtension(domainExtension) Then
						Return False
					End If
				Else
					If Not IsValidSubDomain(domainExtension) Then
						Return False
					End If
				End If
			End If

			Return True
		End Function

		Private Shared Function IsValidSubDomain(ByVal subdomain As String) As Boolean
			Dim domainPattern As New System.Text.RegularExpressions.Regex( _
			 "^([a-z0-9-]+)$", _
			 System.Text.RegularExpressions.RegexOptions.IgnoreCase Or _
			 System.Text.RegularExpressions.RegexOptions.Singleline)

			' Check the validity of the sub domain
			Return domainPattern.IsMatch(subdomain)
		End Function

		Private Shared Function IsValidDomainExtension(ByVal domainExtension As String) As Boolean
			Dim dom_len As Integer = Len(domainExtension)
			' Extensions shorter than 2 or longer than 6 characters are rejected before the
			' pattern is built. "museum" is the longest entry at 6.
			If dom_len < 2 OrElse dom_len > 6 Then
				Return False
			End If

			Dim sDomainPattern As New System.Text.StringBuilder(1024)
			sDomainPattern.Append("^(")

			'' All two-character TLDs
			'Country codes - There are the following valid 2-character country codes
			sDomainPattern.Append("a[c-gil-pq-uz]|")
			sDomainPattern.Append("b[a-bd-jm-or-tvwyz]|")
			sDomainPattern.Append("c[acdf-ik-orsuvx-z]|")
			sDomainPattern.Append("d[ejkmoz]|")
			sDomainPattern.Append("e[ceghr-u]|")
			sDomainPattern.Append("f[i-kmorx]|")
			sDomainPattern.Append("g[abd-ilmnp-uwy]|")
			sDomainPattern.Append("h[kmnrtu]|")
			sDomainPattern.Append("i[delm-oq-t]|")
			sDomainPattern.Append("j[emop]|")
			sDomainPattern.Append("k[eg-imnprwyz]|")
			sDomainPattern.Append("l[a-cikr-vy]|")
			sDomainPattern.Append("m[acdghk-z]|")
			sDomainPattern.Append("n[ace-giloprtuz]|")
			sDomainPattern.Append("om|")
			sDomainPattern.Append("p[ae-hk-nrtwy]|")
			sDomainPattern.Append("qa|")
			sDomainPattern.Append("r[eosuw]|")
			sDomainPattern.Append("s[a-eg-ort-vyz]|")
			sDomainPattern.Append("t[cdf-hjkm-prtvwz]|")
			sDomainPattern.Append("u[agkmsyz]|")
			sDomainPattern.Append("v[aceginu]|")
			sDomainPattern.Append("w[fs]|")
			sDomainPattern.Append("y[etu]|")
			sDomainPattern.Append("z[admrw]|")

			'' Other TLDs
			sDomainPattern.Append("com|")
			sDomainPattern.Append("edu|")
			sDomainPattern.Append("net|")
			sDomainPattern.Append("org|")
			sDomainPattern.Append("mil|")
			sDomainPattern.Append("gov|")
			sDomainPattern.Append("biz|")
			sDomainPattern.Append("pro|")
			sDomainPattern.Append("aero|")
			sDomainPattern.Append("coop|")
			sDomainPattern.Append("info|")
			sDomainPattern.Append("name|")
			sDomainPattern.Append("int|")
			sDomainPattern.Append("museum")

			sDomainPattern.Append(")$")
			' The alternation is anchored with ^( and )$, so the whole extension must equal one
			' entry. The match ignores case.
			Dim domainPattern As New System.Text.RegularExpressions.Regex( _
			 sDomainPattern.ToString(), _
			 System.Text.RegularExpressions.RegexOptions.IgnoreCase Or _
			 System.Text.RegularExpressions.RegexOptions.Singleline)

			' Check the validity of the "domain extension" (the string after
			' the last "."), the "domain type" (TLD)
			Return domainPattern.IsMatch(domainExtension)
		End Function

		' Taken from ColumnTypeTemplate. Its signature includes a
		' columnName parameter.
		Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object
			Return EmailColumn.ParseVal(columnName, value, outType, Nothing)
		End Function

		Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object

			' outType and format are ignored. A null or invalid address throws, and a valid one is
			' returned unchanged as a String.
			If Not ValidateEmail(value, False) Then
				Throw New Exception(Resources.RU.GetErrMsg_InvalidColumnValue(columnName))
			End If

			Return value
		End Function

		Public Overloads Shared Function FormatVal(ByVal value As Object) As String
			Return CType(value, String)
		End Function

		Public Overloads Shared Function FormatVal(ByVal value As Object, ByVal format As String) As String
			Return CType(value, String)
		End Function
	End Class

	<Serializable()> _
	Public Class FileColumn
		Inherits StringColumn

		Public Overrides ReadOnly Property ColumnType() As ColumnTypes
			Get
				Return ColumnTypes.File
			End Get
		End Property

		Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal size As Integer, ByVal constraintString As String, ByVal operators As StringOperators, ByVal labelText As String)
			MyBase.New(columnNumber, internalName, columnName, tableDef, size, constraintString, operators, labelText)
		End Sub

		Public Overrides Function Clone() As Object
			Dim col As New FileColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize(), Me.GetConstraintString(), Me.GetOperators(), "")
			col.InitializePropertiesFromColumn(Me)
			Return col
		End Function

		Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
			Dim nativeValue As ColumnValue = ConvertToNativeFormat(value)
			If IsNothing(nativeValue) Then
				Return False
			End If

			If Not MyBase.IsValidValue(nativeValue) Then
				Return False
			End If

			If nativeValue.IsNull Then
				Return True
			End If

			Dim sVal As String = nativeValue.ToString()
			' Any of \ / : * ? " < > | makes the value invalid, so a value containing a directory
			' path is rejected.
			Dim re As New System.Text.RegularExpressions.Regex("^[^\\\/\:\*\?\""\<\>\|]*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
			If re.Match(sVal).Success = False Then
				Return False
			End If

			Return True
		End Function

	End Class

	<Serializable()> _
	Public Class ImageColumn
		Inherits BinaryColumn

		Public Overrides ReadOnly Property ColumnType() As ColumnTypes
			Get
				Return ColumnTypes.Image
			End Get
		End Property

		Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal labelText As String)
			MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)
		End Sub

		Public Overrides Function Clone() As Object
			Dim col As New ImageColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, "")
			col.InitializePropertiesFromColumn(Me)
			Return col
		End Function

		Public Overrides Function GetDefaultFileExtension() As String
			Return "jpg"
		End Function

		' The value is saved in the database as a .NET image with a header (and in ASP.NET we set
		' the type of the header when the image is retrieved).  So, when we get a value from the user
		' we need to strip off the header.  If we don't do this then attempting to do a binary compare
		' of an image on the UI with one retrieved from the database will fail since the one on the UI
		' contains the header but the one retrieved from the database doesn't.
		Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
			If IsNothing(value) Then
				Return New ColumnValue(Nothing)
			End If
			If value.IsNull Then
				Return value
			End If

			' An empty string is stored as NULL rather than as a zero-length array.
			If value.IsEmptyString Then
				' Set to NULL if empty string.
				Return New ColumnValue(Nothing)
			End If

			Try
				Dim binVal As Byte() = value.ToBinary
				binVal = StripHeader(binVal)
				Return New ColumnValue(binVal)
			Catch
				' A value that cannot be converted to binary yields Nothing rather than an
				' exception. The IsValidValue overrides shown here treat Nothing as invalid.
				Return Nothing
			End Try
		End Function

		' To strip off the header.
		Private Function StripHeader(ByVal bytes As Byte()) As Byte()
			If IsNothing(bytes) OrElse bytes.Length = 0 Then
				Return bytes
			End If

			' First see if this file begins with a Windows Bitmap header.
			Dim iEnc As System.Text.Encoding = System.Text.Encoding.UTF8
			' Only the first bytes are decoded for the "PBrush" search: at most 100, and one fewer
			' than the array length. A 1-byte array decodes to an empty string, so nothing is
			' stripped.
			Dim [sByte] As String = New String(iEnc.GetChars(bytes, 0, Math.Min(bytes.Length - 1, 100)))
			Dim pos As Integer = [sByte].IndexOf("PBrush", StringComparison.InvariantCulture)
			If pos >= 0 Then
				' The file begins with a bitmap header.  So find the start of the
				' bitmap data (search for "BM")
				Dim header As Integer = 0
				Dim i As Integer
				' The upper bound keeps i + 1 inside the array while scanning for the two-byte
				' "BM" marker.
				For i = 0 To Math.Min(bytes.Length - 2, 100)
					If Chr(bytes(i)) = "B"c AndAlso Chr(bytes(i + 1)) = "M"c Then
						header = i
						Exit For
					End If
				Next
				' A "BM" found at offset 0 leaves the bytes unchanged. For a "BM" at offset 78,
				' the result drops the first 78 bytes and starts at "BM".
				If header > 0 Then
					' We found the end of the header.
					Dim ms As New System.IO.MemoryStream()
					ms.Write(bytes, header, bytes.Length - header)
					bytes = ms.ToArray
				End If
			Else
				' File does not start with a bitmap header.
			End If
			Return bytes
		End Function

		' Taken from ColumnTypeTemplate. Its signature includes a columnName parameter.
		Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object
			Return ImageColumn.ParseVal(columnName, value, outType, Nothing)
		End Function

		Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object
			Return BinaryColumn.ParseVal(columnName, value, outType, format)
		End Function

		Public Shared Shadows Function FormatVal(ByVal value As Object) As String
			Return FormatVal(value, Nothing)
		End Function

		Public Shared Shadows Function FormatVal(ByVal value As Object, ByVal format As String) As String
			Return BinaryColumn.FormatVal(value, format)
		End Function

	End Class

End Namespace
