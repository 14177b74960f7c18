#Region "Namespaces"

Imports System.Windows.Forms

#End Region

Namespace DesignerUI
	''' <summary>
	''' Declares AAD as a Friend class whose initialization and methods regions hold no code.
	''' </summary>
	Friend Class AAD

#Region "Initialization"

#End Region

#Region "Methods"

#End Region

	End Class
End Namespace
