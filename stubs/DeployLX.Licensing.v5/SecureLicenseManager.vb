' Stand-in for DeployLX.Licensing.v5.SecureLicenseManager and LicenseValidationRequestInfo. There is no
' licence server or key here: validation always fails with a LicenseException; no serial number, setting
' or class passes it.
Imports System.ComponentModel

Namespace DeployLX.Licensing.v5

    Public Class LicenseValidationRequestInfo
        Public Property DontShowForms As Boolean
        Public Property SerialNumbers As String()
        Public Property SaveExternalSerials As Boolean
    End Class

    Public Class SecureLicenseManager
        Inherits LicenseProvider

        Private Shared Function Refusal(ByVal type As Type, ByVal instance As Object) As LicenseException
            Return New LicenseException(type, instance, "No valid license was found for " & type.FullName & ".")
        End Function

        Public Shared Function Validate(ByVal instance As Object, ByVal type As Type, ByVal info As LicenseValidationRequestInfo) As SecureLicense
            Throw Refusal(type, instance)
        End Function

        Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License
            If allowExceptions Then Throw Refusal(type, instance)
            Return Nothing
        End Function
    End Class

End Namespace
