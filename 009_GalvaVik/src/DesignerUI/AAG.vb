' Declares AAG as a Friend class whose initialization and methods regions hold no code.
#Region "Namespaces"

Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	Friend Class AAG

#Region "Initialization"

#End Region

#Region "Methods"

#End Region

	End Class
End Namespace
