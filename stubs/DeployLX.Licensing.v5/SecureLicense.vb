' Stand-in for DeployLX.Licensing.v5.SecureLicense and LicenseFile. SecureLicenseManager never grants a
' licence, so no SecureLicense is ever made: the type only carries the members the callers read.
Imports System.Collections.Specialized
Imports System.IO

Namespace DeployLX.Licensing.v5

    Public MustInherit Class SecureLicense
        Inherits System.ComponentModel.License

        Public MustOverride ReadOnly Property Type As String
        Public MustOverride ReadOnly Property SerialNumber As String
        Public MustOverride ReadOnly Property MetaValues As NameValueCollection
        Public MustOverride ReadOnly Property LicenseFile As LicenseFile
        Public MustOverride Sub ClearSerialNumbersAndActivationData(ByVal removeFromAll As Boolean)
        Public MustOverride Sub Flush()
    End Class

    ''' <summary>A licence file read from disk; Location is the path it was read from.</summary>
    Public Class LicenseFile
        Implements IDisposable

        Private _content As Byte()

        Public Sub New(ByVal path As String)
            _content = File.ReadAllBytes(path)
            Location = path
        End Sub

        Public ReadOnly Property Location As String

        Public Sub Dispose() Implements IDisposable.Dispose
            _content = Nothing
        End Sub
    End Class

End Namespace
