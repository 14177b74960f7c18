' Renders the panel as a normal tab, or, when its parent's layout is not "Tabbed", renders only
' its children.
Namespace Web.UI.WebControls

	Public Class TabPanel
		Inherits AjaxControlToolkit.TabPanel

		Public Sub New()

		End Sub

		Public Overrides Sub RenderControl(writer As System.Web.UI.HtmlTextWriter)
			If (PanelLayout <> "Tabbed") AndAlso Me.Visible Then
				RenderChildren(writer)
			Else
				MyBase.RenderControl(writer)
			End If
		End Sub

		Public ReadOnly Property PanelLayout() As String
			Get
				' The parent must be this namespace's TabContainer; any other parent fails the
				' CType cast.
				Return CType(Me.Parent, TabContainer).PanelLayout
			End Get

		End Property
	End Class

End Namespace
