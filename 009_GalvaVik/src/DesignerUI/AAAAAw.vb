' Holds the tree nodes and captions for an HTML template view: nodes for bands, grand and page
' totals and other items. It also keeps aggregate captions, a function limit of 6, page-total
' height bounds, and a list of band-name lists with a changed flag.
Namespace DesignerUI
Friend Class AAAAAw
    Inherits Global.t

    Friend AvailableFieldsNode As TreeNode
    Friend usingHTMLTemplateBandList As TreeNode
    Friend usingHTMLTemplateGrandTotal As TreeNode
    Friend usingHTMLTemplatePageTotal As TreeNode
    Friend usingHTMLTemplateOther As TreeNode


#Region "Constants"


    ''' <summary>
    ''' These captions end in " ...", so they never equal AAAAAv's report-type captions; for example
    ''' "Sum of ..." differs from "Sum of".
    ''' </summary>
    Friend Const USING_HTML_TEMPLATE_MAX_FIELD_STRING As String = "Maximum of ..."
    Friend Const USING_HTML_TEMPLATE_MIN_FIELD_STRING As String = "Minimum of ..."
    Friend Const USING_HTML_TEMPLATE_AVG_FIELD_STRING As String = "Average of ..."
    Friend Const USING_HTML_TEMPLATE_SUM_FIELD_STRING As String = "Sum of ..."
    Friend Const USING_HTML_TEMPLATE_COUNT_FIELD_STRING As String = "Count of ..."
    Friend Const USING_HTML_TEMPLATE_GRAND_TOTAL_STRING As String = "Grand Total"
    Friend Const USING_HTML_TEMPLATE_PAGE_TOTAL_STRING As String = "Page Total"

    Friend Const USING_HTML_TEMPLATE_GRAND_TOTAL_LABEL As String = "GrandTotalLabel"
    Friend Const USING_HTML_TEMPLATE_PAGE_TOTAL_LABEL As String = "PageTotalLabel"

    Friend Const USING_HTML_TEMPLATE_MAX_FUNC_COUNT As Integer = 6

    ''' <summary>
    ''' Heights are Doubles. Adding the 0.0 adjustment to the 60.0 maximum still gives 60.0.
    ''' </summary>
    Friend Const HTML_TEMPLATE_PAGE_TOTAL_MAX_HEIGHT As Double = 60.0
    Friend Const HTML_TEMPLATE_PAGE_TOTAL_ADJ_HEIGHT As Double = 0.0

#End Region

    Friend usingHTMLTemplateBandListNames As List(Of List(Of String))
    Friend usingHTMLTemplateIsChanged As Boolean

End Class

End Namespace
