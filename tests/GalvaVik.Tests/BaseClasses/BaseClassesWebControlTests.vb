Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' A web control of the library rendering its HTML: the tab container lays its panels out
''' as tabs only in the Tabbed layout, otherwise one after another with no tab markup.
''' </summary>
<Collection("BaseClasses")>
Public Class BaseClassesWebControlTests

    ''' <summary>
    ''' Renders in an application domain of its own: rendering starts System.Web, which under Mono
    ''' would take the configuration of the other tests' domain.
    ''' </summary>
    Public Class Renderer
        Inherits MarshalByRefObject

        Public Function Render(ByVal layout As String) As String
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
    End Class

    <Fact>
    Public Sub TabContainerLayouts()
        Dim domain As AppDomain = AppDomain.CreateDomain("render", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Dim renderer As Renderer = CType(domain.CreateInstanceAndUnwrap(GetType(Renderer).Assembly.FullName, GetType(Renderer).FullName), Renderer)
            Dim stacked As String = renderer.Render("Vertically stacked")
            Assert.Equal("<p>Orders grid</p><p>Customers grid</p>", stacked)

            Dim tabbed As String = renderer.Render("Tabbed")
            Assert.Contains(">Orders</span>", tabbed)
            Assert.Contains(">Customers</span>", tabbed)
            Assert.Contains("<p>Orders grid</p>", tabbed)
            Assert.Contains("display:none", tabbed)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

End Class
