' Acts as a client proxy for a remote SOAP service that reports on sites, webs, lists, list items,
' folders, attachments, content and change logs. Each synchronous method packs its inputs into an
' object array and hands it to the inherited Invoke. It then unpacks the returned array, where
' slot 0 holds the return value and the later slots fill the ByRef outputs in declared order. Each
' pair of asynchronous overloads funnels into InvokeAsync with a callback field created on first
' use, and that callback turns the base completion arguments into a typed event. The endpoint
' comes from application settings at construction. The Url and UseDefaultCredentials shadows share
' one flag, so default credentials turned on for a local development host are switched off when
' the proxy moves elsewhere, unless a caller chose them.
Option Strict Off
Option Explicit On

Imports GalvaVik
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Global.SiteData
    
    ''' <summary>
    ''' The binding attribute ties the SOAP methods below to one named binding and XML namespace.
    ''' DebuggerStepThrough makes the debugger step over these members instead of into them. The
    ''' designer category keeps the class opening in code view rather than on a designer surface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SiteDataSoap", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")>  _
    Public Class SiteData
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One cached callback per remote operation. Each is created on the first asynchronous call
        ''' of that operation and reused afterwards, so repeated calls do not allocate a new
        ''' delegate. Each points at the matching private On...OperationCompleted method.
        ''' </summary>
        Private GetSiteAndWebOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetSiteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetWebOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListItemsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EnumerateFolderOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAttachmentsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetURLSegmentsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetListCollectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetContentOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetSiteUrlOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetChangesOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials counts as a caller's choice. It is false only when
        ''' the constructor turned default credentials on because the configured endpoint was local.
        ''' The Url setter reads it to decide whether it may undo that automatic choice; nothing
        ''' here sets it back to false after construction.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigns through the shadowed Url setter, not the base property. The setter's reset
            ' branch needs the old base Url to be a local address, so this first assignment only
            ' stores the configured endpoint.
            Me.Url = Global.GalvaVik.My.MySettings.Default.DesignerLib_SiteData_SiteData
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The assignment above went through the shadowed property, which marks the flag
                ' true, so this reset must come after it. Swapping the two lines would leave the
                ' automatic choice looking explicit, and the Url setter would never switch it off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local endpoint keeps the base default for credentials and marks the flag
                ' true. As a result, later Url changes never touch UseDefaultCredentials on this
                ' instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that leaving a local host can reset credentials. Example: the
        ''' endpoint is localhost on port 8080 and the flag is false. Setting Url to a host on port
        ''' 80 then switches default credentials off before the new address is stored. Setting Url
        ''' to another local address changes nothing.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current base Url is local, the flag is
                ' false, and the new value is not local. The old value is read before MyBase.Url
                ' is overwritten below. Reversing that order would test the new address twice and
                ' never see the move away from the local host.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, bypassing the shadow, so switching
                    ' credentials off is not recorded as a caller's choice and the flag stays
                    ' false.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that a caller made the choice. Once set this
        ''' way, the Url setter leaves credentials alone for the life of the instance, even when the
        ''' value set is the same as before.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each completion event is raised only for calls started through the matching Async
        ''' overloads; synchronous calls return directly and raise nothing. In VB each event also
        ''' gets a hidden backing field named with an Event suffix. The completion methods below
        ''' test that field for attached handlers.
        ''' </summary>
        Public Event GetSiteAndWebCompleted As GetSiteAndWebCompletedEventHandler
        
        Public Event GetSiteCompleted As GetSiteCompletedEventHandler
        
        Public Event GetWebCompleted As GetWebCompletedEventHandler
        
        Public Event GetListCompleted As GetListCompletedEventHandler
        
        Public Event GetListItemsCompleted As GetListItemsCompletedEventHandler
        
        Public Event EnumerateFolderCompleted As EnumerateFolderCompletedEventHandler
        
        Public Event GetAttachmentsCompleted As GetAttachmentsCompletedEventHandler
        
        Public Event GetURLSegmentsCompleted As GetURLSegmentsCompletedEventHandler
        
        Public Event GetListCollectionCompleted As GetListCollectionCompletedEventHandler
        
        Public Event GetContentCompleted As GetContentCompletedEventHandler
        
        Public Event GetSiteUrlCompleted As GetSiteUrlCompletedEventHandler
        
        Public Event GetChangesCompleted As GetChangesCompletedEventHandler
        
        ''' <summary>
        ''' Sends only strUrl. strSite and strWeb are never sent and receive slots 1 and 2 of the
        ''' response. The UInteger in slot 0 is returned without any check here on its value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetSiteAndWeb", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSiteAndWeb(ByVal strUrl As String, ByRef strSite As String, ByRef strWeb As String) As UInteger
            ' The base class looks up the SOAP metadata by the operation name given here, so it
            ' must match this method's name. Invoke throws on a SOAP fault or transport failure,
            ' in which case no ByRef output is assigned.
            Dim results() As Object = Me.Invoke("GetSiteAndWeb", New Object() {strUrl})
            strSite = CType(results(1),String)
            strWeb = CType(results(2),String)
            ' With Option Strict Off these conversions are checked at run time. A Nothing in slot
            ' 0 would convert to 0 rather than throw.
            Return CType(results(0),UInteger)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, so every call started through this overload carries the
        ''' same state and completion handlers cannot tell such calls apart.
        ''' </summary>
        Public Overloads Sub GetSiteAndWebAsync(ByVal strUrl As String)
            Me.GetSiteAndWebAsync(strUrl, Nothing)
        End Sub
        
        Public Overloads Sub GetSiteAndWebAsync(ByVal strUrl As String, ByVal userState As Object)
            ' Only creates the delegate on first use. It is not a guard against overlapping calls;
            ' several pending InvokeAsync calls may share the same callback.
            If (Me.GetSiteAndWebOperationCompleted Is Nothing) Then
                Me.GetSiteAndWebOperationCompleted = AddressOf Me.OnGetSiteAndWebOperationCompleted
            End If
            ' InvokeAsync returns at once. The base class later calls the cached callback with
            ' completion arguments, posting it through the synchronization context captured at
            ' this call, so a call started on a UI thread completes on that thread.
            Me.InvokeAsync("GetSiteAndWeb", New Object() {strUrl}, Me.GetSiteAndWebOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when an asynchronous GetSiteAndWeb finishes. If no handler is attached, the
        ''' results, including any error, are dropped silently. Otherwise the operation's own event
        ''' args are built from the raw Results array, Error, Cancelled flag and the userState the
        ''' caller passed in.
        ''' </summary>
        Private Sub OnGetSiteAndWebOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSiteAndWebCompletedEvent) Is Nothing) Then
                ' The cast assumes the argument is the InvokeCompletedEventArgs the base class
                ' passes for a completed invocation; any other object would throw
                ' InvalidCastException here.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSiteAndWebCompleted(Me, New GetSiteAndWebCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no inputs: New Object(-1) {} has an upper bound of -1 and therefore zero elements.
        ''' Slot 0 is the return value and slots 1 to 5 map to the five ByRef outputs in declared
        ''' order. Reordering these parameters without reordering the slots would misalign every
        ''' output. IsNullable false on the array item attribute tells the XML serializer that items
        ''' of vWebs are not written as nil elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetSite", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSite(ByRef sSiteMetadata As _sSiteMetadata, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef vWebs() As _sWebWithTime, ByRef strUsers As String, ByRef strGroups As String, ByRef vGroups() As String) As UInteger
            Dim results() As Object = Me.Invoke("GetSite", New Object(-1) {})
            sSiteMetadata = CType(results(1),_sSiteMetadata)
            vWebs = CType(results(2),_sWebWithTime())
            strUsers = CType(results(3),String)
            strGroups = CType(results(4),String)
            vGroups = CType(results(5),String())
            Return CType(results(0),UInteger)
        End Function
        
        ''' <summary>
        ''' Sends the same empty argument list as GetSite, with Nothing as userState.
        ''' </summary>
        Public Overloads Sub GetSiteAsync()
            Me.GetSiteAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetSiteAsync(ByVal userState As Object)
            If (Me.GetSiteOperationCompleted Is Nothing) Then
                Me.GetSiteOperationCompleted = AddressOf Me.OnGetSiteOperationCompleted
            End If
            Me.InvokeAsync("GetSite", New Object(-1) {}, Me.GetSiteOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Same forwarding as the other completion methods: nothing is raised when no handler is
        ''' attached to GetSiteCompleted.
        ''' </summary>
        Private Sub OnGetSiteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSiteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSiteCompleted(Me, New GetSiteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns seven outputs from one request with no inputs. Metadata is in slot 1, the web,
        ''' list and URL arrays in slots 2 to 4, the role string in slot 5, and two string arrays in
        ''' slots 6 and 7. Each array cast fails at run time if the response maps to a different
        ''' type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetWeb", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetWeb(ByRef sWebMetadata As _sWebMetadata, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef vWebs() As _sWebWithTime, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef vLists() As _sListWithTime, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef vFPUrls() As _sFPUrl, ByRef strRoles As String, ByRef vRolesUsers() As String, ByRef vRolesGroups() As String) As UInteger
            Dim results() As Object = Me.Invoke("GetWeb", New Object(-1) {})
            sWebMetadata = CType(results(1),_sWebMetadata)
            vWebs = CType(results(2),_sWebWithTime())
            vLists = CType(results(3),_sListWithTime())
            vFPUrls = CType(results(4),_sFPUrl())
            strRoles = CType(results(5),String)
            vRolesUsers = CType(results(6),String())
            vRolesGroups = CType(results(7),String())
            Return CType(results(0),UInteger)
        End Function
        
        ''' <summary>
        ''' Delegates with Nothing as userState, like the other single-form overloads.
        ''' </summary>
        Public Overloads Sub GetWebAsync()
            Me.GetWebAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetWebAsync(ByVal userState As Object)
            If (Me.GetWebOperationCompleted Is Nothing) Then
                Me.GetWebOperationCompleted = AddressOf Me.OnGetWebOperationCompleted
            End If
            Me.InvokeAsync("GetWeb", New Object(-1) {}, Me.GetWebOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetWebCompleted only when a handler is attached. The event args receive the whole
        ''' Results array, so the seven outputs stay in slots 1 to 7 there as well.
        ''' </summary>
        Private Sub OnGetWebOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetWebCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetWebCompleted(Me, New GetWebCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the list name and receives list metadata in slot 1 and a property array in slot 2.
        ''' A Nothing in slot 2 leaves vProperties as Nothing, so callers should check it before
        ''' looping.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetList", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetList(ByVal strListName As String, ByRef sListMetadata As _sListMetadata, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef vProperties() As _sProperty) As UInteger
            Dim results() As Object = Me.Invoke("GetList", New Object() {strListName})
            sListMetadata = CType(results(1),_sListMetadata)
            vProperties = CType(results(2),_sProperty())
            Return CType(results(0),UInteger)
        End Function
        
        Public Overloads Sub GetListAsync(ByVal strListName As String)
            Me.GetListAsync(strListName, Nothing)
        End Sub
        
        Public Overloads Sub GetListAsync(ByVal strListName As String, ByVal userState As Object)
            If (Me.GetListOperationCompleted Is Nothing) Then
                Me.GetListOperationCompleted = AddressOf Me.OnGetListOperationCompleted
            End If
            Me.InvokeAsync("GetList", New Object() {strListName}, Me.GetListOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListCompleted(Me, New GetListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a plain string with no ByRef outputs. The four inputs go in declared order, and
        ''' uRowLimit travels as an unsigned integer, so a negative limit cannot be expressed.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetListItems", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetListItems(ByVal strListName As String, ByVal strQuery As String, ByVal strViewFields As String, ByVal uRowLimit As UInteger) As String
            Dim results() As Object = Me.Invoke("GetListItems", New Object() {strListName, strQuery, strViewFields, uRowLimit})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Leaves userState as Nothing; use the longer overload to tag concurrent requests.
        ''' </summary>
        Public Overloads Sub GetListItemsAsync(ByVal strListName As String, ByVal strQuery As String, ByVal strViewFields As String, ByVal uRowLimit As UInteger)
            Me.GetListItemsAsync(strListName, strQuery, strViewFields, uRowLimit, Nothing)
        End Sub
        
        Public Overloads Sub GetListItemsAsync(ByVal strListName As String, ByVal strQuery As String, ByVal strViewFields As String, ByVal uRowLimit As UInteger, ByVal userState As Object)
            If (Me.GetListItemsOperationCompleted Is Nothing) Then
                Me.GetListItemsOperationCompleted = AddressOf Me.OnGetListItemsOperationCompleted
            End If
            Me.InvokeAsync("GetListItems", New Object() {strListName, strQuery, strViewFields, uRowLimit}, Me.GetListItemsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The string result reaches handlers only through the Results array in the event args, at
        ''' slot 0.
        ''' </summary>
        Private Sub OnGetListItemsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetListItemsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListItemsCompleted(Me, New GetListItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the folder URL. Slot 1 fills vUrls with the same item type GetWeb uses, and slot 0
        ''' is the return value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/EnumerateFolder", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnumerateFolder(ByVal strFolderUrl As String, <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef vUrls() As _sFPUrl) As UInteger
            Dim results() As Object = Me.Invoke("EnumerateFolder", New Object() {strFolderUrl})
            vUrls = CType(results(1),_sFPUrl())
            Return CType(results(0),UInteger)
        End Function
        
        ''' <summary>
        ''' Leaves userState as Nothing.
        ''' </summary>
        Public Overloads Sub EnumerateFolderAsync(ByVal strFolderUrl As String)
            Me.EnumerateFolderAsync(strFolderUrl, Nothing)
        End Sub
        
        Public Overloads Sub EnumerateFolderAsync(ByVal strFolderUrl As String, ByVal userState As Object)
            If (Me.EnumerateFolderOperationCompleted Is Nothing) Then
                Me.EnumerateFolderOperationCompleted = AddressOf Me.OnEnumerateFolderOperationCompleted
            End If
            Me.InvokeAsync("EnumerateFolder", New Object() {strFolderUrl}, Me.EnumerateFolderOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' No event is raised, and any error is lost, when EnumerateFolderCompleted has no handler.
        ''' </summary>
        Private Sub OnEnumerateFolderOperationCompleted(ByVal arg As Object)
            If (Not (Me.EnumerateFolderCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnumerateFolderCompleted(Me, New EnumerateFolderCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends both the list name and the item id as strings; the attachments come back as a
        ''' string array in slot 1.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetAttachments", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAttachments(ByVal strListName As String, ByVal strItemId As String, ByRef vAttachments() As String) As UInteger
            Dim results() As Object = Me.Invoke("GetAttachments", New Object() {strListName, strItemId})
            vAttachments = CType(results(1),String())
            Return CType(results(0),UInteger)
        End Function
        
        ''' <summary>
        ''' Leaves userState as Nothing.
        ''' </summary>
        Public Overloads Sub GetAttachmentsAsync(ByVal strListName As String, ByVal strItemId As String)
            Me.GetAttachmentsAsync(strListName, strItemId, Nothing)
        End Sub
        
        Public Overloads Sub GetAttachmentsAsync(ByVal strListName As String, ByVal strItemId As String, ByVal userState As Object)
            If (Me.GetAttachmentsOperationCompleted Is Nothing) Then
                Me.GetAttachmentsOperationCompleted = AddressOf Me.OnGetAttachmentsOperationCompleted
            End If
            Me.InvokeAsync("GetAttachments", New Object() {strListName, strItemId}, Me.GetAttachmentsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards Results, Error, Cancelled and userState into the typed event args.
        ''' </summary>
        Private Sub OnGetAttachmentsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAttachmentsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAttachmentsCompleted(Me, New GetAttachmentsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike most operations here, slot 0 holds a Boolean rather than a UInteger. None of the
        ''' four identifier outputs is sent; they come from slots 1 to 4 in declared order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetURLSegments", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetURLSegments(ByVal strURL As String, ByRef strWebID As String, ByRef strBucketID As String, ByRef strListID As String, ByRef strItemID As String) As Boolean
            Dim results() As Object = Me.Invoke("GetURLSegments", New Object() {strURL})
            strWebID = CType(results(1),String)
            strBucketID = CType(results(2),String)
            strListID = CType(results(3),String)
            strItemID = CType(results(4),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Leaves userState as Nothing.
        ''' </summary>
        Public Overloads Sub GetURLSegmentsAsync(ByVal strURL As String)
            Me.GetURLSegmentsAsync(strURL, Nothing)
        End Sub
        
        Public Overloads Sub GetURLSegmentsAsync(ByVal strURL As String, ByVal userState As Object)
            If (Me.GetURLSegmentsOperationCompleted Is Nothing) Then
                Me.GetURLSegmentsOperationCompleted = AddressOf Me.OnGetURLSegmentsOperationCompleted
            End If
            Me.InvokeAsync("GetURLSegments", New Object() {strURL}, Me.GetURLSegmentsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetURLSegmentsCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetURLSegmentsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetURLSegmentsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetURLSegmentsCompleted(Me, New GetURLSegmentsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends no inputs; the list array comes back in slot 1.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetListCollection", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetListCollection(<System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ByRef vLists() As _sList) As UInteger
            Dim results() As Object = Me.Invoke("GetListCollection", New Object(-1) {})
            vLists = CType(results(1),_sList())
            Return CType(results(0),UInteger)
        End Function
        
        ''' <summary>
        ''' Delegates with Nothing as userState.
        ''' </summary>
        Public Overloads Sub GetListCollectionAsync()
            Me.GetListCollectionAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetListCollectionAsync(ByVal userState As Object)
            If (Me.GetListCollectionOperationCompleted Is Nothing) Then
                Me.GetListCollectionOperationCompleted = AddressOf Me.OnGetListCollectionOperationCompleted
            End If
            Me.InvokeAsync("GetListCollection", New Object(-1) {}, Me.GetListCollectionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the completion in the list collection's event args when a handler is attached.
        ''' </summary>
        Private Sub OnGetListCollectionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetListCollectionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetListCollectionCompleted(Me, New GetListCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' lastItemIdOnPage is both sent, as the last request element, and replaced by slot 1 of
        ''' the response. Because the same variable serves as input and output, passing it unchanged
        ''' into the next call sends the returned value back to the service. The result string comes
        ''' from slot 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetContent", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetContent(ByVal objectType As ObjectType, ByVal objectId As String, ByVal folderUrl As String, ByVal itemId As String, ByVal retrieveChildItems As Boolean, ByVal securityOnly As Boolean, ByRef lastItemIdOnPage As String) As String
            Dim results() As Object = Me.Invoke("GetContent", New Object() {objectType, objectId, folderUrl, itemId, retrieveChildItems, securityOnly, lastItemIdOnPage})
            lastItemIdOnPage = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The async overloads take lastItemIdOnPage ByVal. The updated value is therefore never
        ''' written back to the caller's variable and appears only in the Results given to the
        ''' completion event.
        ''' </summary>
        Public Overloads Sub GetContentAsync(ByVal objectType As ObjectType, ByVal objectId As String, ByVal folderUrl As String, ByVal itemId As String, ByVal retrieveChildItems As Boolean, ByVal securityOnly As Boolean, ByVal lastItemIdOnPage As String)
            Me.GetContentAsync(objectType, objectId, folderUrl, itemId, retrieveChildItems, securityOnly, lastItemIdOnPage, Nothing)
        End Sub
        
        Public Overloads Sub GetContentAsync(ByVal objectType As ObjectType, ByVal objectId As String, ByVal folderUrl As String, ByVal itemId As String, ByVal retrieveChildItems As Boolean, ByVal securityOnly As Boolean, ByVal lastItemIdOnPage As String, ByVal userState As Object)
            If (Me.GetContentOperationCompleted Is Nothing) Then
                Me.GetContentOperationCompleted = AddressOf Me.OnGetContentOperationCompleted
            End If
            Me.InvokeAsync("GetContent", New Object() {objectType, objectId, folderUrl, itemId, retrieveChildItems, securityOnly, lastItemIdOnPage}, Me.GetContentOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetContentCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetContentOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetContentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetContentCompleted(Me, New GetContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The parameter named Url hides the class's Url property inside this method, so Url here
        ''' is the address being resolved, not the proxy's endpoint. siteUrl and siteId are never
        ''' sent and come back in slots 1 and 2.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetSiteUrl", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSiteUrl(ByVal Url As String, ByRef siteUrl As String, ByRef siteId As String) As UInteger
            Dim results() As Object = Me.Invoke("GetSiteUrl", New Object() {Url})
            siteUrl = CType(results(1),String)
            siteId = CType(results(2),String)
            Return CType(results(0),UInteger)
        End Function
        
        ''' <summary>
        ''' Here too Url is the argument, not the endpoint property.
        ''' </summary>
        Public Overloads Sub GetSiteUrlAsync(ByVal Url As String)
            Me.GetSiteUrlAsync(Url, Nothing)
        End Sub
        
        Public Overloads Sub GetSiteUrlAsync(ByVal Url As String, ByVal userState As Object)
            If (Me.GetSiteUrlOperationCompleted Is Nothing) Then
                Me.GetSiteUrlOperationCompleted = AddressOf Me.OnGetSiteUrlOperationCompleted
            End If
            Me.InvokeAsync("GetSiteUrl", New Object() {Url}, Me.GetSiteUrlOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetSiteUrlCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnGetSiteUrlOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetSiteUrlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetSiteUrlCompleted(Me, New GetSiteUrlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' LastChangeId and CurrentChangeId are both sent and then replaced by slots 1 and 2.
        ''' Timeout is sent as the fifth request element. moreChanges is never sent and is filled
        ''' only from slot 3. Because the id variables are used for both input and output, a loop
        ''' can pass them straight into the next call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://schemas.microsoft.com/sharepoint/soap/GetChanges", RequestNamespace:="http://schemas.microsoft.com/sharepoint/soap/", ResponseNamespace:="http://schemas.microsoft.com/sharepoint/soap/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetChanges(ByVal objectType As ObjectType, ByVal contentDatabaseId As String, ByRef LastChangeId As String, ByRef CurrentChangeId As String, ByVal Timeout As Integer, ByRef moreChanges As Boolean) As String
            Dim results() As Object = Me.Invoke("GetChanges", New Object() {objectType, contentDatabaseId, LastChangeId, CurrentChangeId, Timeout})
            LastChangeId = CType(results(1),String)
            CurrentChangeId = CType(results(2),String)
            moreChanges = CType(results(3),Boolean)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The async overloads take both change ids ByVal and have no moreChanges parameter. All
        ''' outputs are reachable only through the completion event's Results.
        ''' </summary>
        Public Overloads Sub GetChangesAsync(ByVal objectType As ObjectType, ByVal contentDatabaseId As String, ByVal LastChangeId As String, ByVal CurrentChangeId As String, ByVal Timeout As Integer)
            Me.GetChangesAsync(objectType, contentDatabaseId, LastChangeId, CurrentChangeId, Timeout, Nothing)
        End Sub
        
        Public Overloads Sub GetChangesAsync(ByVal objectType As ObjectType, ByVal contentDatabaseId As String, ByVal LastChangeId As String, ByVal CurrentChangeId As String, ByVal Timeout As Integer, ByVal userState As Object)
            If (Me.GetChangesOperationCompleted Is Nothing) Then
                Me.GetChangesOperationCompleted = AddressOf Me.OnGetChangesOperationCompleted
            End If
            Me.InvokeAsync("GetChanges", New Object() {objectType, contentDatabaseId, LastChangeId, CurrentChangeId, Timeout}, Me.GetChangesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetChangesCompleted only when a handler is attached; otherwise the results are
        ''' discarded.
        ''' </summary>
        Private Sub OnGetChangesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetChangesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetChangesCompleted(Me, New GetChangesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class. userState must be the same object passed to an Async
        ''' overload for that call to be matched.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address is a local development host. Nothing or an empty string gives
        ''' False. A relative or malformed address makes the Uri constructor throw
        ''' UriFormatException, which propagates out of the constructor or the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
