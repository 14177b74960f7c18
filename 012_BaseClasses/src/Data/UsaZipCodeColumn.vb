#Region "Imports statements"

Option Strict On
Imports System.Text.RegularExpressions
Imports BaseClasses.Utils

#End Region

Namespace Data

    ''' <summary>
    ''' Represents a table columns of type USA_Zip_Code
    ''' </summary>
    ''' <remarks>
    ''' </remarks>

    <[Serializable]> _
    Public Class UsaZipCodeColumn
        Inherits StringColumn

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.USA_Zip_Code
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

        'Creates a copy of the column
        Public Overrides Function Clone() As Object
            Dim column As New UsaZipCodeColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize(), Me.GetConstraintString(), Me.GetOperators(), "")
            column.InitializePropertiesFromColumn(CType(Me, BaseColumn))

            Return column
        End Function

#End Region

#Region "Methods to validate, parse and format data"

        ''' <summary>
        ''' Converts to native format.
        ''' </summary>
        ''' <param name="value">The column value.</param>
        ''' <returns>The column value converted to the native format.</returns>
        Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
            ' If the value is Nothing then provide an empty value.
            If IsNothing(value) Then Return New ColumnValue(Nothing)
            If value.IsNull Then Return value
            ' A nine digit zip code in its display form loses the divider after the first five digits.
            Dim valueStr As String = value.ToString()
            If Len(valueStr) = 10 AndAlso valueStr.Substring(5, 1) = "-" Then Return New ColumnValue(valueStr.Remove(5, 1))
            ' Otherwise nothing to change.
            Return value
        End Function ' ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue


        ''' <summary>
        ''' Checks whether the value is in native format.
        ''' </summary>
        ''' <param name="value">The value to check.</param>
        ''' <returns>True if the value is in native format, false if not.</returns>
        ''' <remarks>
        ''' </remarks>
        Public Overrides Function IsColumnValueNativeFormat(ByVal value As ColumnValue) As Boolean
            If Not MyBase.IsColumnValueNativeFormat(value) Then
                Return False
            End If

            If value.IsNull Then
                Return True
            End If

            Dim valueStr As String = value.ToString()
            ' The native form is 5 or 9 digits with no divider, for example "123456789".
            Select Case Len(valueStr)
                Case 5, 9
                Case Else
                    Return False
            End Select

            ' Keep only the decimal digits. The value must be unchanged by this.
            Dim filteredStr As String = RemoveInvalidCharsFromString("0123456789".ToCharArray(), valueStr)
            If valueStr <> filteredStr Then
                Return False
            End If

            Return True
        End Function 'IsColumnValueNativeFormat

        ''' <summary>
        ''' Validates the column value.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <returns>True, if the value is a valid zip code or empty.</returns>
        Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
            Dim theValue As ColumnValue = Me.ConvertToNativeFormat(value)
            If IsNothing(theValue) Then Return False
            If Not MyBase.IsValidValue(theValue) Then Return False

            If theValue.IsNull() Then Return True

            Dim theValueStr As String
            theValueStr = theValue.ToString()
            ' Test for length and contents
            If Not UsaZipCodeColumn.IsValidZipValue(theValueStr) Then Return False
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
                Dim temp As ColumnValue = New ColumnValue(s)
                ' Only the display divider is removed, so a value typed as "12345-6789" becomes "123456789".
                ' IsValidValue later checks the result.
                Dim convertedVal As ColumnValue = Me.ConvertToNativeFormat(temp)
                retVal = convertedVal

            Catch ex As Exception
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
            Return retVal
        End Function ' ParseValue


        ''' <summary>
        ''' Formats the value.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <param name="format">Not used in this implementation.</param>
        ''' <returns>Formatted column value.</returns>
        ''' <remarks>
        ''' </remarks>
        Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
            ' If value doesn't exist or is the empty string then use the default.
            If IsNothing(value) OrElse value.IsNull OrElse value.ToString() = "" Then value = New ColumnValue(Me.DefaultValue)
            Dim theValue As ColumnValue = Me.ConvertToNativeFormat(value)
            ' When both the value and the default are empty, Nothing is returned rather than an
            ' empty string.
            If IsNothing(theValue) OrElse theValue.IsNull Then Return Nothing

            Dim result As String = theValue.ToString()

            ' A nine digit zip code gets a divider after the first five digits.
            If Len(result) = 9 Then result = result.Substring(0, 5) & "-" & result.Substring(5)

            Return result
        End Function ' FormatValue

        ''' <summary>
        ''' Converts to the value to the database value to be inserted or updated
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <returns>The value of database as the proper type to update or set the database data to.</returns>
        ''' <remarks>
        ''' This function is used to get a value that can be passed to the ADO
        ''' Parameter.Value property.
        ''' </remarks>
        Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object
            ' If value doesn't exist or is the empty string then use the default.
            Dim localValue As ColumnValue
            If IsNothing(value) OrElse value.IsNull Then
                value = New ColumnValue(Me.DefaultValue)
            End If

            localValue = Me.ConvertToNativeFormat(value)

            If Not Me.IsValidValue(localValue) Then

                Dim msg As String = BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me)
                Throw New Exception(msg)

            End If

            If IsNothing(localValue) OrElse localValue.IsNull Then
                Return Nothing
            End If

            Try

                ' Numeric database types get the digits as a number, so "01234" becomes 1234 and
                ' the leading zero is not kept.
                If DataTypes.IsTypeCodeNumeric(Me.DbDataSystemType) Then
                    Return Convert.ChangeType(localValue.Value, Me.DbDataSystemType)
                End If

                ' String database types get the formatted text in its native form, so a nine-digit
                ' value is stored as its nine digits, without the hyphen.
                If DataTypes.IsTypeCodeString(Me.DbDataSystemType) Then
                    Return Me.ConvertToNativeFormat(New ColumnValue(Me.FormatValue(localValue, Me.DbFormat))).Value
                End If

            Catch
                ' Any conversion failure yields Nothing instead of an exception.
                Return Nothing
            End Try

            ' Database types that are neither numeric nor string receive Nothing.
            Return Nothing

        End Function ' ToDatabaseValue


#Region "Private static column-type specific method"

        Private Shared Function IsValidZipValue(ByVal usaZipCode As String) As Boolean
            'using regular expressioons to validate the zip code value 

            If Len(usaZipCode) > 0 Then


                'first check for zip code with optional plus 4 value and allow empty values 
                Dim result As Boolean
                ' The pattern accepts exactly 5 digits, optionally followed by 4 more, with no
                ' hyphen. "12345" and "123456789" pass; "12345-6789" fails.
                result = Regex.IsMatch(usaZipCode, "^(\d{5}(\d{4})?)$", RegexOptions.Singleline)
                Return result
            End If

            Return True

        End Function

#End Region

#End Region


#Region "Static methods"

        Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object
            Return UsaZipCodeColumn.ParseVal(columnName, value, outType, Nothing)
        End Function

        Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object
            ' This only validates. The input is returned unchanged and outType and format are
            ' ignored.
            If Not UsaZipCodeColumn.IsValidZipValue(value) Then
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(columnName))
            End If

            Return value
        End Function

        Public Overloads Shared Function FormatVal(ByVal value As Object) As String
            Return FormatVal(value, Nothing)
        End Function

        Public Overloads Shared Function FormatVal(ByVal value As Object, ByVal format As String) As String

            ' No hyphen is inserted here, unlike in FormatValue.
            Return CStr(value)
        End Function

#End Region

    End Class ' Class UsaZipCodeColumn
End Namespace
