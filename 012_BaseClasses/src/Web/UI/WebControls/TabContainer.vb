Namespace Web.UI.WebControls

	''' <summary>
	''' Renders as a normal tab container only when PanelLayout is "Tabbed". Any other value lays
	''' the child panels out one after another.
	''' </summary>
	Public Class TabContainer
		Inherits AjaxControlToolkit.TabContainer

		''' <summary>
		''' Any value other than the exact, case-sensitive "Tabbed" gives the stacked layout.
		''' </summary>
		Private _PanelLayout As String = "Vertically stacked"

		Public Sub New()
		End Sub

		Public Overrides Sub RenderBeginTag(writer As System.Web.UI.HtmlTextWriter)
			'= Don't render the panel start tag in vertical mode. But render the start tag in Tabbed mode. In Tabbed mode
			' visible property of the ParentPanel controls a TabContainer. So hide the TabContainer only if the 
			' panel is invisible in Tabbed mode.
			If (PanelLayout = "Tabbed") OrElse Me.Visible Then
				MyBase.RenderBeginTag(writer)
			End If
		End Sub

		Public Overrides Sub RenderEndTag(writer As System.Web.UI.HtmlTextWriter)
			'= Don't render the panel end tag in vertical mode. But render the end tag in Tabbed mode. In Tabbed mode
			' visible property of the ParentPanel controls a TabContainer. So hide the TabContainer only if the 
			' panel is invisible in Tabbed mode.
			If (PanelLayout = "Tabbed") OrElse Me.Visible Then
				MyBase.RenderEndTag(writer)
			End If
		End Sub

		''' <summary>
		''' In stacked mode a visible container writes only its children, so no tab strip or wrapper
		''' markup appears. An invisible one goes to the base path, which renders nothing.
		''' </summary>
		Public Overrides Sub RenderControl(writer As System.Web.UI.HtmlTextWriter)
			'= We mandate control renders in tabbed mode.
			If (PanelLayout <> "Tabbed") AndAlso Me.Visible Then
				RenderChildren(writer)
			Else
				MyBase.RenderControl(writer)
			End If
		End Sub

		Public Property PanelLayout() As String
			Get
				Return _PanelLayout
			End Get
			Set(value As String)
				_PanelLayout = value
			End Set
		End Property

	End Class

End Namespace
