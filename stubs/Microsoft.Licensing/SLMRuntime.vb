' Stand-in for Microsoft.Licensing.SLMRuntime, the licence runtime that runs the designer's protected
' methods once a licence server has granted them. There is no licence server here: every call is refused
' with a LicenseException, and no key, setting or class makes it pass.
Imports System.ComponentModel

Namespace Microsoft.Licensing

    Public NotInheritable Class SLMRuntime

        Private Sub New()
        End Sub

        Public Shared Function ExecuteMethod(ByVal instance As Object, ByVal methodId As String, ByVal signature As String,
                                             ByVal args() As Object, ByVal typeArgs As Object, ByVal methodArgs As Object) As Object
            Dim licensedType As Type = If(instance Is Nothing, GetType(SLMRuntime), instance.GetType())
            Throw New LicenseException(licensedType, instance,
                "This copy of the designer is not licensed: no licence server granted method " & methodId & ".")
        End Function

    End Class

End Namespace
