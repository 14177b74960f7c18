Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' A web control of the library rendering its HTML (B19): the tab container lays its panels out
''' as tabs only in the Tabbed layout, otherwise one after another with no tab markup.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesWebControlTests

    Private Shared Function Render(ByVal layout As String) As String
        Dim container As New BaseClasses.Web.UI.WebControls.TabContainer()
        container.PanelLayout = layout
        For Each name As String In {"Orders", "Customers"}
            Dim panel As New BaseClasses.Web.UI.WebControls.TabPanel()
            panel.HeaderText = name
            panel.Controls.Add(New Literal() With {.Text = "<p>" & name & " grid</p>"})
            container.Controls.Add(panel)
        Next
        Dim text As New IO.StringWriter()
        container.RenderControl(New HtmlTextWriter(text))
        Return text.ToString()
    End Function

    <Fact>
    Public Sub TabContainerLayouts()
        Dim stacked As String = Render("Vertically stacked")
        Assert.Equal("<p>Orders grid</p><p>Customers grid</p>", stacked)

        Dim tabbed As String = Render("Tabbed")
        Assert.Contains(">Orders</span>", tabbed)
        Assert.Contains(">Customers</span>", tabbed)
        Assert.Contains("<p>Orders grid</p>", tabbed)
        Assert.Contains("display:none", tabbed)
    End Sub

End Class
