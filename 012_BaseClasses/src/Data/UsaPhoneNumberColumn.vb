#Region "Imports statements"

Option Strict On
Imports System.Text
Imports System.Text.RegularExpressions

#End Region

Namespace Data
    ''' <summary>
    ''' Represents a table column of type USA_Phone_Number.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>

    <[Serializable]> _
    Public Class UsaPhoneNumberColumn
        Inherits StringColumn

        ''' <summary>
        ''' This matches any run of dots, spaces and hyphens, including none, so digits may be
        ''' grouped freely.
        ''' </summary>
        Private Shared ReadOnly DIVIDER_STR As String = "[\.\ \-]*"

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.USA_Phone_Number
            End Get
        End Property

#Region "Constructor"

        ''' <summary>
        ''' Creates a new instance of a user-defined column in a table
        ''' The constructor is called by the schema 
        ''' information encoded in the generated code.
        ''' </summary>
        ''' <param name="columnNumber">An integer containing the definition order of the column in its table definition</param>
        ''' <param name="internalName">A globally unique (with the table definition) id for the column</param>
        ''' <param name="columnName">An alphanumeric name corresponding to the column name in the database</param>
        ''' <param name="tableDef">The table containing the column</param>
        ''' <param name="size">A constraint indicating how big the database column is.
        ''' It is not currently enforced.</param>
        ''' <param name="constraintString">A constraint corresponding to the database constraint that
        ''' acts to keep the column distinct or primary according to the business rules</param>
        ''' <param name="operators">An integer encoding various external-user (through the generated UI)
        ''' allowed operations as bitflags</param>
        ''' <param name="labelText">The default caption for the column.</param>
        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal size As Integer, ByVal constraintString As String, ByVal operators As StringColumn.StringOperators, ByVal labelText As String)
            MyBase.New(columnNumber, internalName, columnName, tableDef, size, constraintString, operators, labelText)

        End Sub

#End Region

#Region "Cloning"

        ''' <summary>
        ''' Clones the column.
        ''' </summary>
        Public Overrides Function Clone() As Object

            Dim column As New UsaPhoneNumberColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize(), Me.GetConstraintString(), Me.GetOperators(), "")
            column.InitializePropertiesFromColumn(CType(Me, BaseColumn))
            Return column

        End Function

#End Region

#Region " Validation, parsing, formating "

        ''' <summary>
        ''' Validates the column value.
        ''' </summary>
        ''' <param name="value">A ColumnValue object to check.</param>
        ''' <returns>True if the value is in the proper format for the column,
        ''' False otherwise</returns>
        ''' <remarks>
        ''' This function handles all data types supported by the Variant data class.
        ''' </remarks>
        Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
            Dim theValue As ColumnValue = Me.ConvertToNativeFormat(value)
            If IsNothing(theValue) Then Return False
            If Not MyBase.IsValidValue(theValue) Then Return False

            If theValue.IsNull() Then Return True

            Dim theValueStr As String
            Dim exp As Regex

            theValueStr = theValue.ToString()
            ' The stored form is an optional "(AAA) " area code followed by "EEE-NNNN", and
            ' letters are allowed in the number. The match is anchored only at the start, so
            ' trailing text such as an extension still passes.
            exp = New Regex("^(\([2-9][0-9]{2}\) )?[a-z2-9][a-z0-9]{2}-[a-z0-9]{4}", RegexOptions.IgnoreCase)

            ' match the expression 
            If Not exp.Match(theValueStr).Success Then
                Return False
            End If

            Return True
        End Function ' IsValidValue

        ''' <summary>
        ''' Parses the string return a typed value.
        ''' </summary>
        ''' <param name="s">The string to parse.</param>
        ''' <param name="format">The format.</param>
        ''' <returns>The new value as a typed object</returns>
        ''' <remarks>This function is necessary because some data column types
        ''' like USA_Phone_Number and State and Zipcode pair have 
        ''' two different string representations.</remarks>
        Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
            Dim retVal As ColumnValue
            Try
                If IsNothing(s) Then
                    ' Nothing goes straight to the base parser without normalizing.
                    retVal = MyBase.ParseValue(s, format)
                    Return retVal
                End If
                ' if a valid string then use a helper function on it to parse 
                ' translate into clean format 
                Dim parsedVal As String = CStr(UsaPhoneNumberColumn.ParseVal(Me.Name, s, Me.ColumnValueType))
                retVal = MyBase.ParseValue(parsedVal, format)
            Catch ex As Exception
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
            Return retVal
        End Function

        ''' <summary>
        ''' Cleans up string by removing extra divider chars between various phone 
        ''' number components which will be handled by the format method
        ''' </summary>
        ''' <param name="parsedStr">initial input string for phonenumber value</param>
        Private Shared Function CleanUpStr(ByVal parsedStr As String) As String
            'check for the empty or null values
            If parsedStr Is Nothing AndAlso parsedStr.Trim.Length = 0 Then Return Nothing
            'rremove any old divider 
            Dim buf As New StringBuilder(parsedStr)

            ' Remove each instance of a divider string by replacing it with nothing.
            buf.Replace(".", "")
            ' Only dots, hyphens, spaces and parentheses are removed. Letters and every other
            ' character are kept.
            buf.Replace("-", "")
            buf.Replace(" ", "")
            buf.Replace("(", "")
            buf.Replace(")", "")

            'return the result
            Return buf.ToString()
        End Function 'CleanUpStr

