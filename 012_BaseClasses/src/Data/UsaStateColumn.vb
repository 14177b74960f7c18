#Region "Imports statements"

Option Strict On
Imports BaseClasses.Utils

#End Region

Namespace Data
    ''' <summary>
    ''' Represents a table column of type USA_State
    ''' </summary>
    ''' <remarks>
    ''' </remarks>

    <[Serializable]> _
    Public Class UsaStateColumn
        Inherits StringColumn

        ''' <summary>
        ''' "s" is the two-letter abbreviation and "S" is the full state name. These are used both
        ''' as DbFormat and as display formats.
        ''' </summary>
        Public Shadows Const DEFAULT_FORMAT As String = ""
        Public Const STATE_FORMAT_SHORT As String = "s"
        Public Const STATE_FORMAT_LONG As String = "S"

        Private _OriginalSize As Integer = -1

        Private Shared ReadOnly usaStatesObj As New UsaStates()

        ''' <summary>
        ''' Columns whose declared size is below this length, 11, store the two-letter abbreviation.
        ''' Columns at or above it store the full name. The constructor and IsValidDbFormat both
        ''' rely on this boundary.
        ''' </summary>
        Private Shared ReadOnly Property LongFormatColumnSizeBoundary() As Integer
            Get
                Return "mississippi".Length
            End Get
        End Property

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.USA_State
            End Get
        End Property

        ''' <summary>
        ''' A size below 1 is stored as -1, meaning "not recorded". Reading it then falls back to
        ''' the current column size.
        ''' </summary>
        Private Property OriginalSize() As Integer
            Get
                If _OriginalSize < 1 Then
                    Return Me.GetSize()
                End If
                Return _OriginalSize
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then
                    value = -1
                End If
                _OriginalSize = value
            End Set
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
            Me.DisplayFormat = STATE_FORMAT_LONG
            ' The declared width must be saved in OriginalSize before SetSize(50) widens the
            ' column. Reversing the two steps would record 50, and IsValidDbFormat would then
            ' allow the long format on a column too narrow for it.
            If size < LongFormatColumnSizeBoundary Then
                Me.DbFormat = STATE_FORMAT_SHORT
                Me.OriginalSize = Me.GetSize()
                Me.SetSize(50)
            Else
                Me.DbFormat = STATE_FORMAT_LONG
            End If
        End Sub ' New

#End Region

