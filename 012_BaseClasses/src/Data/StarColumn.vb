Imports BaseClasses.Data.SqlProvider

Namespace Data

	''' <summary>
	''' This class is for use when you need to display/access a column in the table that you
    ''' don't define in the project.  Star columns are not created for you. You must
    ''' manually create these column objects.
	''' </summary>
	''' <remarks>
    ''' From SqlServer books online:
    ''' The following syntax summary includes only the arguments that apply to
	''' SELECT list items.
	''' 
	''' Syntax
	''' 
	''' SELECT select_list
	''' 
	''' Arguments
	''' 
	''' *
	''' Specifies that all columns from all tables must be returned. Any columns from the base table are returned in the order specified in the table definition. A | qualified asterisk can be used with | table_name.*, which returns all columns from a single table in the event that two or more tables in the | FROM clause have columns with duplicate names.
	''' 
	''' Ordered Results (ORDER BY Clause)
	''' 
	''' The FROM clause specifies the table_name.
    ''' The WHERE clause specifies any search_conditions used to filter rows.
	''' The SELECT list identifies which columns are included in the result
	''' set. You can denote the columns with the asterisk (*) keyword to
    ''' specify that all columns from the table should be included in
    ''' the result. Or you can denote the columns explicitly by listing
	''' their names.
	''' </remarks>
    <Serializable()> _
    Public Class StarColumn
        Inherits BaseColumn
#Region "Constants"


#End Region ' Constants

#Region "Column Properties"

        ''' <summary>
        ''' Star columns stand for "*" in a select list and hold no value of their own.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.Star
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Class constructor
        ''' </summary>
        ''' <param name="columnNumber">
        ''' The order in which column should be displayed in grid.
        ''' </param>
        ''' <param name="internalName">
        ''' Name used for the column, internal to the application.
        ''' </param>
        ''' <param name="columnName">
        ''' The column name in the database table.
        ''' </param>
        ''' <param name="tableDef">
        ''' The table that this column is associated with.
        ''' </param>
        ''' <param name="labelText">
        ''' The label text for the column instance.
        ''' </param>
        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, _
                ByVal columnName As String, ByVal tableDef As TableDefinition, _
        ByVal labelText As String)
            ' Char type and a "*" display format mark the column as the select-list asterisk, not
            ' as a data field.
            MyBase.New(columnNumber, internalName, columnName, tableDef, labelText)
            ColumnValueType = TypeCode.Char
            CodeName = internalName
            DisplayFormat = "*"
        End Sub

        ''' <summary>
        ''' The label is passed empty, and the source column is then handed to
        ''' InitializePropertiesFromColumn.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim newColumn As New StarColumn( _
                Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, _
        "")
            newColumn.InitializePropertiesFromColumn(Me)
            Return newColumn
        End Function

#End Region

#Region "Column Value Manipulation"

        ''' <summary>
        ''' Any value, including Nothing, is accepted because there is no data to check.
        ''' </summary>
        Public Overrides Function IsValidValue(ByVal value As BaseClasses.Data.ColumnValue) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Parsing always yields Nothing, not a null ColumnValue, so callers must not dereference
        ''' the result.
        ''' </summary>
        Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As BaseClasses.Data.ColumnValue
            Return Nothing
        End Function

        ''' <summary>
        ''' Always empty, whatever the value or format, so a star column renders blank on screens.
        ''' </summary>
        Public Overrides Function FormatValue(ByVal value As BaseClasses.Data.ColumnValue, ByVal format As String) As String
            Return ""
        End Function

        ''' <summary>
        ''' Nothing is sent to the database, so the column never contributes a parameter value.
        ''' </summary>
        Public Overrides Function ToDatabaseValue(ByVal value As BaseClasses.Data.ColumnValue) As Object
            Return Nothing
        End Function

#End Region ' Column Value Manipulation

    End Class ' StarColumn

End Namespace
