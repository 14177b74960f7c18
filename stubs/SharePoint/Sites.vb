' Stand-in for Microsoft.SharePoint sites (SPWeb, SPSite, SPSiteCollection) and SPSecurity.
Imports System.Collections.ObjectModel
Imports Microsoft.SharePoint.Administration

Namespace Microsoft.SharePoint

    ''' <summary>A site collection at a URL, registered in its web application's Sites.</summary>
    Public Class SPSite
        Public Sub New(ByVal url As String, ByVal webApplication As SPWebApplication)
            Me.Url = url
            Me.WebApplication = webApplication
            webApplication.Sites.Add(Me)
        End Sub
        Public ReadOnly Property Url As String
        Public ReadOnly Property WebApplication As SPWebApplication
    End Class

    Public Class SPWeb
        Public Sub New(ByVal site As SPSite)
            Me.Site = site
        End Sub
        Public ReadOnly Property Site As SPSite
    End Class

    Public Class SPSiteCollection
        Inherits Collection(Of SPSite)
        Public Sub New(ByVal webApplication As SPWebApplication)
            Me.WebApplication = webApplication
        End Sub
        Public ReadOnly Property WebApplication As SPWebApplication
    End Class

    Public NotInheritable Class SPSecurity
        Public Delegate Sub CodeToRunElevated()

        ''' <summary>There is no other account to run as here: the code runs under the current one.</summary>
        Public Shared Sub RunWithElevatedPrivileges(ByVal secureCode As CodeToRunElevated)
            secureCode()
        End Sub
    End Class

End Namespace
