Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace My

    Partial Friend Class MyApplication
    End Class

End Namespace

Namespace Tools
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ActivationServerSoap", [Namespace]:="http://www.vendor.example/AcS")>  _
    Public Class ac
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Private TROperationCompleted As System.Threading.SendOrPostCallback
        
        Private AOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ANUOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AVOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CVOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LCOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CEOperationCompleted As System.Threading.SendOrPostCallback
        
        Public Sub New()
            MyBase.New
            Me.Url = Global.GalvaVik.My.MySettings.Default.GalvaVik_Tools_ac
        End Sub
        
        Public Event TRCompleted As TRCompletedEventHandler
        
        Public Event ACompleted As ACompletedEventHandler
        
        Public Event ANUCompleted As ANUCompletedEventHandler
        
        Public Event DCompleted As DCompletedEventHandler
        
        Public Event AVCompleted As AVCompletedEventHandler
        
        Public Event CVCompleted As CVCompletedEventHandler
        
        Public Event LCCompleted As LCCompletedEventHandler
        
        Public Event CECompleted As CECompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/AcS/TR", RequestNamespace:="http://www.vendor.example/AcS", ResponseNamespace:="http://www.vendor.example/AcS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TR(ByVal ActInfo As sTR) As sRC
            Dim results() As Object = Me.Invoke("TR", New Object() {ActInfo})
            Return CType(results(0),sRC)
        End Function
        
        Public Function BeginTR(ByVal ActInfo As sTR, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TR", New Object() {ActInfo}, callback, asyncState)
        End Function
        
        Public Function EndTR(ByVal asyncResult As System.IAsyncResult) As sRC
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),sRC)
        End Function
        
        Public Overloads Sub TRAsync(ByVal ActInfo As sTR)
            Me.TRAsync(ActInfo, Nothing)
        End Sub
        
        Public Overloads Sub TRAsync(ByVal ActInfo As sTR, ByVal userState As Object)
            If (Me.TROperationCompleted Is Nothing) Then
                Me.TROperationCompleted = AddressOf Me.OnTROperationCompleted
            End If
            Me.InvokeAsync("TR", New Object() {ActInfo}, Me.TROperationCompleted, userState)
        End Sub
        
        Private Sub OnTROperationCompleted(ByVal arg As Object)
            If (Not (Me.TRCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TRCompleted(Me, New TRCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/AcS/A", RequestNamespace:="http://www.vendor.example/AcS", ResponseNamespace:="http://www.vendor.example/AcS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function A(ByVal ActInfo As sTR) As sRC
            Dim results() As Object = Me.Invoke("A", New Object() {ActInfo})
            Return CType(results(0),sRC)
        End Function
        
        Public Function BeginA(ByVal ActInfo As sTR, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("A", New Object() {ActInfo}, callback, asyncState)
        End Function
        
        Public Function EndA(ByVal asyncResult As System.IAsyncResult) As sRC
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),sRC)
        End Function
        
        Public Overloads Sub AAsync(ByVal ActInfo As sTR)
            Me.AAsync(ActInfo, Nothing)
        End Sub
        
        Public Overloads Sub AAsync(ByVal ActInfo As sTR, ByVal userState As Object)
            If (Me.AOperationCompleted Is Nothing) Then
                Me.AOperationCompleted = AddressOf Me.OnAOperationCompleted
            End If
            Me.InvokeAsync("A", New Object() {ActInfo}, Me.AOperationCompleted, userState)
        End Sub
        
        Private Sub OnAOperationCompleted(ByVal arg As Object)
            If (Not (Me.ACompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ACompleted(Me, New ACompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/AcS/ANU", RequestNamespace:="http://www.vendor.example/AcS", ResponseNamespace:="http://www.vendor.example/AcS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ANU(ByVal ActInfo As sTR) As sRC
            Dim results() As Object = Me.Invoke("ANU", New Object() {ActInfo})
            Return CType(results(0),sRC)
        End Function
        
        Public Function BeginANU(ByVal ActInfo As sTR, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ANU", New Object() {ActInfo}, callback, asyncState)
        End Function
        
        Public Function EndANU(ByVal asyncResult As System.IAsyncResult) As sRC
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),sRC)
        End Function
        
        Public Overloads Sub ANUAsync(ByVal ActInfo As sTR)
            Me.ANUAsync(ActInfo, Nothing)
        End Sub
        
        Public Overloads Sub ANUAsync(ByVal ActInfo As sTR, ByVal userState As Object)
            If (Me.ANUOperationCompleted Is Nothing) Then
                Me.ANUOperationCompleted = AddressOf Me.OnANUOperationCompleted
            End If
            Me.InvokeAsync("ANU", New Object() {ActInfo}, Me.ANUOperationCompleted, userState)
        End Sub
        
        Private Sub OnANUOperationCompleted(ByVal arg As Object)
            If (Not (Me.ANUCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ANUCompleted(Me, New ANUCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/AcS/D", RequestNamespace:="http://www.vendor.example/AcS", ResponseNamespace:="http://www.vendor.example/AcS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function D(ByVal ActInfo As sTR) As sRC
            Dim results() As Object = Me.Invoke("D", New Object() {ActInfo})
            Return CType(results(0),sRC)
        End Function
        
        Public Function BeginD(ByVal ActInfo As sTR, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("D", New Object() {ActInfo}, callback, asyncState)
        End Function
        
        Public Function EndD(ByVal asyncResult As System.IAsyncResult) As sRC
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),sRC)
        End Function
        
        Public Overloads Sub DAsync(ByVal ActInfo As sTR)
            Me.DAsync(ActInfo, Nothing)
        End Sub
        
        Public Overloads Sub DAsync(ByVal ActInfo As sTR, ByVal userState As Object)
            If (Me.DOperationCompleted Is Nothing) Then
                Me.DOperationCompleted = AddressOf Me.OnDOperationCompleted
            End If
            Me.InvokeAsync("D", New Object() {ActInfo}, Me.DOperationCompleted, userState)
        End Sub
        
        Private Sub OnDOperationCompleted(ByVal arg As Object)
            If (Not (Me.DCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DCompleted(Me, New DCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/AcS/AV", RequestNamespace:="http://www.vendor.example/AcS", ResponseNamespace:="http://www.vendor.example/AcS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AV(ByVal ActInfo As sTR) As sRC
            Dim results() As Object = Me.Invoke("AV", New Object() {ActInfo})
            Return CType(results(0),sRC)
        End Function
        
        Public Function BeginAV(ByVal ActInfo As sTR, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AV", New Object() {ActInfo}, callback, asyncState)
        End Function
        
        Public Function EndAV(ByVal asyncResult As System.IAsyncResult) As sRC
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),sRC)
        End Function
        
        Public Overloads Sub AVAsync(ByVal ActInfo As sTR)
            Me.AVAsync(ActInfo, Nothing)
        End Sub
        
        Public Overloads Sub AVAsync(ByVal ActInfo As sTR, ByVal userState As Object)
            If (Me.AVOperationCompleted Is Nothing) Then
                Me.AVOperationCompleted = AddressOf Me.OnAVOperationCompleted
            End If
            Me.InvokeAsync("AV", New Object() {ActInfo}, Me.AVOperationCompleted, userState)
        End Sub
        
        Private Sub OnAVOperationCompleted(ByVal arg As Object)
            If (Not (Me.AVCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AVCompleted(Me, New AVCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/AcS/CV", RequestNamespace:="http://www.vendor.example/AcS", ResponseNamespace:="http://www.vendor.example/AcS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CV() As String
            Dim results() As Object = Me.Invoke("CV", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginCV(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CV", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndCV(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub CVAsync()
            Me.CVAsync(Nothing)
        End Sub
        
        Public Overloads Sub CVAsync(ByVal userState As Object)
            If (Me.CVOperationCompleted Is Nothing) Then
                Me.CVOperationCompleted = AddressOf Me.OnCVOperationCompleted
            End If
            Me.InvokeAsync("CV", New Object(-1) {}, Me.CVOperationCompleted, userState)
        End Sub
        
        Private Sub OnCVOperationCompleted(ByVal arg As Object)
            If (Not (Me.CVCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CVCompleted(Me, New CVCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/AcS/LC", RequestNamespace:="http://www.vendor.example/AcS", ResponseNamespace:="http://www.vendor.example/AcS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LC() As Long
            Dim results() As Object = Me.Invoke("LC", New Object(-1) {})
            Return CType(results(0),Long)
        End Function
        
        Public Function BeginLC(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("LC", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndLC(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub LCAsync()
            Me.LCAsync(Nothing)
        End Sub
        
        Public Overloads Sub LCAsync(ByVal userState As Object)
            If (Me.LCOperationCompleted Is Nothing) Then
                Me.LCOperationCompleted = AddressOf Me.OnLCOperationCompleted
            End If
            Me.InvokeAsync("LC", New Object(-1) {}, Me.LCOperationCompleted, userState)
        End Sub
        
        Private Sub OnLCOperationCompleted(ByVal arg As Object)
            If (Not (Me.LCCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LCCompleted(Me, New LCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/AcS/CE", RequestNamespace:="http://www.vendor.example/AcS", ResponseNamespace:="http://www.vendor.example/AcS", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CE(ByVal ActInfo As sTR) As Boolean
            Dim results() As Object = Me.Invoke("CE", New Object() {ActInfo})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginCE(ByVal ActInfo As sTR, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CE", New Object() {ActInfo}, callback, asyncState)
        End Function
        
        Public Function EndCE(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CEAsync(ByVal ActInfo As sTR)
            Me.CEAsync(ActInfo, Nothing)
        End Sub
        
        Public Overloads Sub CEAsync(ByVal ActInfo As sTR, ByVal userState As Object)
            If (Me.CEOperationCompleted Is Nothing) Then
                Me.CEOperationCompleted = AddressOf Me.OnCEOperationCompleted
            End If
            Me.InvokeAsync("CE", New Object() {ActInfo}, Me.CEOperationCompleted, userState)
        End Sub
        
        Private Sub OnCEOperationCompleted(ByVal arg As Object)
            If (Not (Me.CECompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CECompleted(Me, New CECompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
    End Class
    
End Namespace
