' Stand-in for AZROLESLib (Authorization Manager): an authorization store kept in a local XML policy file
' (msxml://<path>, root AzAdminManager with one AzApplication element per application, whose AzRole
' elements are its roles).
Imports System.Collections
Imports System.Xml

Namespace AZROLESLib

    Public Interface IAzApplication
        ReadOnly Property Name As String
        ReadOnly Property Roles As IAzRoles
    End Interface

    Public Interface IAzRole
        ReadOnly Property Name As String
    End Interface

    Public Interface IAzRoles
        Inherits IEnumerable
        ReadOnly Property Count As Integer
    End Interface

    Public Class AzRoleClass
        Implements IAzRole
        Public Sub New(ByVal name As String)
            _name = name
        End Sub
        Private ReadOnly _name As String
        Public ReadOnly Property Name As String Implements IAzRole.Name
            Get
                Return _name
            End Get
        End Property
    End Class

    Public Class AzRolesClass
        Inherits List(Of IAzRole)
        Implements IAzRoles
        Private ReadOnly Property CountOfRoles As Integer Implements IAzRoles.Count
            Get
                Return Count
            End Get
        End Property
    End Class

    Public Interface IAzApplications
        Inherits IEnumerable
        ReadOnly Property Count As Integer
    End Interface

    Public Interface IAzAuthorizationStore
        Sub Initialize(ByVal lFlags As Integer, ByVal bstrPolicyURL As String, Optional ByVal varReserved As Object = Nothing)
        ReadOnly Property Applications As IAzApplications
    End Interface

    Public Class AzApplicationClass
        Implements IAzApplication
        Public Sub New(ByVal name As String)
            _name = name
        End Sub
        Private ReadOnly _name As String
        Public ReadOnly Property Name As String Implements IAzApplication.Name
            Get
                Return _name
            End Get
        End Property
        Private ReadOnly _roles As New AzRolesClass()
        Public ReadOnly Property Roles As IAzRoles Implements IAzApplication.Roles
            Get
                Return _roles
            End Get
        End Property
    End Class

    Public Class AzApplicationsClass
        Inherits List(Of IAzApplication)
        Implements IAzApplications
        Private ReadOnly Property CountOfApplications As Integer Implements IAzApplications.Count
            Get
                Return Count
            End Get
        End Property
    End Class

    Public Class AzAuthorizationStoreClass
        Implements IAzAuthorizationStore

        Private Const XmlStorePrefix As String = "msxml://"
        Private ReadOnly _applications As New AzApplicationsClass()

        ''' <summary>Opens the XML policy store at bstrPolicyURL; other store kinds (SQL, LDAP) are not kept here.</summary>
        Public Sub Initialize(ByVal lFlags As Integer, ByVal bstrPolicyURL As String, Optional ByVal varReserved As Object = Nothing) Implements IAzAuthorizationStore.Initialize
            If Not bstrPolicyURL.StartsWith(XmlStorePrefix, StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("Only XML policy stores (" & XmlStorePrefix & ") can be opened: " & bstrPolicyURL)
            End If
            Dim doc As New XmlDocument()
            doc.Load(bstrPolicyURL.Substring(XmlStorePrefix.Length))
            _applications.Clear()
            For Each app As XmlElement In doc.SelectNodes("/AzAdminManager/AzApplication")
                Dim application As New AzApplicationClass(app.GetAttribute("Name"))
                For Each role As XmlElement In app.SelectNodes("AzRole")
                    CType(application.Roles, AzRolesClass).Add(New AzRoleClass(role.GetAttribute("Name")))
                Next
                _applications.Add(application)
            Next
        End Sub

        Public ReadOnly Property Applications As IAzApplications Implements IAzAuthorizationStore.Applications
            Get
                Return _applications
            End Get
        End Property
    End Class

End Namespace
