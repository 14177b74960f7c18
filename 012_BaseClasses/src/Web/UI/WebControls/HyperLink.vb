' Adds to the standard hyperlink an HtmlAttributes wrapper over its Attributes, created on first
' read and reused afterwards.
#Region "Imports statements"

Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Namespace Web.UI.WebControls

  <DefaultProperty("Text"), ToolboxData("<{0}:HyperLink runat=server></{0}:HyperLink>")> _
  Public Class HyperLink
    Inherits System.Web.UI.WebControls.HyperLink

#Region "Declarations"
    ''' <summary>
    ''' Stays Nothing until HtmlAttributes is first read.
    ''' </summary>
    Private _HtmlAttributes As AttributeCollectionWrapper
#End Region

    Public ReadOnly Property HtmlAttributes() As AttributeCollectionWrapper
      Get
        If IsNothing(_HtmlAttributes) Then
          _HtmlAttributes = New  _
         AttributeCollectionWrapper(Me.Attributes)
        End If
        Return _HtmlAttributes
      End Get
    End Property

#Region "Constructor"

#End Region


  End Class

End Namespace
