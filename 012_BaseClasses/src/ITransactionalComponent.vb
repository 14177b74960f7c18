''' <summary>
''' Declares PreCommitTransaction and PostCommitTransaction events, both with plain EventArgs.
''' </summary>
Public Interface ITransactionalComponent
	Event PreCommitTransaction(ByVal sender As Object, ByVal e As EventArgs)
	Event PostCommitTransaction(ByVal sender As Object, ByVal e As EventArgs)
End Interface
