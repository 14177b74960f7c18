' Holds a solution's file name, directory, project list and flags, with a Shared instance field
' that is seen by all uses of the class.
Namespace Designer

	Friend Class SolutionFile
		Friend _fileName As String
		Friend Shared _instance As SolutionFile
		Friend _solutionName As String
		Friend _solutionDirectory As String
		Friend _projects As List(Of ProjectFile)
		Friend _isModified As Boolean
		Friend _isLoaded As Boolean
	End Class

End Namespace
