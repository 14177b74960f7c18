' Holds the name-to-value pairs that LanrodexTemplate substitutes into templates. Put adds a new
' name or overwrites an existing one, and GetContextVariables returns the stored dictionary
' itself.
Option Strict On
Option Explicit On

Imports System.Collections
Namespace Designer

	Class LanrodexTemplateContext
		Private contextVars As IDictionary
		Public Sub New()
			' Hashtable keys compare case-sensitively here, so "Table" and "table" are separate
			' variables.
			contextVars = New Hashtable()
		End Sub

		Friend Function Put(ByVal contextVarName As String, ByVal contextVarValue As Object) As Object
            If contextVars.Contains(contextVarName) Then
                contextVars.Item(contextVarName) = contextVarValue
            Else
                contextVars.Add(contextVarName, contextVarValue)
            End If
        End Function

		Friend Function GetOutputPath() As String
			Return ""
		End Function

		Friend Function SetOutputPath(ByVal path As String) As Object
		End Function

        Friend Function GetContextVariables() As IDictionary
			Return contextVars
        End Function

	End Class


End Namespace
