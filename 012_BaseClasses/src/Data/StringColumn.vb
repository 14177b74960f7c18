Imports System.Text
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Web
Imports BaseClasses.Data.SqlProvider

Namespace Data

	''' <summary>
	''' Defines a column in a database table that contains strings.
	''' </summary>
    <Serializable()> _
    Public Class StringColumn
        Inherits BaseColumn

#Region "Constants"

        ''' <summary>
        ''' This value indicates the maximum length of a string column.
        ''' </summary>
        Public Shared ReadOnly MAX_SIZE As Integer = 65535

        ''' <summary>
        ''' This value indicates the minimum length of a string column.  This number
        ''' is chosen to be at least the smallest length of any database varchar
        ''' type.
        ''' </summary>
        Public Shared ReadOnly MIN_SIZE As Integer = 1

#End Region ' Constants


#Region "Column Properties"

        ''' <summary>
        ''' The parsed list is not serialized. After deserialization it is Nothing and
        ''' GetConstraintValues rebuilds it from this string.
        ''' </summary>
        Private _ConstraintString As String
        <NonSerialized()> _
        Private _ConstraintValues As System.Collections.ArrayList

        ''' <summary>
        ''' Kept between MIN_SIZE and MAX_SIZE inclusive by SetSize.
        ''' </summary>
        Private _Size As Integer
        ''' <summary>
        ''' Trim combines with at most one case change. The combined members are sums, for example
        ''' TrimToLower = Trim Or ToLower = 3.
        ''' </summary>
        <Flags(), Serializable()> _
        Public Enum StringOperators

            '''<summary>This value corresponds to no specified operator</summary>
            None = 0

            '''<summary>This value indicates that the column value should be trimmed</summary>
            Trim = 1

            '''<summary>This value indicates that the column value should be lowercased</summary>
            ToLower = 2

            '''<summary>This value indicates that the column value should be uppercased</summary>
            ToUpper = 4

            '''<summary>This value indicates that the column value should be title-cased</summary>
            ToTitle = 8

            '''<summary>This value indicates that the column value should be lowercased &amp; trimmed</summary>
            TrimToLower = 3

            '''<summary>This value indicates that the column value should be uppercased &amp; trimmed</summary>
            TrimToUpper = 5

            '''<summary>This value indicates that the column value should be title-cased &amp; trimmed</summary>
            TrimToTitle = 9
        End Enum

        Private _Operators As StringOperators

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.String
            End Get
        End Property

#End Region

#Region "Constructors"

        '''<summary>Constructs a StringColumn object</summary>
        '''<param name="columnNumber">The order in which column should be displayed in grid</param>
        '''<param name="internalName">Name used for the column, internal to the application</param>
        '''<param name="columnName">Column name in the database table</param>
        '''<param name="tableDef">The table that this column is associated with</param>
        '''<param name="size">The size of the column in the database </param>
        '''<param name="constraintString">The list of allowed values as a string expression </param>
        '''<param name="operators">Operations such as trim, to lower case, to upper case etc. </param>
        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal size As Integer, ByVal constraintString As String, ByVal operators As StringOperators, ByVal labelText As String)
            ' The setters run before the base object can be made read-only, since each throws on a
            ' read-only column.
            MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)
            ColumnValueType = TypeCode.String
            SetSize(size)
            SetOperators(operators)
            SetConstraintString(constraintString)
            DisplayFormat = ""
        End Sub

        Public Overrides Function Clone() As Object
            Dim newColumn As New StringColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize, Me.GetConstraintString, Me.GetOperators, "")
            newColumn.InitializePropertiesFromColumn(Me)
            Return newColumn
        End Function

#End Region

#Region "Column Value Manipulation"

