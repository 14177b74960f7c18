Imports System.IO
Imports System.Xml

Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Resources
Imports BaseClasses.Utils

Namespace Data

	''' <summary>
	''' Class containing information about the checksum of a table
	''' </summary>
	<Serializable()> _
	Public Class CheckSum

		' Private characteristics
		Private _IsReadOnly As Boolean = False
		Private _CheckSumMethod As CheckSumMethods
		Private _TableDefinition As TableDefinition

		''' <summary>
		''' This enum indicates the method that is being used to represent the
		''' checksum (e.g. row version, checksum). 
		''' </summary>
		<Serializable()>
		Public Enum CheckSumMethods
			''' <summary>
			''' The row version is stored in a custom field.
			''' </summary>
			Custom = 0
			''' <summary>
			''' The row version is stored in a timestamp VARBINARY(8) field.
			''' </summary>
			Timestamp = 1
			''' <summary>
			''' MS SQL Server only. The row version is stored in a timestamp field and row version is equal to <see cref="Checksum"/>.
			''' </summary>
			BinaryChecksum = 2
			''' <summary>
			''' MS SQL Server only. The row version is stored in custom field(s) and the row version is equal to <see cref="Checksum"/>.
			''' !SQLChecksum(TableName)!
			''' </summary>
			Checksum = 3
		End Enum

		''' <summary>
		''' Converts the given string to a CheckSumMethod enum value.
		''' </summary>
		''' <returns>The converted CheckSumMethod.</returns>
		Friend Shared Function ToCheckSumMethod(ByVal s As String) As CheckSumMethods

			' Len returns 0 for Nothing as well as for "", so both raise ArgumentNullException
			' before any parsing.
			If Len(s) < 1 Then
				Throw New ArgumentNullException("s",
					RU.GetErrMsg_InvalidEnumValueString(GetType(CheckSumMethods)))
			End If

			Try
				' Parsing ignores case and also accepts the numeric form, so "timestamp" and "1"
				' both give Timestamp. Renumbering the enum therefore changes how numeric strings
				' are read.
				Return CType(System.Enum.Parse(GetType(CheckSumMethods), s, True), CheckSumMethods)
			Catch ex As System.Exception
				' Any parse failure is rethrown as ArgumentException, with the original exception
				' kept as InnerException.
				Throw New ArgumentException(
					RU.GetErrMsg_InvalidEnumValueString(GetType(CheckSumMethods)),
					"s", ex)
			End Try

		End Function

		''' <summary>
		''' Indicates whether the object is read-only. When an object is read-only, you cannot set any of
		''' its properties. This value can be changed by the programmer after the object has been created
		''' to signal the object that it cannot be written to any more.
		''' </summary>
		Public ReadOnly Property IsReadOnly() As Boolean
			Get
				Return _IsReadOnly
			End Get
		End Property

		''' <summary>
		''' Sets whether the object is read-only. You cannot call any property setter on a read-only object.
		''' </summary>
		Protected Sub SetReadOnly(ByVal b As Boolean)
			_IsReadOnly = b
		End Sub

		''' <summary>
		''' The method that is used to store the row version: Timestamp or Checksum
		''' </summary>
		Public Property CheckSumMethod() As CheckSumMethods
			Get
				Return _CheckSumMethod
			End Get
			Set(ByVal Value As CheckSumMethods)
				If IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_CheckSumMethod = Value
			End Set
		End Property

		''' <summary>
		''' This is the TableDefinition that contains information about checksum.
		''' </summary>
		Public Property TableDefinition() As TableDefinition
			Get
				Return _TableDefinition
			End Get
			Set(ByVal Value As TableDefinition)
				If IsReadOnly Then
					Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
				End If
				_TableDefinition = Value
			End Set
		End Property

		''' <summary>
		''' Constructor. Initializes this instance for the given arguments.
		''' </summary>
		''' <param name="tableDef">The table definition</param>
		''' <param name="checkSumMethod">The checksum methdod used.</param>
		''' <param name="isReadonly">Read only.</param>
		Public Sub New(ByVal tableDef As TableDefinition, ByVal checkSumMethod As CheckSumMethods, ByVal isReadonly As Boolean)

			' The properties are assigned before SetReadOnly because the setters throw once the
			' object is read-only. _IsReadOnly starts False, so these two assignments never throw.
			Me.TableDefinition = tableDef
			Me.CheckSumMethod = checkSumMethod
			Me.SetReadOnly(isReadonly)

		End Sub

		''' <summary>
		''' Reflexively compare two objects of Type CheckSum for equality.
		''' </summary>
		Public Overloads Shared Function Equals(ByVal obj1 As CheckSum, ByVal obj2 As CheckSum) As Boolean
			If IsNothing(obj1) AndAlso IsNothing(obj2) Then
				Return True
			End If
			If IsNothing(obj1) Then
				Return False
			End If

			Return obj1.Equals(obj2)
		End Function

		''' <summary>
		''' Compares this CheckSum with another. 
		''' </summary>
		''' <param name="obj">The other CheckSum.</param>
		''' <returns>True if all public properties are equal</returns>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			' Any exception during the comparison makes the result False instead of propagating.
			Try
				If IsNothing(obj) Then
					Return False
				End If

				' The runtime type of this instance decides. obj passes when it is of that type or
				' derived from it.
				If Not Me.GetType().IsInstanceOfType(obj) Then
					Return False
				End If

				Dim other As CheckSum = CType(obj, CheckSum)

				If Me.CheckSumMethod <> other.CheckSumMethod Then
					Return False
				End If
				If Not TableDefinition.Equals(Me.TableDefinition, other.TableDefinition) Then
					Return False
				End If
				Return True

			Catch
				Return False
			End Try
		End Function

		''' <summary>
		''' The hash code is the hash code of the table definition.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Try
				' A Nothing TableDefinition throws here and yields -1, so every checksum without a
				' table definition shares that hash code.
				Return TableDefinition.GetHashCode()
			Catch
				Return -1
			End Try
		End Function

		''' <summary>
		''' Checks if the given CheckSumValue contains a valid value for the given CheckSum.
		''' </summary>
		''' <param name="val">The CheckSumValue</param>
		''' <returns>True if the given value is valid.</returns>
		Public Overridable Function IsValidValue(ByVal val As CheckSumValue) As Boolean

			' A missing value counts as valid for every method.
			If IsNothing(val) Then
				Return True
			End If

			Select Case Me.CheckSumMethod
				Case BaseClasses.Data.CheckSum.CheckSumMethods.BinaryChecksum
					' Only numeric strings are parsed. A numeric string that Long.Parse rejects,
					' such as "1.5" or one beyond the Int64 range, makes the value invalid.
					If IsNumeric(val.Value) Then
						Try
							ParseDatabaseBinaryChecksum(val.Value)
						Catch
							Return False
						End Try
					End If
				Case BaseClasses.Data.CheckSum.CheckSumMethods.Checksum
					If IsNumeric(val.Value) Then
						Try
							ParseDatabaseChecksum(val.Value)
						Catch
							Return False
						End Try
					End If
				Case BaseClasses.Data.CheckSum.CheckSumMethods.Timestamp
					If IsDate(val.Value) Then
						Try
							ParseDatabaseTimestamp(val.Value)
						Catch
							Return False
						End Try
					End If
				Case BaseClasses.Data.CheckSum.CheckSumMethods.Custom
					' Custom values are checked only for length, against StringColumn.MAX_SIZE.
					If Len(val.Value) > StringColumn.MAX_SIZE Then
						Return False
					End If
			End Select

			Return True
		End Function

		''' <summary>
		''' Formats the given string to a valid CheckSumValue.
		''' </summary>
		''' <param name="s">The string representation of the checksum value.</param>
		''' <returns>The CheckSumValue.</returns>
		Public Overridable Function ParseValue(ByVal s As String) As CheckSumValue

			' Len covers both Nothing and "", and both give Nothing rather than an empty
			' CheckSumValue.
			If Len(s) < 1 Then
				Return Nothing
			End If

			' The input must be the XML form produced by FormatValue. Any other text throws
			' ArgumentOutOfRangeException.
			Return CheckSumValue.ParseXMLString(s)

		End Function

		''' <summary>
		''' Formats the given CheckSumValue.
		''' </summary>
		''' <param name="val">The CheckSumValue</param>
		''' <returns>The string representation of the value.</returns>
		Public Overridable Function FormatValue(ByVal val As CheckSumValue) As String

			If IsNothing(val) Then
				Return Nothing
			End If

			' The result is the XML form, not the raw Value, so ParseValue can read it back.
			Return val.ToString()

		End Function


		''' <summary>
		''' Formats the given CheckSumValue  as a string for display (in an error message, for instance). 
		''' </summary>
		''' <param name="val">The CheckSumValue</param>
		''' <returns>The string representation of the value.</returns>
		Public Overridable Function ToDisplayString(ByVal val As CheckSumValue) As String

			If IsNothing(val) Then
				Return Nothing
			End If

			Select Case Me.CheckSumMethod
				' Both checksum methods go through ParseDatabaseChecksum here, so an override of
				' ParseDatabaseBinaryChecksum does not affect display.
				Case BaseClasses.Data.CheckSum.CheckSumMethods.BinaryChecksum, BaseClasses.Data.CheckSum.CheckSumMethods.Checksum
					If IsNumeric(val.Value) Then
						Try
							' A parse failure is swallowed, and the raw Value is returned below.
							Return ParseDatabaseChecksum(val.Value).ToString(NumberColumn.DEFAULT_FORMAT)
						Catch
						End Try
					End If
				Case BaseClasses.Data.CheckSum.CheckSumMethods.Timestamp
					If IsDate(val.Value) Then
						Try
							' The "O" format gives the round-trip ISO 8601 form, which reads the
							' same under every culture.
							Return ParseDatabaseTimestamp(val.Value).ToString("O")
						Catch
						End Try
					End If
			End Select

			Return val.Value
		End Function

		''' <summary>
		''' Parses the given string value assuming it is a database BinaryChecksum and returns the actual value.
		''' </summary>
		''' <remarks>May throw a ParseException</remarks>
		Protected Overridable Function ParseDatabaseBinaryChecksum(ByVal s As String) As Long
			' Long.Parse uses the current culture and throws FormatException or OverflowException.
			' The callers in this class catch any exception.
			Return Long.Parse(s)
		End Function

		''' <summary>
		''' Parses the given string value assuming it is a database Checksum(TABLE_NAME) and returns the actual value.
		''' </summary>
		''' <remarks>May throw a ParseException</remarks>
		Protected Overridable Function ParseDatabaseChecksum(ByVal s As String) As Long
			Return Long.Parse(s)
		End Function

		''' <summary>
		''' Parses the given string value assuming it is a database timestamp and returns the actual value.
		''' </summary>
		''' <remarks>May throw a ParseException</remarks>
		Protected Overridable Function ParseDatabaseTimestamp(ByVal s As String) As DateTime
			' DateTime.Parse follows the current culture, so the same string can parse
			' differently, or fail, depending on the thread's culture.
			Return DateTime.Parse(s)
		End Function

	End Class

	''' <summary>
	''' This class holds the row-version text of one row. Its string form is the XML element built
	''' by ToXmlString.
	''' </summary>
	<Serializable()>
	Public Class CheckSumValue

		Private _CheckSumValue As String = ""
		''' <summary>
		''' The cache is not serialized, so after deserialization it is Nothing and is rebuilt on
		''' first use.
		''' </summary>
		<NonSerialized()>
		Private _XmlStringCache As String

		''' <summary>
		''' Creates the value for the given checksum.
		''' </summary>
		Public Property Value() As String
			Get
				Return _CheckSumValue
			End Get
			Set(ByVal Value As String)
				' Nothing is stored as "", so Value is never Nothing, and Equals treats Nothing
				' and "" alike.
				If IsNothing(Value) Then
					Value = ""
				End If
				' Clearing the cache here keeps ToXmlString in step with Value.
				_XmlStringCache = Nothing
				_CheckSumValue = Value
			End Set
		End Property

		''' <summary>
		''' Creates the value for the given checksum.
		''' </summary>
		Public Sub New(ByVal checkSumValue As String)
			Me.Value = checkSumValue
		End Sub

		''' <summary>
		''' Calls ToXmlString()
		''' </summary>
		Public Overrides Function ToString() As String
			Return Me.ToXmlString()
		End Function

		''' <summary>
		''' Reflexively compare this object with another for equality.
		''' </summary>
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			Try
				If IsNothing(obj) Then
					Return False
				End If

				If Not GetType(CheckSumValue).IsInstanceOfType(obj) Then
					Return False
				End If

				Dim other As CheckSumValue = CType(obj, CheckSumValue)

				' Only Value is compared, so two instances with the same text are equal.
				If Me.Value <> other.Value Then
					Return False
				End If

				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Return the hash code for some state unique to this
		''' object.
		''' </summary>
		Public Overrides Function GetHashCode() As Integer
			Try
				Return Me.Value.GetHashCode
			Catch
				Return -1
			End Try
		End Function

		' Returns the string in xml format.
		Friend Function ToXmlString() As String

			' For Value "123" the result is <checksum value="123" />. No XML declaration is
			' written, and the writer escapes quotes and ampersands in Value.
			If IsNothing(_XmlStringCache) Then

				Dim s As StringWriter = New StringWriter()
				Dim xsw As XmlTextWriter = New XmlTextWriter(s)

				xsw.WriteStartElement("checksum")
				xsw.WriteAttributeString("value", Value)
				xsw.WriteEndElement()

				Dim result As String = s.ToString()
				_XmlStringCache = result
			End If

			Return _XmlStringCache
		End Function

		Friend Shared Function ParseXMLString(ByVal s As String) As CheckSumValue
			If Len(s) < 1 Then
				Return Nothing
			End If

			' The prefix check is case-sensitive, so text starting with "<CheckSum" is rejected.
			If s.StartsWith("<checksum", System.StringComparison.InvariantCulture) Then

				Dim xdoc As XmlDocument = New XmlDocument()
				Dim attributes As XmlAttributeCollection

				' With no resolver, external DTDs and entities referenced by the text are not
				' fetched.
				xdoc.XmlResolver = Nothing
				xdoc.LoadXml(s)
				' Only the value attribute of the first node is read.
				Dim node As XmlNode = xdoc.FirstChild
				attributes = node.Attributes

				Dim valueAttr As XmlAttribute = CType(attributes.GetNamedItem("value"), XmlAttribute)

				Return New CheckSumValue(valueAttr.Value)

			Else
				' Nothing is passed as the message, so the exception carries the default message
				' and the rejected text as ActualValue.
				Throw New ArgumentOutOfRangeException("s", s, Nothing)
			End If
		End Function

	End Class

End Namespace
