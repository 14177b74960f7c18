' Declares the SOAP data types, the object-kind enum, the Completed delegates and the event
' argument classes used by the asynchronous calls of the site data proxy. When a call ends, its
' Completed event hands the handler the matching CompletedEventArgs class. That class's
' constructor only forwards the raw results array, the error, the cancel flag and the user state
' to ResultCompletedEventArgs. Reading Result then throws if the call failed or was cancelled;
' otherwise it casts the first entry of results to the type the class names. Each data class and
' the enum carry the service's XmlType namespace, so XmlSerializer writes and reads them under
' that namespace.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace Global.SiteData

    ' Data types of the site data service, as the SiteData proxy sends and receives them. The
    ' designer reads none of their fields (SPWebServicesGroup uses the string outputs of GetSite
    ' and GetSiteUrl only), so they carry none; the serializer skips the elements they do not hold.

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sSiteMetadata
    End Class

    ''' <summary>
    ''' Every type here uses the same XmlType namespace. No TypeName is given, so the serializer
    ''' uses the class name as the XML type name, and renaming the class changes what is matched.
    ''' </summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sWebMetadata
    End Class

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sWebWithTime
    End Class

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sListWithTime
    End Class

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sFPUrl
    End Class

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sListMetadata
    End Class

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sProperty
    End Class

    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Class _sList
    End Class

    ''' <summary>
    ''' The kind of object GetContent and GetChanges work on; sent by name.
    ''' </summary>
    <XmlType([Namespace]:="http://schemas.microsoft.com/sharepoint/soap/")> _
    Public Enum ObjectType
        ''' <summary>
        ''' XmlSerializer writes an enum member as its name unless XmlEnum says otherwise, so
        ''' ObjectType.ListItem goes as the text ListItem. Renaming a member changes what is sent;
        ''' reordering the members does not.
        ''' </summary>
        VirtualServer
        ContentDatabase
        SiteCollection
        Site
        Folder
        List
        ListItem
        ListItemAttachments
    End Enum

    ''' <summary>
    ''' Each delegate takes the event argument class of the same name as its second argument. A
    ''' handler for one call therefore cannot be attached to the event of another.
    ''' </summary>
    Public Delegate Sub GetSiteAndWebCompletedEventHandler(ByVal sender As Object, ByVal e As GetSiteAndWebCompletedEventArgs)
    Public Delegate Sub GetSiteCompletedEventHandler(ByVal sender As Object, ByVal e As GetSiteCompletedEventArgs)
    Public Delegate Sub GetWebCompletedEventHandler(ByVal sender As Object, ByVal e As GetWebCompletedEventArgs)
    Public Delegate Sub GetListCompletedEventHandler(ByVal sender As Object, ByVal e As GetListCompletedEventArgs)
    Public Delegate Sub GetListItemsCompletedEventHandler(ByVal sender As Object, ByVal e As GetListItemsCompletedEventArgs)
    Public Delegate Sub EnumerateFolderCompletedEventHandler(ByVal sender As Object, ByVal e As EnumerateFolderCompletedEventArgs)
    Public Delegate Sub GetAttachmentsCompletedEventHandler(ByVal sender As Object, ByVal e As GetAttachmentsCompletedEventArgs)
    Public Delegate Sub GetURLSegmentsCompletedEventHandler(ByVal sender As Object, ByVal e As GetURLSegmentsCompletedEventArgs)
    Public Delegate Sub GetListCollectionCompletedEventHandler(ByVal sender As Object, ByVal e As GetListCollectionCompletedEventArgs)
    Public Delegate Sub GetContentCompletedEventHandler(ByVal sender As Object, ByVal e As GetContentCompletedEventArgs)
    Public Delegate Sub GetSiteUrlCompletedEventHandler(ByVal sender As Object, ByVal e As GetSiteUrlCompletedEventArgs)
    Public Delegate Sub GetChangesCompletedEventHandler(ByVal sender As Object, ByVal e As GetChangesCompletedEventArgs)

    ''' <summary>
    ''' The UInteger in the base type is what Result casts results(0) to. For results = {CObj(3UI)},
    ''' Result gives 3.
    ''' </summary>
    Public Class GetSiteAndWebCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of UInteger)
        ''' <summary>
        ''' The constructor is Friend, so only code in this assembly, such as the proxy, creates
        ''' these arguments. Every derived constructor here passes its four values straight to
        ''' ResultCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetSiteCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of UInteger)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetWebCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of UInteger)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetListCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of UInteger)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result here is a String. A Nothing in results(0) comes back as Nothing, not as an empty
    ''' string.
    ''' </summary>
    Public Class GetListItemsCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class EnumerateFolderCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of UInteger)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetAttachmentsCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of UInteger)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result here is a Boolean. Under Option Strict Off, a Nothing in results(0) converts to
    ''' False.
    ''' </summary>
    Public Class GetURLSegmentsCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetListCollectionCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of UInteger)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class GetContentCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Result reads only results(0), the operation's UInteger return value. Further entries of the
    ''' array, such as string outputs, stay in the private field and are not exposed by this class.
    ''' </summary>
    Public Class GetSiteUrlCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of UInteger)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' GetChanges, like GetContent and GetListItems, completes with a String. The other operations
    ''' here complete with UInteger, apart from GetURLSegments, which completes with Boolean.
    ''' </summary>
    Public Class GetChangesCompletedEventArgs
        Inherits Global.GalvaVik.Tools.ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