#Region "Helper functions"

        ''' <summary>
        ''' Trim is on unless "notrim" appears, so "" gives Trim but Nothing gives None (no
        ''' trimming). The first match of upper, lower, title wins, e.g. "upper lower" gives
        ''' ToUpper.
        ''' </summary>
        Friend Shared Function ParseStringColumnOperators(ByVal s As String) As StringOperators
            If IsNothing(s) Then
                Return StringOperators.None
            End If
            Dim operators As StringOperators = StringOperators.None
            If s.IndexOf("notrim", System.StringComparison.InvariantCulture) >= 0 Then
                operators = operators And Not StringOperators.Trim
            Else
                operators = operators Or StringOperators.Trim
            End If
            If s.IndexOf("upper", System.StringComparison.InvariantCulture) >= 0 Then
                operators = operators Or StringOperators.ToUpper
            ElseIf s.IndexOf("lower", System.StringComparison.InvariantCulture) >= 0 Then
                operators = operators Or StringOperators.ToLower
            ElseIf s.IndexOf("title", System.StringComparison.InvariantCulture) >= 0 Then
                operators = operators Or StringOperators.ToTitle
            End If
            Return operators
        End Function

        ''' <summary>
        ''' The caller's array is overwritten in place with SQL Server encoded items, which are then
        ''' joined with commas.
        ''' </summary>
        Friend Shared Function CreateConstraintString(ByVal encodeAsUnicode As Boolean, ByVal constraints As String()) As String
            Dim i As Integer
            For i = 0 To constraints.Length - 1
                constraints(i) = RDbAdapterUtils.Encode(constraints(i), encodeAsUnicode, AdapterMetaData.SQLAdapterType.SQLServer)
            Next
            Return Join(constraints, ",")
        End Function

        ''' <summary>
        ''' The input is a quoted list, optionally N-prefixed. For "N'a', N'it''s'", the leading N
        ''' and the outer quotes go, the text is split on "', N'" (a blank before the comma too) into "a" and "it''s", and doubled
        ''' quotes are restored, giving "it's". An empty string returns Nothing, meaning any value
        ''' is allowed.
        ''' </summary>
        Protected Function ParseConstraintString(constraintString As String) As System.Collections.ArrayList
            Dim result As System.Collections.ArrayList

            If Len(constraintString) > 0 Then
                Try
                    'MSSQL prefixes Unicode entries with N, so we have to remove the N
                    If constraintString.StartsWith("N'", System.StringComparison.InvariantCulture) Then
                        constraintString = constraintString.Substring(1)
                    End If
                    Dim components As String() = System.Text.RegularExpressions.Regex.Split(constraintString.Substring(1, constraintString.Length - 2), "(?<=('')*)' ?, ?N?'(?=('')*)")
                    Dim convertedComponents As New ArrayList(components.Length)
                    Dim component As String
                    For Each component In components
                        ' Each item goes through ParseDatabaseValue so it compares with values
                        ' built the same way.
                        Dim convertedComponent As Object = ParseDatabaseValue(component.Replace("''", "'"))
                        convertedComponents.Add(convertedComponent)
                    Next
                    result = convertedComponents
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                Return Nothing
            End If
            Return result
        End Function

        ''' <summary>
        ''' Trim runs first, then one case change; upper wins over lower, which wins over title.
        ''' Title case uses the current culture, so its output can vary with the thread's culture.
        ''' </summary>
        Protected Function PerformStringOperations(ByVal s As String) As String

            If Not IsNothing(s) Then
                If (Me.GetOperators() And StringOperators.Trim) > 0 Then
                    s = s.Trim
                End If
                If (Me.GetOperators() And StringOperators.ToUpper) > 0 Then
                    s = s.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                ElseIf ((Me.GetOperators() And StringOperators.ToLower) > 0) Then
                    s = s.ToLower(System.Globalization.CultureInfo.InvariantCulture)
                ElseIf ((Me.GetOperators() And StringOperators.ToTitle) <> 0) Then
                    s = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(s)
                End If
            End If
            Return s
        End Function

#End Region

        ''' <summary>
        ''' Nothing becomes a null ColumnValue rather than Nothing. Any other value is converted
        ''' through ToString, and a failure returns Nothing, which IsValidValue treats as invalid.
        ''' </summary>
        Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
            If IsNothing(value) Then
                Return New ColumnValue(Nothing)
            End If
            If value.IsNull OrElse IsColumnValueNativeFormat(value) Then
                Return value
            End If
            Dim result As ColumnValue
            Try
                Dim s As String = value.ToString()
                result = New ColumnValue(s)
            Catch ex As Exception
                result = Nothing
            End Try
            Return result
        End Function

        Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
            Dim newValue As ColumnValue = ConvertToNativeFormat(value)
            If IsNothing(newValue) Then
                Return False
            End If
            If newValue.IsNull Then
                Return Not IsRequired
            End If
            Dim constraintValues As System.Collections.ArrayList
            Dim s As String = newValue.ToString()
            ' Length is checked against the column size in characters, e.g. an 11-character value
            ' fails a size of 10.
            If s.Length > Me.GetSize() Then
                Return False
            End If
            ' With no constraint list, any value within the size limit passes.
            constraintValues = GetConstraintValues()
            If Not IsNothing(constraintValues) AndAlso Not constraintValues.Contains(newValue) Then
                Return False
            End If
            Return True
        End Function

        Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
            Try
                ' An empty input becomes a null value, and string operations only touch non-empty
                ' input.
                If IsNothing(s) OrElse s = "" Then
                    Return New ColumnValue(Nothing)
                End If
                s = PerformStringOperations(s)
                Return New ColumnValue(s)
            Catch ex As Exception
                ' Any failure is reported as an invalid-value message for this column, and the
                ' original exception is dropped.
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
        End Function

        Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
            ' A null or empty value is replaced by DefaultValue before formatting. The format
            ' argument is ignored.
            If IsNothing(value) OrElse value.IsNull OrElse value.ToString() = "" Then
                value = New ColumnValue(DefaultValue)
            End If
            Dim newValue As ColumnValue = ConvertToNativeFormat(value)
            If IsNothing(newValue) Then
                Return Nothing
            End If
            Return PerformStringOperations(newValue.ToString())
        End Function

        Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object
            ' An empty value is stored as DefaultValue, matching what FormatValue shows.
            If IsNothing(value) OrElse (value.IsNull Or value.ToString() = "") Then
                value = New ColumnValue(DefaultValue)
            End If
            Dim errMsg As String
            Dim newValue As ColumnValue = ConvertToNativeFormat(value)
            errMsg = ""
            If IsNothing(newValue) Then
                Return Nothing
            End If
            Dim result As Object
            If Not IsValidValue(newValue) Then
                errMsg = BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me)
                Dim nativeValue As ColumnValue = ConvertToNativeFormat(newValue)
                Dim s As String = nativeValue.ToString()
                ' When the value is too long, the size message replaces the generic one, e.g. 12
                ' characters against a size of 10.
                If Not IsNothing(s) AndAlso s.Length > Me.GetSize() Then
                    errMsg = BaseClasses.Resources.RU.GetErrMsg_InvalidColumnSize(Me, Me.GetSize())
                End If
                Throw New Exception(errMsg)
            End If
            If newValue.IsNull OrElse newValue.ValueType = DbDataSystemType Then
                Return newValue.Value
            End If
            Try
                ' If conversion to the database type fails, Nothing is returned instead of
                ' throwing.
                Dim converted As Object = System.Convert.ChangeType(newValue.Value, DbDataSystemType)
                result = converted
            Catch ex As Exception
                result = Nothing
            End Try
            Return result
        End Function

        Public Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object
            Return ParseVal(columnName, value, outType, Nothing)
        End Function

        ''' <summary>
        ''' These statics pass the text through unchanged, with no operators, size or constraint
        ''' checks.
        ''' </summary>
        Public Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object
            Return value
        End Function

        Public Shared Function FormatVal(ByVal value As Object) As String
            Return FormatVal(value, Nothing)
        End Function

        Public Shared Function FormatVal(ByVal value As Object, ByVal format As String) As String
            Return CStr(value)
        End Function

#End Region ' Column Value Manipulation


#Region "Column Property Accessors"

        Protected Overridable Function GetConstraintString() As String
            Return _ConstraintString
        End Function

        Protected Overridable Sub SetConstraintString(ByVal value As String)
            If (Me.IsReadOnly) Then
                Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
            End If
            ' An empty or missing string clears the constraint. Otherwise the string is stored
            ' only after it parses, and a parse failure is reported as ArgumentOutOfRangeException
            ' carrying the bad value.
            If Len(value) < 1 Then
                _ConstraintString = Nothing
                _ConstraintValues = Nothing
            Else
                Try
                    _ConstraintValues = ParseConstraintString(value)
                    _ConstraintString = value
                Catch ex As Exception
                    Throw New ArgumentOutOfRangeException("value", value, Nothing)
                End Try
            End If
        End Sub

        Public Overrides Function GetConstraintValues() As ArrayList
            ' The list is rebuilt lazily, because it is Nothing after deserialization.
            If IsNothing(_ConstraintValues) Then
                _ConstraintValues = ParseConstraintString(_ConstraintString)
            End If
            Return _ConstraintValues
        End Function

        ''' <summary>
        ''' Accessors for the StringColumn.Size property.
        ''' </summary>
        Protected Friend Overridable Function GetSize() As Integer
            Return _Size
        End Function

        Protected Overridable Sub SetSize(ByVal value As Integer)
            If (Me.IsReadOnly) Then
                Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
            End If
            ' The accepted range is 1 through 65535 inclusive, and a column cannot be read-only
            ' when set.
            If (value > StringColumn.MAX_SIZE) Then
                Throw New ArgumentOutOfRangeException("Size", value, value & " > " & StringColumn.MAX_SIZE)
            End If
            If (value < StringColumn.MIN_SIZE) Then
                Throw New ArgumentOutOfRangeException("Size", value, value & " < " & StringColumn.MIN_SIZE)
            End If
            _Size = value
        End Sub

        Protected Overridable Function GetOperators() As StringOperators
            Return _Operators
        End Function

        Protected Overridable Sub SetOperators(ByVal value As StringOperators)
            If (Me.IsReadOnly) Then
                Throw New InvalidOperationException("This object's properties cannot be modified because it is ReadOnly.")
            End If
            _Operators = value
        End Sub

#Region "Accessors for Readonly underlying class"
        ' These static methods are protected so that derived classes can
        ' expose them publicly if they wish.

        Protected Shared Function GetSize(ByVal col As StringColumn) As Integer
            Return col.GetSize()
        End Function

        Protected Shared Function GetConstraintString(ByVal col As StringColumn) As String
            Return col.GetConstraintString()
        End Function

        Protected Shared Function GetDefaultValue(ByVal col As StringColumn) As String
            Return col.DefaultValue
        End Function

        Protected Shared Function GetOperators(ByVal col As StringColumn) As StringOperators
            Return col.GetOperators()
        End Function
#End Region
#End Region ' Column Property Accessors


    End Class


End Namespace
