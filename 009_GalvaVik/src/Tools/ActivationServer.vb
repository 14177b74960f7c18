' SOAP client proxy built on SoapHttpClientProtocol for a remote service with eight operations,
' bound as ActivationServerSoap. For each operation it keeps a SendOrPostCallback field and
' declares a matching Completed event, following the event-based asynchronous pattern. Option
' Strict Off permits late binding and implicit narrowing conversions in this file.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Tools
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over this code. DesignerCategory("code") opens
    ''' the class in the code editor instead of a designer. WebServiceBinding names the SOAP binding
    ''' whose operations the proxy calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ActivationServerSoap", [Namespace]:="http://activation.example/AcS")>  _
    Public Class ActivationServer
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' A SendOrPostCallback takes one Object state and is the delegate a SynchronizationContext
        ''' runs when work is posted to it. Each field pairs by name with one Completed event below
        ''' and is Nothing until assigned.
        ''' </summary>
        Friend checkExpirationOperationCompleted As System.Threading.SendOrPostCallback
        
        Friend checkLimitedCLADCountOperationCompleted As System.Threading.SendOrPostCallback
        
        Friend decrementLimitedCLADCountOperationCompleted As System.Threading.SendOrPostCallback
        
        Friend getAliveDataOperationCompleted As System.Threading.SendOrPostCallback
        
        Friend checkIsDeactivateableOperationCompleted As System.Threading.SendOrPostCallback
        
        Friend checkIsActivateableOperationCompleted As System.Threading.SendOrPostCallback
        
        Friend activateLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        Friend deactivateLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Raising one of these events runs every handler attached through AddHandler or a Handles
        ''' clause.
        ''' </summary>
        Public Event checkExpirationCompleted As checkExpirationCompletedEventHandler
        
        Public Event checkLimitedCLADCountCompleted As checkLimitedCLADCountCompletedEventHandler
        
        Public Event decrementLimitedCLADCountCompleted As decrementLimitedCLADCountCompletedEventHandler
        
        Public Event getAliveDataCompleted As getAliveDataCompletedEventHandler
        
        Public Event checkIsDeactivateableCompleted As checkIsDeactivateableCompletedEventHandler
        
        Public Event checkIsActivateableCompleted As checkIsActivateableCompletedEventHandler
        
        Public Event activateLicenseCompleted As activateLicenseCompletedEventHandler
        
        Public Event deactivateLicenseCompleted As deactivateLicenseCompletedEventHandler
        
    End Class
    
End Namespace
