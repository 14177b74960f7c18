Imports BaseClasses.Data.SqlProvider
Imports System.Data.SqlTypes
Imports System.Text

Namespace Data

    <Serializable()> _
    Public Class UniqueIdentifierColumn
        Inherits BaseColumn

#Region "Constants"

        '''<summary>This constant is a format string that will output as XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX</summary>
        Public Shadows Shared DEFAULT_FORMAT As String = ""

#End Region


#Region "Column Properties"

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.Unique_Identifier
            End Get
        End Property

#End Region

#Region "Constructors"

        '''<summary>Class constructor.</summary>
        '''<param name="columnNumber">The order in which column should be displayed in grid</param>
        '''<param name="internalName">Name used for the column, internal to the application</param>
        '''<param name="columnName">Column name in the database table</param>
        '''<param name="tableDef">The table that this column is associated with</param>
        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal labelText As String)
            MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)
            ColumnValueType = TypeCode.Object
            ' DEFAULT_FORMAT is empty, and Guid.ToString with an empty format uses the "D" layout
            ' of hyphen-separated groups.
            DisplayFormat = DEFAULT_FORMAT
        End Sub

        Public Overrides Function Clone() As Object
            Dim newColumn As New UniqueIdentifierColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, "")
            newColumn.InitializePropertiesFromColumn(Me)
            Return newColumn
        End Function

#End Region

