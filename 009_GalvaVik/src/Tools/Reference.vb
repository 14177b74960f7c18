' Handler signatures for the completion events of web service calls, one delegate per call. Each
' takes the sender and a completion arguments type with the same prefix, for example
' ACompletedEventHandler with ACompletedEventArgs. The eight delegates differ only in that
' arguments type.
Namespace Tools

    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub ACompletedEventHandler(ByVal sender As Object, ByVal e As ACompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub ANUCompletedEventHandler(ByVal sender As Object, ByVal e As ANUCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub AVCompletedEventHandler(ByVal sender As Object, ByVal e As AVCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub CECompletedEventHandler(ByVal sender As Object, ByVal e As CECompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub CVCompletedEventHandler(ByVal sender As Object, ByVal e As CVCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub DCompletedEventHandler(ByVal sender As Object, ByVal e As DCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub LCCompletedEventHandler(ByVal sender As Object, ByVal e As LCCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub TRCompletedEventHandler(ByVal sender As Object, ByVal e As TRCompletedEventArgs)

End Namespace
