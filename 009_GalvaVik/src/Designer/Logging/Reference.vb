' Handler signature for the completion event of an asynchronous AddLogEntryService web service
' call, receiving the sender and its completion arguments.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Designer.Logging
   
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
    Public Delegate Sub AddLogEntryServiceCompletedEventHandler(ByVal sender As Object, ByVal e As AddLogEntryServiceCompletedEventArgs)
    
End Namespace
