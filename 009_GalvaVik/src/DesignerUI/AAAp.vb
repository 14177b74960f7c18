' Declares AAAp as a Friend class with no members.
#Region "Imports"

Imports System.Windows.Forms

Imports CSharpUtilities

Imports GalvaVik.Design

#End Region

Namespace DesignerUI
	Friend Class AAAp

	End Class

End Namespace
