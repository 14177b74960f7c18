' Holds the state for building report pages. This covers tree nodes for selected and unselected
' fields, tree nodes for report-type totals, aggregate band lists, a band count and band-name
' tables. It also holds the caption prefixes that name each aggregate function. Two nested types
' support this data: a node comparer and FieldPathInfo, which ties a field definition to its path
' text.
Namespace DesignerUI


#Region "Reporting"

#Region "Page Builder"

Partial Friend Class AAAAAv
    Inherits Global.t

    Friend Enum ParentType
        RecordPanel = 0
        TablePanel = 1
    End Enum


    Friend SummaryForAggregates As GalvaVik.Designer.LayoutType

    Friend AggregateBandCreationEnabled As Boolean
    Friend AggregateNodes As List(Of List(Of String))

    Friend NumSelectedSelectedFields As TreeNode
    Friend NonSelectedFieldsAcrossNode As TreeNode
    Friend NonSelectedFieldsDownNode As TreeNode
    Friend usingReportTypeHorizontal As TreeNode
    Friend usingReportTypeVertical As TreeNode

#Region "Constants"

    Friend Const USING_REPORT_TYPE_MAX_FIELD_STRING As String = "Maximum of"
    Friend Const USING_REPORT_TYPE_MIN_FIELD_STRING As String = "Minimum of"
    Friend Const USING_REPORT_TYPE_AVG_FIELD_STRING As String = "Average of"
    ''' <summary>
    ''' USING_REPORT_TYPE_SUM_FIELD_STRING equals USING_REPORT_TYPE_TOTAL_SUM_STRING ("Sum of"), and
    ''' the two Count strings also match. Comparing text alone therefore cannot tell a field
    ''' aggregate from a total.
    ''' </summary>
    Friend Const USING_REPORT_TYPE_SUM_FIELD_STRING As String = "Sum of"
    Friend Const USING_REPORT_TYPE_COUNT_FIELD_STRING As String = "Count of"
    Friend Const USING_REPORT_TYPE_TOTAL_SUM_STRING As String = "Sum of"
    Friend Const USING_REPORT_TYPE_TOTAL_COUNT_STRING As String = "Count of"

#End Region

    Friend usingReportType As TreeNode
    Friend usingReportTypeGrandTotal As TreeNode
    Friend usingReportTypePageTotal As TreeNode
    Friend bandCount As Integer
    Friend bandsNames As ArrayList
    Friend usingReportTypeDictionary As Hashtable

    Partial Friend Class TreeNodeComparer
        Implements IComparer

        Friend firstText As String
        Friend secondText As String
        Friend thirdText As String
        Friend fourthText As String
    End Class

    ''' <summary>
    ''' Although it is declared Public, it is nested in a Friend class, so it is reachable only
    ''' inside this assembly.
    ''' </summary>
    Public Class FieldPathInfo
        Friend fieldDefinition As GalvaVik.Designer.W.x
        Friend fieldPathString As String
    End Class
    ''' <summary>
    ''' These are non-generic tables, so keys and values are Object. A missing key reads back as
    ''' Nothing, and Add with an existing key throws ArgumentException.
    ''' </summary>
    Friend horizontalBandNames As Hashtable
    Friend verticalBandNames As Hashtable


End Class

#End Region

#End Region

End Namespace
