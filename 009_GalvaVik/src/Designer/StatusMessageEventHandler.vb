' Status message handler signatures: one takes a single StatusMessageEventArgs and the other takes
' an array.
Namespace Designer
    Delegate Sub StatusMessageEventHandler(ByVal sender As Object, ByVal e As StatusMessageEventArgs)
    Delegate Sub StatusMessageEventHandler2(ByVal sender As Object, ByVal e As StatusMessageEventArgs())
End Namespace
