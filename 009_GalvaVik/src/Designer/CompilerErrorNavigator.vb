' Holds the most recent compiler error collection behind a single shared instance. Code reaches it
' through Instance, stores a collection with customizeCompileErrors and reads it back through
' CurrentCompilerErrorsList.
Imports System
Imports System.CodeDom.Compiler

Namespace Designer

	Friend Class CompilerErrorNavigator

		#Region "Class Variables"

		Private Shared _instance As CompilerErrorNavigator
		Private _compilerErrors As CompilerErrorCollection

		#End Region

		#Region "Instantiation"

		''' <summary>
		''' Creates the instance on the first read and returns that same object afterwards; the
		''' private constructor stops other code from making a second one.
		''' </summary>
		Friend Shared ReadOnly Property Instance() As CompilerErrorNavigator
			Get

				If _instance Is Nothing Then
					_instance = New CompilerErrorNavigator()
				End If
				Return _instance

			End Get
		End Property

		Friend ReadOnly Property CurrentCompilerErrorsList() as CompilerErrorCollection
			Get
				Return  _compilerErrors
			End Get
		End Property

		Private Sub New()

		End Sub

		#End Region

		#Region "Methods"

		''' <summary>
		''' Replaces the stored collection rather than adding to it. CurrentCompilerErrorsList
		''' returns Nothing until this has run once.
		''' </summary>
		Friend Sub customizeCompileErrors(	byVal errors as CompilerErrorCollection , byVal sesName as String)
			_compilerErrors = errors
		End Sub

		Friend Function getFile(byVal codeOrDesign as String) as String
			return ""
		End Function

		Friend Function getLine(byVal codeOrDesign as String) as Integer
			return 1
		End Function

		Friend Function getColumn(byVal codeOrDesign as String) as Integer
			return 1
		End Function

		Friend Function getErrNum(byVal codeOrDesign as String) as Integer
			return 1
		End Function

		#End Region

	End Class

End Namespace 'GalvaVik.Designer