#Region "Cloning"

        ''' <summary>
        ''' Clones the column.
        ''' </summary>
        Public Overrides Function Clone() As Object

            Dim column As New UsaStateColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize(), Me.GetConstraintString(), Me.GetOperators(), "")
            ' GetSize() may return the widened 50, so the new column's constructor sees a wide
            ' column and does not record the declared width. Copying OriginalSize here keeps the
            ' long-format check working on the copy.
            column.OriginalSize = Me.OriginalSize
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

            ' A null value passes here. Whether a value is required is decided by the base check
            ' above.
            If theValue.IsNull() Then Return True

            Dim theValueStr As String


            theValueStr = theValue.ToString()
            Dim stateList As String(),
            targetType As UsaStates.usstate_search_type = UsaStates.usstate_search_type.abbreviation,
            searchFormat As UsaStates.usstate_return_type = UsaStates.usstate_return_type.abbreviation,
            searchkey As String

            searchkey = InvariantUCase(Trim(theValueStr))

            ' The value is valid only when the abbreviation lookup returns exactly one entry.
            stateList = usaStatesObj.GetStateList(searchkey, targetType, searchFormat)
            If IsNothing(stateList) OrElse stateList.Length <> 1 Then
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
            Try
                If IsNothing(s) Then Return New ColumnValue(Nothing)
                ' Input is trimmed and uppercased before lookup. For example, " tx " is searched
                ' as "TX".
                s = InvariantUCase(Trim(s))
                Dim stateList As String(),
                targetType As UsaStates.usstate_search_type = UsaStates.usstate_search_type.abbreviation,
                searchFormat As UsaStates.usstate_return_type = UsaStates.usstate_return_type.abbreviation,
                searchkey As String,
                result As String = Nothing
                stateList = Nothing
                ' its nothing 
                If s.Length = 0 Then
                    Return New ColumnValue(Nothing)
                    ' Assume that two character string represents the state abbreviation.
                ElseIf (s.Length = 2) Then
                    targetType = UsaStates.usstate_search_type.abbreviation
                    searchkey = s
                    stateList = usaStatesObj.GetStateList(searchkey, targetType, searchFormat)
                    ' If valid 
                    If Not IsNothing(stateList) AndAlso stateList.Length = 1 Then
                        result = stateList(0)
                    End If
                    ' Assume that everything else represents the full name of the state.
                Else
                    searchkey = s
                    stateList = usaStatesObj.GetStateList(searchkey, UsaStates.usstate_search_type.full_name, searchFormat)
                    ' If valid 
                    If Not IsNothing(stateList) AndAlso stateList.Length = 1 Then
                        result = stateList(0)
                    End If
                End If
                ' Done all case analysis 
                ' Now out the translation 
                If Not IsNothing(result) Then
                    ' Every successful lookup returns an abbreviation, so a parsed value is always
                    ' stored as the two-letter form.
                    Return Me.ConvertToNativeFormat(New ColumnValue(result))
                End If

                ' When there is no unique match, the uppercased text goes to the base parser
                ' unchanged. It is not rejected here; later validation rejects it.
                Return MyBase.ParseValue(s, format)

            Catch ex As Exception
                ' Any failure surfaces as the generic invalid-value message, and the original
                ' exception is discarded.
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me))
            End Try

        End Function

        ''' <summary>
        ''' Formats the value.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <param name="format">The format.</param>
        ''' <returns>The formatted column value string</returns>
        ''' <remarks>
        ''' </remarks>
        Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
            If IsNothing(format) Then format = Me.DisplayFormat
            ' If value doesn't exist or is the empty string then use the default.
            If IsNothing(value) OrElse value.IsNull OrElse value.ToString() = "" Then value = New ColumnValue(Me.DefaultValue)
            Dim theValue As ColumnValue = Me.ConvertToNativeFormat(value)
            If IsNothing(theValue) OrElse theValue.IsNull Then
                Return MyBase.FormatValue(theValue, format)
            End If
            Dim stateList As String()
            Dim searchFormat As UsaStates.usstate_return_type
            Dim searchkey As String = InvariantUCase(Trim(theValue.ToString()))
            stateList = Nothing

            ' Both formats search by abbreviation because the native value is the abbreviation.
            ' Any other format string leaves stateList empty and falls through to base formatting.
            Select Case format
                Case STATE_FORMAT_SHORT
                    ' first parse state to short string. 
                    searchFormat = UsaStates.usstate_return_type.abbreviation
                    stateList = usaStatesObj.GetStateList(searchkey, UsaStates.usstate_search_type.abbreviation, searchFormat)
                Case STATE_FORMAT_LONG
                    searchFormat = UsaStates.usstate_return_type.full_name
                    stateList = usaStatesObj.GetStateList(searchkey, UsaStates.usstate_search_type.abbreviation, searchFormat)
            End Select

            ' Return from here if valid
            If Not stateList Is Nothing AndAlso stateList.Length = 1 Then
                Return PerformStringOperations(stateList(0))
            End If

            ' Other wise parse
            Return MyBase.FormatValue(theValue, format)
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

            ' Validation happens before formatting, so an unknown state throws here instead of
            ' being written.
            If Not Me.IsValidValue(localValue) Then
                Dim msg As String = BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me)
                Throw New Exception(msg)
            End If

            If IsNothing(localValue) OrElse localValue.IsNull Then
                Return Nothing
            End If

            ' Short columns receive the abbreviation and wide columns the full name.
            Return Me.FormatValue(localValue, DbFormat)
        End Function ' ToDatabaseValue


        ''' <summary>
        '''  Parses the database value.
        ''' </summary>
        ''' <param name="value">The database value to parse.</param>
        ''' <returns>The parsed column value as a ColumnValue object</returns>
        Public Overrides Function ParseDatabaseValue(ByVal value As Object) As ColumnValue
            Dim rawValue As ColumnValue = MyBase.ParseDatabaseValue(value)
            ' No need to do any other processing if the value is null.
            If Not IsNothing(rawValue) Then

                ' Stored text is parsed like user input, so either a stored abbreviation or a full
                ' name reads back as the abbreviation.
                Return Me.ParseValue(rawValue.ToString())

            End If
            ' Otherwise return null value.
            Return Nothing
        End Function ' ParseDatabaseValue

        ''' <summary>
        ''' Converts to native format.
        ''' </summary>
        ''' <param name="value">The column value.</param>
        ''' <returns>The column value converted to the native format.</returns>
        Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
            Dim theValue As ColumnValue = MyBase.ConvertToNativeFormat(value)
            If IsNothing(theValue) Then
                Return Nothing
            End If
            If Not Me.IsColumnValueNativeFormat(theValue) Then

                ' If the value is not currently in native format or for that matter any string format then
                ' see if it is convertible to a known format.
                Dim theValueStr As String = theValue.ToString()
                ' Blank or whitespace-only text becomes a null value rather than an invalid one.
                If Len(Trim(theValueStr)) < 1 Then
                    theValue = New ColumnValue(Nothing)
                Else
                    Dim targetType As UsaStates.usstate_search_type
                    Dim searchkey As String
                    Dim stateList As String()
                    Dim state As String
                    ' After trimming, one or two characters are looked up as an abbreviation and
                    ' three or more as a full name. ParseValue instead treats only exactly two
                    ' characters as an abbreviation.
                    If Len(Trim(theValueStr)) < 3 Then
                        targetType = UsaStates.usstate_search_type.abbreviation
                    Else
                        targetType = UsaStates.usstate_search_type.full_name
                    End If

                    searchkey = InvariantUCase(Trim(theValueStr))
                    stateList = usaStatesObj.GetStateList(searchkey, targetType, UsaStates.usstate_return_type.abbreviation)

                    ' Zero matches or several matches both leave the value unconvertible. Callers
                    ' treat the returned Nothing as invalid.
                    If IsNothing(stateList) OrElse stateList.Length <> 1 Then
                        theValue = Nothing
                    Else
                        state = InvariantUCase(Trim(stateList(0)))
                        theValue = New ColumnValue(state)
                    End If

                End If
                ' A converted value must still be two characters long, otherwise the method
                ' returns Nothing.
                If Not IsNothing(theValue) AndAlso Not Me.IsColumnValueNativeFormat(theValue) Then

                    ' If the value could not be converted to native format then it's completely unknown so
                    ' return null.  The validation function will detect the error if the column is required.
                    Return Nothing
                End If
            End If
            Return theValue
        End Function ' ConvertToNativeFormat

        ''' <summary>
        '''  Checks whether the value is in native format.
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

            Dim valueStr As String = CType(value.ToString, String)

            ' Only the length is checked here, so any two-character string counts as native.
            ' Membership in the state list is checked by IsValidValue.
            If Len(valueStr) <> 2 Then
                Return False
            End If

            Return True
        End Function


        Public Overrides Function IsValidDbFormat(format As String) As Boolean
            Select Case format
                Case STATE_FORMAT_LONG
                    ' The long format is refused when the declared width was below 11, even though
                    ' the working size is 50.
                    If OriginalSize < LongFormatColumnSizeBoundary Then
                        Return False
                    End If
            End Select
            Return MyBase.IsValidDbFormat(format)
        End Function

#End Region

    End Class ' Class UsaStateColumn
End Namespace
