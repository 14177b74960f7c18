' Declares AAL as a Friend class in DesignerUI with no members.
#Region "Namespaces"

Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	Friend Class AAL

	End Class
End Namespace
