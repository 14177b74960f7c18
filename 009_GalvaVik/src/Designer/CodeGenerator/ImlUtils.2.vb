Imports System.Web.UI.WebControls


Namespace Designer.CodeGenerator
Public Class ImlUtils

    Public Const RECORD_SET_NAME_DEFAULT As String = "Default"

    ''' <summary>
    ''' Determine what the default value for the visible width should be, if the default value for the length set is used instead of the explicit length set
    ''' </summary>
    ''' <param name="col"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CalculateDefaultVisibleWidth(ByVal col As SchemaManagement.ColumnDefinition) As String

        Dim defaultVisibleWidth As Int64
        Dim lengthSet As String = col.LengthSet

        If String.IsNullOrEmpty(lengthSet) Then

            ' With no length set, only variant types get a width, MAX_SIZE; all others start at 0.
            defaultVisibleWidth = 0
            Dim datatype = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)
            If datatype = OleDb.OleDbType.Variant OrElse datatype = OleDb.OleDbType.PropVariant Then
                defaultVisibleWidth = BaseClasses.Data.StringColumn.MAX_SIZE
            End If

        Else
            Dim lengthPos1 As String
            Dim lengthPos2 As String
            Dim lengthStringArray() As String = lengthSet.Split(CType(".", Char))
            ' Calculate visible Default
            If lengthStringArray.Length >= 1 Then
                ' Calculate Visible Width for the Default value 
                lengthPos1 = lengthStringArray(0)
                lengthPos2 = ""
                ' Two positions are added to the digits, plus the decimal places when present:
                ' "5.2" gives 2 + 5 + 2 = 9.
                defaultVisibleWidth = 2 + Int64.Parse(lengthPos1)
                If lengthStringArray.Length >= 2 Then
                    lengthPos2 = lengthStringArray(1)
                    defaultVisibleWidth = defaultVisibleWidth + Int64.Parse(lengthPos2)
                End If
            End If

        End If

        If lengthSet IsNot Nothing Then
            ' An empty string is not Nothing, so a column with an empty length set still gets 2 +
            ' 0 = 2 here rather than 0.
            Dim maxDefaultVisibleWidth = 2 + maxLengthSet(lengthSet)
            If maxDefaultVisibleWidth > defaultVisibleWidth Then
                defaultVisibleWidth = maxDefaultVisibleWidth
            End If
        End If

        ' Widths are capped at MAX_SIZE.
        If defaultVisibleWidth > BaseClasses.Data.StringColumn.MAX_SIZE Then
            defaultVisibleWidth = BaseClasses.Data.StringColumn.MAX_SIZE
        End If

        Return defaultVisibleWidth.ToString

    End Function

    ''' <summary>
    ''' Parse a specified length set to determine the max number of integer and decimal
    ''' places it allows.  This effectively defaults any integer or decimal place that
    ''' is not specified to be the same that is specified.  For example a length set
    ''' of "2" parses to Integer Places=2 and Decimal Places=2; while "3.1" parses to
    ''' Integer Places=3 and Decimal Places=1.
    ''' </summary>
    ''' <param name="lengthSet">Length set to parse</param>
    ''' <returns>Number of character positions</returns>
    ''' <remarks></remarks>
    Private Shared Function maxLengthSet(ByVal lengthSet As String) As Long

        Dim maxLength As Long

        ' Uses the numeric values of the parts: "3.1" gives 3 + 1 = 4, and "12" gives
        ' 12 * 2 = 24. A missing decimal part defaults to the integer places.
        Dim lengthSetParts() As String = lengthSet.Split(CType(".", Char))
        Dim intPlaces As Long
        Dim decPlaces As Long
        Long.TryParse(lengthSetParts(0), intPlaces)
        If lengthSetParts.Length = 2 AndAlso Long.TryParse(lengthSetParts(1), decPlaces) Then
            maxLength = intPlaces + decPlaces
        Else
            maxLength = intPlaces * 2
        End If

        Return maxLength

    End Function

End Class
End Namespace
