' Declares AAH as a Friend class whose Methods region is empty.
#Region "Namespaces"

Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	Friend Class AAH

#Region "Methods"

#End Region

	End Class
End Namespace
