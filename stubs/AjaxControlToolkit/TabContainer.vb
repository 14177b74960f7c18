' Stand-in for AjaxControlToolkit.TabContainer and TabPanel: a container of tab panels rendered
' as plain HTML, a header strip with one entry per visible panel and the panels below it, only the
' active one shown.

''' <summary>
''' Holds TabPanel children; ActiveTabIndex is the panel shown.
''' </summary>
<ParseChildren(True, "Tabs"), PersistChildren(False)>
Public Class TabContainer
    Inherits WebControl

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Public Property ActiveTabIndex() As Integer

    ''' <summary>
    ''' The panels, in order.
    ''' </summary>
    Public ReadOnly Property Tabs() As ControlCollection
        Get
            Return Me.Controls
        End Get
    End Property

    Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Class, "ajax__tab_container")
        MyBase.AddAttributesToRender(writer)
    End Sub

    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Class, "ajax__tab_header")
        writer.RenderBeginTag(HtmlTextWriterTag.Div)
        Dim index As Integer = 0
        For Each panel As Control In Me.Controls
            Dim tab As TabPanel = TryCast(panel, TabPanel)
            If tab IsNot Nothing AndAlso tab.Visible Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, If(index = Me.ActiveTabIndex, "ajax__tab_tab ajax__tab_active", "ajax__tab_tab"))
                writer.RenderBeginTag(HtmlTextWriterTag.Span)
                writer.WriteEncodedText(tab.HeaderText)
                writer.RenderEndTag()
            End If
            index += 1
        Next
        writer.RenderEndTag()
        writer.AddAttribute(HtmlTextWriterAttribute.Class, "ajax__tab_body")
        writer.RenderBeginTag(HtmlTextWriterTag.Div)
        MyBase.RenderContents(writer)
        writer.RenderEndTag()
    End Sub

End Class

''' <summary>
''' One tab: its header text and its contents; shown only while it is its container's active tab.
''' </summary>
Public Class TabPanel
    Inherits WebControl

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Public Property HeaderText() As String = ""

    Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Class, "ajax__tab_panel")
        Dim container As TabContainer = TryCast(Me.Parent, TabContainer)
        If container IsNot Nothing AndAlso container.Controls.IndexOf(Me) <> container.ActiveTabIndex Then
            writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
        End If
        MyBase.AddAttributesToRender(writer)
    End Sub

End Class
