' Describes a table's primary key as a list of columns and converts key values between KeyValue
' objects and strings. ParseValue and the shared ToPrimaryKey accept either the XML form KeyValue
' writes or, for a single-column key, a bare value. FormatValue produces the bare form only when
' that single-column path can read it back. IsValidValue is the shared check: ParseValue applies
' it to its result, and FormatValue uses it to choose the output form.
Option Strict On
Option Explicit On

Imports BaseClasses.Utils

Namespace Data
    ''' <summary>
    ''' This class represents a primary key (which may or may not be compound).
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class PrimaryKey
        Inherits BaseKey

        Public Sub New(ByVal name As String, ByVal tableDef As TableDefinition)
            MyBase.New(name, tableDef)
        End Sub

        Public Overloads Sub AddColumn(ByVal column As BaseColumn)
            MyBase.AddColumn(column)
        End Sub

        ''' <summary>
        ''' Returns true if the column values in the KeyValue may be used to represent a record in the key's underlying table.
        ''' </summary>
        ''' <returns>True if the key value is valid.</returns>
        ''' <remarks></remarks>
        Public Overrides Function IsValidValue(ByVal kv As KeyValue) As Boolean
            If IsNothing(kv) Then
                Return False
            End If

            ' A KeyValue with more or fewer elements than the key has columns is rejected
            ' outright.
            If Me.Columns.Count <> kv.Count Then
                Return False
            End If

            Dim i As Integer
            For i = 0 To kv.Count - 1
                Dim c As Data.BaseColumn
                Dim columnName As String
                columnName = kv.ColumnName(i)
                ' An element may be named by internal name or by any other name the column
                ' collection knows; if both lookups fail, it names no column of this key.
                c = Me.Columns.GetByInternalName(columnName)
                If IsNothing(c) Then
                    c = (Me.Columns.GetByAnyName(columnName))
                End If
                If IsNothing(c) Then
                    Return False
                End If

                ' Parse failures and exceptions from column validation count as an invalid value
                ' rather than propagating.
                Try
                    Dim cv As ColumnValue
                    cv = c.ParseValue(kv.ColumnValue(i))
                    If Not c.IsValidValue(cv) Then
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try
            Next

            Return True
        End Function

        ''' <summary>
        ''' Parses the string representation of the key, returning a KeyValue or throwing if the given keyString is not in the correct format.
        ''' </summary>
        Public Shared Function ToPrimaryKey(ByVal keyString As String, ByVal table As Data.TableDefinition) As KeyValue
            ' A table with a DefaultKey leaves parsing and validation to that key. Without one,
            ' only the XML form is accepted, because the helper has no key to name a bare value's
            ' column, and the result is not validated.
            If Not IsNothing(table) _
                    AndAlso Not IsNothing(table.DefaultKey) Then
                Return table.DefaultKey.ParseValue(keyString)
            End If

            Return ParseValue_Helper(keyString, Nothing)

        End Function

        ''' <summary>
        ''' Parses the string representation of the key into a KeyValue instance.
        ''' </summary>
        Public Overridable Overloads Function ParseValue(ByVal keyString As String) As KeyValue
            Dim kv As KeyValue = ParseValue_Helper(keyString, Me)

            ' A Nothing result (an empty or all-null key) is returned without validation.
            If Not IsNothing(kv) Then
                If IsValidValue(kv) = False Then
                    Throw New Exception("Invalid key value.")
                End If
            End If
            Return kv
        End Function

        Public Overridable Function FormatValue(ByVal kv As KeyValue) As String
            Return FormatValue_Helper(kv, Me)
        End Function

        Private Shared Function ParseValue_Helper(ByVal keyString As String, ByVal pk As PrimaryKey) As KeyValue
            ' XML strings go to KeyValue.XmlToKey, which yields Nothing for "<key />" or all-null
            ' values; any other string needs exactly one key column.
            If keyString.StartsWith("<key", StringComparison.InvariantCulture) Then
                Return KeyValue.XmlToKey(keyString)
            ElseIf IsNothing(pk) _
                OrElse (pk.Columns.Count <> 1) Then
                Throw New Exception("Invalid key value.")
            Else
                Dim c As BaseColumn
                Dim columnName As String
                c = CType(pk.Columns(0), Data.BaseColumn)

                If c.TableDefinition.TableType = TableDefinition.TableTypes.Virtual Then
                    columnName = c.UniqueName
                Else
                    columnName = c.InternalName
                End If

                ' The raw string becomes the only element. For example, "42" with a non-virtual
                ' key column gives one element named by that column's InternalName, with value
                ' "42".
                Dim result As New KeyValue()
                result.AddElement(columnName, keyString)

                If result.IsNull Then
                    Return Nothing
                Else
                    Return result
                End If
            End If
        End Function

        Private Shared Function FormatValue_Helper(ByVal kv As KeyValue, ByVal pk As PrimaryKey) As String
            ' Numeric or binary single-column values are written bare, so an element "42" gives
            ' "42", which ParseValue_Helper reads back through its single-column branch. Composite
            ' keys, other column types and values failing IsValidValue use the XML form.
            If Not pk.IsCompositeKey Then
                If pk.IsValidValue(kv) Then
                    Dim c As BaseColumn = CType(pk.Columns(0), Data.BaseColumn)

                    If c.IsColumnValueTypeNumeric OrElse c.IsColumnValueTypeBinary Then
                        Return kv.ColumnValue(0)
                    Else
                        Return kv.ToString
                    End If
                End If
            End If
            Return kv.ToString
        End Function
    End Class
End Namespace
