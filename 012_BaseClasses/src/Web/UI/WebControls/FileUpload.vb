' Extends the HTML file input so the page it sits on can post files. On Load it switches the
' enclosing form to multipart encoding and registers for postback data; LoadPostData then copies
' the first posted value for its key into Value. CssClass maps straight to the class attribute.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports BaseClasses.Utils

#End Region

Namespace Web.UI.WebControls

  <ToolboxData("<{0}:FileUpload runat=server></{0}:FileUpload>"), _
  ValidationProperty("FileContent")> _
  Public Class FileUpload
    Inherits HtmlInputFile

#Region "Constructor"

#End Region

#Region "Member Variables"

#End Region

#Region "Event Handlers"

#End Region

#Region "Public API"

    <Category("Appearance"), Bindable(True), DefaultValue("")> _
    Public Overridable Property CssClass() As String
      Get
        Return Attributes("class")
      End Get

      Set(ByVal Value As String)
        Attributes("class") = Value
      End Set
    End Property

#End Region

#Region "Internal Methods"

    Protected Overridable Sub UpdateFormEncodingType()
      Dim HtmlForm As HtmlForm = MiscUtils.GetHtmlForm(Page)
      ' The enctype is changed only when a form is found and differs, since a file's bytes are
      ' posted only with multipart encoding.
      If Not IsNothing(HtmlForm) AndAlso HtmlForm.Enctype <> "multipart/form-data" Then HtmlForm.Enctype = "multipart/form-data"
    End Sub

    Protected Overrides Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As  _
          Collections.Specialized.NameValueCollection) As Boolean

      Dim data As String()

      'Load the file into the object 
      data = postCollection.GetValues(postDataKey)

      If Not IsNothing(data) AndAlso data.Length > 0 AndAlso Not IsNothing(data(0)) Then
        Me.Value = data(0)
      End If

      ' Returning False means no data-changed event is raised for this control.
      Return False

    End Function

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)

      MyBase.Render(writer)

    End Sub

    Protected Overridable Sub FileUpload_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

      UpdateFormEncodingType()

      ' Registration makes the page call LoadPostData on postback even when the post has no entry
      ' for this control.
      Page.RegisterRequiresPostBack(Me)

    End Sub
#End Region

  End Class

End Namespace