#Region "Column Value Manipulation"

        Public Overrides Function IsValidDisplayFormat(ByVal format As String) As Boolean
            ' Accepts the Guid.ToString format letters N, D, B and P, plus an empty or null format
            ' and whatever DEFAULT_FORMAT currently holds; the matching cases have no body and
            ' fall through to True.
            Select Case format
                Case Nothing
                Case ""
                Case "N"
                Case "D"
                Case "B"
                Case "P"
                Case UniqueIdentifierColumn.DEFAULT_FORMAT
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Public Overrides Function IsColumnValueNativeFormat(ByVal value As ColumnValue) As Boolean
            If Not IsNothing(value) Then
                ' A null value counts as native, so it passes through conversion unchanged.
                If (value.IsNull OrElse (TypeOf value.Value Is Guid)) Then
                    Return True
                End If
            End If
            Return False
        End Function

        Public Overrides Function ConvertToNativeFormat(ByVal value As ColumnValue) As ColumnValue
            If IsNothing(value) Then
                Return Nothing
            End If
            If IsColumnValueNativeFormat(value) Then
                Return value
            End If
            Try
                ' An empty string becomes a null value, so IsValidValue accepts it only on
                ' optional columns.
                If (value.IsNull OrElse value.IsEmptyString) Then
                    Return New ColumnValue(Nothing, TypeCode.Object)
                End If
                Dim newGuid As Guid
                ' A SqlGuid that is itself null returns Nothing rather than a null ColumnValue, so
                ' IsValidValue rejects it even on an optional column.
                If TypeOf value.Value Is SqlGuid Then
                    Dim SqlGuidVal As SqlGuid = CType(value.Value, SqlGuid)
                    If SqlGuidVal.IsNull Then
                        Return Nothing
                    End If
                    newGuid = CType(SqlGuidVal, Guid)
                ElseIf value.IsValueTypeString Then
                    newGuid = New Guid(value.ToString)
                ElseIf value.IsValueTypeBinary Then
                    newGuid = New Guid(value.ToBinary)
                Else
                    newGuid = New Guid(value.ToString)
                End If

                Return New ColumnValue(newGuid, TypeCode.Object)
            Catch
                Return Nothing
            End Try
        End Function

        Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean
            Dim newValue As ColumnValue = ConvertToNativeFormat(value)
            If IsNothing(newValue) Then
                Return False
            End If
            If newValue.IsNull Then
                Return Not IsRequired
            End If
            Try
                ' Re-parses the Guid's 32-digit "N" text as a SqlGuid; the value is valid only if
                ' both steps complete without throwing.
                Dim newGuid As Guid = newValue.ToGuid
                Dim sqlGuidValue As SqlGuid = SqlGuid.Parse(newGuid.ToString("N"))
            Catch
                Return False
            End Try
            Return True
        End Function

        Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
            Try
                'NOTES: A valid input string has to be at least 32 chars wide:
                '       6D68D506-BC5C-47B8-9A63-C5F8C50A8E94  the trailing {  }  are
                '       optional values
                'If len()<32 return a Nothing - Null not allowed

                'If len() == 32 AND IsNotNull => accept 32 char string

                Dim l As Integer = Len(s)

                ' Empty input gives a null value, while 1 to 31 characters give Nothing without
                ' parsing, so "6D68D506" is rejected. From 32 characters on, the Guid constructor
                ' decides: "6D68D506BC5C47B89A63C5F8C50A8E94" and its hyphenated or braced forms
                ' are accepted, and unreadable text also yields Nothing.
                If l < 1 Then
                    Return New ColumnValue(Nothing, TypeCode.Object)
                ElseIf l < 32 Then
                    Return Nothing
                Else
                    Try
                        Dim g As New Guid(s)
                        Return New ColumnValue(g, TypeCode.Object)
                    Catch ex As Exception
                        ' Do nothing, just try another format
                    End Try

                    Return Nothing
                End If
            Catch
                Throw New Exception(BaseClasses.Resources.RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
        End Function

        Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
            ' Uses the Guid's own ToString, so format "B" prints the value in lowercase hex inside
            ' braces. A null input or a failed conversion gives Nothing rather than an empty
            ' string.
            If IsNothing(format) Then format = DisplayFormat
            If (IsNothing(value) OrElse value.IsNull()) Then
                Return Nothing
            End If
            Dim gvalue As Guid
            Dim newValue As ColumnValue = ConvertToNativeFormat(value)
            If (IsNothing(newValue) OrElse newValue.IsNull()) Then
                Return Nothing
            End If

            gvalue = CType(newValue.Value, Guid)
            Return gvalue.ToString(format)
        End Function

        Public Overrides Function ToDatabaseString( _
            ByVal value As ColumnValue, _
            ByVal generationArgs As SqlProvider.SqlGenerationArgs) As String

            If generationArgs Is Nothing Then
                Throw New ArgumentNullException("generationArgs")
            End If

            Dim adapter As IRelationalDataAdapter = generationArgs.Adapter
            If adapter Is Nothing Then
                Throw New ArgumentNullException("The adapter is nothing.")
            End If

            Dim encoder As IAdapterSqlFragmentEncoder = generationArgs.Encoder
            If encoder Is Nothing Then
                Throw New ArgumentNullException("The encoder is nothing.")
            End If

            ' A null or unconvertible value reaches the encoder as Nothing, together with whether
            ' the column's database type is a Unicode string. Otherwise the cast selects the Guid
            ' overload of Encode.
            Dim dbValue As Object = ToDatabaseValue(value)
            If IsNothing(dbValue) Then
                Return encoder.Encode(Nothing, DataTypes.IsDbTypeUnicodeString(DbDataType), adapter)
            Else
                Return encoder.Encode(CType(dbValue, System.Guid), adapter)
            End If
        End Function

#Region "Loading/Saving to the Database"

        Public Overrides Function ToDatabaseValue(ByVal value As ColumnValue) As Object
            ' Only converts and does not call IsValidValue. The result is the wrapped Guid, or
            ' Nothing for a null value or a failed conversion.
            Dim newValue As ColumnValue = ConvertToNativeFormat(value)
            If IsNothing(newValue) Then
                Return Nothing
            End If

            Dim result As Object
            result = newValue.Value

            Return result
        End Function

        Public Overrides Function ParseDatabaseValue(ByVal value As Object) As ColumnValue
            ' DBNull and Nothing become a null value typed Object, matching what
            ' ConvertToNativeFormat produces for empty input; other values go to the base parser.
            If (IsNothing(value) OrElse IsDBNull(value)) Then
                Return New ColumnValue(Nothing, TypeCode.Object)
            End If
            Return MyBase.ParseDatabaseValue(value)
        End Function

#End Region ' Load/Save
#End Region ' Column Value Manipulation

    End Class ' UniqueIdentifierColumn
End Namespace
