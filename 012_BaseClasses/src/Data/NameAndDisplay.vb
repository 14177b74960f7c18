Imports System.Web
Imports System.ComponentModel

Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Utils

Namespace Data

	''' <summary>
	''' Used for a list of columns
	''' </summary>
	Public Class NameAndDisplay

		Private _name As String
		Private _displayText As String

		''' <summary>
		''' Creates the object
		''' </summary>
		Public Sub New(ByVal name As String, ByVal displayText As String)
			' Both values are kept as given, including Nothing. The class has no setters, so
			' neither value can change after construction.
			_name = name
			_displayText = displayText
		End Sub

		''' <summary>
		''' Returns the name
		''' </summary>
		Public ReadOnly Property Name() As String
			Get
				Return _name
			End Get
		End Property

		''' <summary>
		''' Returns the DisplayText
		''' </summary>
		Public ReadOnly Property DisplayText() As String
			Get
				Return _displayText
			End Get
		End Property

	End Class

End Namespace
