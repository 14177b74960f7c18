Option Strict On
Option Explicit On


Namespace Data

    ''' <summary>
    ''' Represents a database column that is used to store password values.
    ''' </summary>
    <Serializable()> _
    Public Class PasswordColumn
        Inherits BaseClasses.Data.StringColumn

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.Password
            End Get
        End Property

        ''' <summary>
        ''' Instantiates a new PasswordColumn instance. 
        ''' </summary>
        ''' <param name="columnNumber">The number of the column.</param>
        ''' <param name="internalName">The internal name of the column.</param>
        ''' <param name="columnName">The name of the column.</param>
        ''' <param name="tableDef">The TableDefinition object for the table containing this column.</param>
        '''	<exclude/>
        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As BaseClasses.Data.TableDefinition, ByVal size As Integer, ByVal constraintString As String, ByVal operators As BaseClasses.Data.StringColumn.StringOperators, ByVal labelText As String)
            MyBase.New(columnNumber, internalName, columnName, tableDef, size, constraintString, operators, labelText)
        End Sub


        Public Overrides Function Clone() As Object
            ' An empty label is passed. InitializePropertiesFromColumn then runs on a clone that
            ' already holds this column's number, names, table, size, constraint and operators.
            Dim theClone As New PasswordColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize, Me.GetConstraintString, Me.GetOperators, "")

            Call theClone.InitializePropertiesFromColumn(Me)

            Return theClone

        End Function


        Public Overrides Function ToDisplayString(ByVal value As ColumnValue, ByVal format As String) As String
            ' The value is read only to be discarded, since FormatVal returns the masked text
            ' whatever it receives. A Nothing value still throws at value.ToString.
            Dim val As String = (CStr(value.ToString))
            Return FormatVal(val, format)
        End Function


        Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object
            Return ParseVal(columnName, value, outType, Nothing)
        End Function 'ParseVal


        Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object
            ' The text is returned unchanged; columnName, outType and format are ignored.
            Return value
        End Function


        Public Overloads Shared Function FormatVal(ByVal value As Object) As String
            Return FormatVal(value, Nothing)
        End Function

        Public Overloads Shared Function FormatVal(ByVal value As Object, ByVal format As String) As String
            ' This always returns the masked resource text for any value, including Nothing, and
            ' any format, so the stored value never appears in the result.
            Return BaseClasses.Resources.RU.GetStdMsg(Resources.RU.StdMsg.MaskedPasswordText)
        End Function

    End Class 
End Namespace