#End Region

#Region "Static methods"


        ''' <summary>
        ''' Parses the value.
        ''' </summary>
        ''' <param name="columnName">Name of the column.</param>
        ''' <param name="value">The value.</param>
        ''' <param name="outType">The out type.</param>
        ''' <returns>The converted value</returns>
        ''' <remarks>
        ''' </remarks>
        Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object
            Return UsaPhoneNumberColumn.ParseVal(columnName, value, outType, Nothing)
        End Function

        ''' <summary>
        ''' Method that takes in any input string for phone numbers in USA and transforms it into 
        ''' a valid phone number value ready for storage 
        ''' 
        '''</summary>
        ''' <param name="columnName">Name of the column.</param>
        ''' <param name="value">The value to be parsed. </param>
        ''' <param name="outType">The out type.</param>
        ''' <param name="format">The format.</param>
        ''' <returns>The converted value</returns>
        ''' <remarks>
        ''' </remarks>
        Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object
            Dim parsedStr As String
            Try
                parsedStr = ""
                If value Is Nothing Then
                    ParseVal = Nothing
                    Return ParseVal
                End If

                Dim exp As Regex = New Regex( _
        "^(?:((\+1)|(1))?" & _
            DIVIDER_STR & _
            "[\(]?" & _
            DIVIDER_STR & _
            ")(?<1>[2-9]" & _
            DIVIDER_STR & _
            "([0-9]" & _
            DIVIDER_STR & _
            "){2})?(?:[\)]?" & _
            DIVIDER_STR & _
            ")(?<2>[a-zA-Z-2-9]" & _
            DIVIDER_STR & _
            "([a-z-A-Z-0-9]" & _
            DIVIDER_STR & _
            "){6})(?<3>.*)" _
        )
                Dim mat As Match = exp.Match(value.Trim())

                If Not mat.Success Then
                    'no match try returning the original value 
                    Return value
                End If
                ' else if match succeed then proceed and extract parts and assemble them back in valid format 
                Dim buf As String
                ' Both the AreaCode and CNAC optional phone components.

                buf = CleanUpStr(mat.Groups(1).ToString())
                If Not buf Is Nothing AndAlso buf.Length > 0 Then
                    ' An area code, when present, is wrapped as "(AAA) " ahead of the local
                    ' number.
                    parsedStr = parsedStr & "(" & buf & ") "
                End If

                buf = CleanUpStr(mat.Groups(2).ToString())
                If Not buf Is Nothing AndAlso buf.Length > 0 Then
                    ' Group 2 holds seven characters once dividers are removed. For example,
                    ' "5550147" becomes "555-0147".
                    parsedStr = parsedStr & buf.Insert(3, "-")
                End If

                buf = CleanUpStr(mat.Groups(3).ToString())
                If Not buf Is Nothing AndAlso buf.Length > 0 Then
                    ' Anything after the seven-character number, with dividers stripped, is kept
                    ' after a single space.
                    parsedStr = parsedStr & " " & buf
                End If
                If outType <> TypeCode.String Then
                    ' For non-string column types only the digits are kept. For example, "(212)
                    ' 555-0147" becomes "2125550147" before numeric parsing.
                    parsedStr = BaseClasses.Utils.StringUtils.RemoveInvalidCharsFromString("1234567890".ToCharArray(), parsedStr)
                    Return NumberColumn.ParseVal(columnName, parsedStr, outType)
                End If
                Return parsedStr
            Catch ex As Exception
                ' Any failure, including one from numeric parsing, surfaces as the generic
                ' invalid-value message.
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(columnName))
            End Try
        End Function ' ParseVal


        ''' <summary>
        ''' Formats the val.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>
        ''' </remarks>
        Public Overloads Shared Function FormatVal(ByVal value As Object) As String
            Return FormatVal(value, Nothing)
        End Function

        ''' <summary>
        ''' Formats the val.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <param name="format">The format.</param>
        ''' <returns>The formatted value</returns>
        ''' <remarks>
        ''' </remarks>
        Public Overloads Shared Function FormatVal(ByVal value As Object, ByVal format As String) As String
            ' No reformatting is done here, because ParseVal has already stored the value in
            ' display form.
            Return CStr(value)
        End Function

#End Region

    End Class ' Class UsaPhoneNumberColumn 
End Namespace
