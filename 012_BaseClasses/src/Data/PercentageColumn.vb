' Defines a numeric column whose values are shown as percentages. It reuses all parsing,
' validation and formatting of NumberColumn and changes only the format strings it supplies. The
' instance path stores a display format with an escaped percent sign and unescapes it in
' FormatValue before delegating to the base class. The shared ParseVal and FormatVal overloads
' pass the escaped default format straight through to NumberColumn.
Imports BaseClasses.Data.SqlProvider

Namespace Data

    <Serializable()> _
    Public Class PercentageColumn
        Inherits NumberColumn

#Region "Constants"

        '''<summary>This constant is a format string that will output a number with up to 10 decimal places</summary>
        Public Shadows Const DEFAULT_FORMAT As String = "0.##########\%"

#End Region

#Region "Column Properties"

        Public Overrides ReadOnly Property ColumnType() As BaseColumn.ColumnTypes
            Get
                Return BaseColumn.ColumnTypes.Percentage
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal precisionScale As String, ByVal constraintString As String, ByVal labelText As String)
            MyBase.New(columnNumber, internalName, columnName, tableDef, precisionScale, constraintString, labelText)
            ' Both formats write "\%", which in a .NET custom numeric format is a literal percent
            ' sign; an unescaped % in such a format scales the number by 100 before showing it.
            Me.DisplayFormat = DEFAULT_FORMAT
            Me.ToDisplayStringFormat = "0\%"
        End Sub

        Public Overrides Function Clone() As Object
            Dim newColumn As PercentageColumn
            Dim precisionScale As String = ""
            ' Precision and scale are joined as "precision.scale", so Precision 5 and Scale 2 give
            ' "5.2". Precision, Scale and EnforceScale are then also set on the clone directly,
            ' before InitializePropertiesFromColumn runs.
            precisionScale = Me.Precision.ToString() & "." & Me.Scale.ToString()
            newColumn = New PercentageColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, precisionScale, Me.GetConstraintString(), "")
            newColumn.Precision = Me.Precision
            newColumn.Scale = Me.Scale
            newColumn.EnforceScale = Me.EnforceScale
            newColumn.InitializePropertiesFromColumn(Me)
            Return newColumn
        End Function

#End Region

#Region "Column Value Manipulation"


        Public Overrides Function FormatValue(ByVal value As ColumnValue, ByVal format As String) As String
            If IsNothing(format) Then
                format = DisplayFormat
            End If
            ' A null format falls back to DisplayFormat, and the escape is stripped from either,
            ' so "0.##########\%" reaches the base class as "0.##########%".
            format = format.Replace("\%", "%")
            Return MyBase.FormatValue(value, format)
        End Function

        Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object

            Return ParseVal(columnName, value, outType, DEFAULT_FORMAT)
        End Function

        Public Shared Shadows Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object

            Return NumberColumn.ParseVal(columnName, value, outType, format)
        End Function
        Public Shared Shadows Function FormatVal(ByVal value As Object) As String
            Return FormatVal(value, DEFAULT_FORMAT)
        End Function

        Public Shared Shadows Function FormatVal(ByVal value As Object, ByVal format As String) As String

            Return NumberColumn.FormatVal(value, format)
        End Function


#End Region ' Column Value Manipulation

    End Class 'PercentageColumn

End Namespace
