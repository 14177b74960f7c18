Imports BaseClasses.Web

''' <summary>
''' Page plumbing (B18): the navigation history a page's requests leave.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesPageTests

    Private Shared Sub Visit(ByVal history As SessionNavigationHistory, ByVal url As String)
        Dim page As New BaseClasses.Web.UI.GenericPage()
        AddHandler page.Load, Sub() history.LogRequest(page)
        page.ProcessRequest(StartRequest(url))
    End Sub

    ''' <summary>
    ''' A new page is added; the same page with another query replaces the last entry; a postback
    ''' to the same URL adds nothing.
    ''' </summary>
    <Fact>
    Public Sub NavigationHistory()
        Dim history As New SessionNavigationHistory()
        Try
            Visit(history, "http://localhost/app/ShowOrders.aspx")
            Visit(history, "http://localhost/app/ShowOrder.aspx?Order=1")
            Visit(history, "http://localhost/app/ShowOrder.aspx?Order=2")
            Visit(history, "http://localhost/app/ShowOrder.aspx?Order=2")

            Assert.Equal({"/app/ShowOrders.aspx", "/app/ShowOrder.aspx?Order=2"}, history.GetRequestHistory().Select(Function(r) r._Url.PathAndQuery).ToArray())
            Assert.Equal("/app/ShowOrders.aspx", history.GetPreviousRequest()._Url.PathAndQuery)
            history.RemoveRequests(1)
            Assert.Equal("/app/ShowOrders.aspx", history.GetCurrentRequest()._Url.PathAndQuery)
        Finally
            System.Web.HttpContext.Current = Nothing
        End Try
    End Sub

End Class
