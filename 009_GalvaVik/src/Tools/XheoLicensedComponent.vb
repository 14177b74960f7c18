Option Strict Off

Imports System.ComponentModel
Imports Microsoft.Licensing
Imports DeployLX.Licensing.v5

Namespace Tools
''' <summary>
''' This attribute is what makes SecureLicenseManager validate licenses for this type.
''' </summary>
<System.ComponentModel.LicenseProvider(GetType(DeployLX.Licensing.v5.SecureLicenseManager))> _
Friend Class XheoLicensedComponent
    Inherits System.ComponentModel.Component

    Private Shared _instance As XheoLicensedComponent
    Private Shared syncKey As New Object
    Private Shared _serialNumber As String = ""
    Private Shared _license As SecureLicense = Nothing

    Private Sub New()
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Friend Shared Sub XheoGetLicense()

        Dim args() As Object = {}

        SLMRuntime.ExecuteMethod(Nothing, "CF36318CE3864260A402FD708215E4A3", "", args, Nothing, Nothing)

    End Sub
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Friend Shared Function XheoGetLicense(ByVal licpath As String) As SecureLicense

        Dim args(0) As Object
        args(0) = licpath

        Return CType(SLMRuntime.ExecuteMethod(Nothing, "5D11BF05DFE54403826B24138408852E", "", args, Nothing, Nothing), SecureLicense)

    End Function
    ''' <summary>
    ''' Sets the _license variable with validated license information
    ''' </summary>
    ''' <param name="serialNumber">The serial number 
    ''' (typically in the form of xxxxx-xxxxxxxxxxxxx)</param>
    ''' <remarks></remarks>
    Friend Shared Sub XheoSetLicense(ByVal serialNumber As String)

        If Not IsNothing(_license) Then
            'note: removing validated license.  
            'validation is not thread safe and locks cause too many deadlocks
            'we will simply "revalidate" the license each time we come in here
            ClearAll()
        End If

        Try
                
            Dim vri As New LicenseValidationRequestInfo
            Dim serial As String = serialNumber
            'new serial number in form of xxxxx-xxxxxxxxxxx
            'deactivate the "-" sign
            If serial.Length > 5 Then serial = serial.Substring(0, 5) + serial.Substring(6)

            vri.DontShowForms = True
            vri.SerialNumbers = New String() {serial}

            vri.SaveExternalSerials = True
            _instance = Nothing
            ' A serial that fails validation surfaces as an exception, which is rethrown to the
            ' caller.
            _license = SecureLicenseManager.Validate(_instance, GetType(XheoLicensedComponent), vri)
            
        Catch ex As Exception
            'throw the exception again so we can get information if something fails
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' This function tries the serial number passed in and if it works then the serial is stored
    ''' in _license, otherwise, an exception is thrown, which needs to be handled on the client side
    ''' </summary>
    ''' <param name="serialNumber">The serial number with no "-"  (123450000000000)
    ''' THe serial number passed in is the number to SET
    ''' The serial number from _license.serialNumer is the number coming 
    ''' in without any seperators, -12345-000000000000
    ''' </param>
    ''' <remarks></remarks>
    Friend Shared Sub TrySerialNumber(ByVal serialNumber As String)

        Dim ex As Exception = Nothing

        SyncLock (syncKey)
            'create a temp serial number to hold the old serial number from _license
            Dim tmpSerialNumber As String = ""
            If Not IsNothing(_license) Then
                tmpSerialNumber = _license.SerialNumber
                ' The stored serial has no dash, so one is reinserted after the fifth character
                ' for XheoSetLicense to strip again. This needs at least 5 characters.
                tmpSerialNumber = tmpSerialNumber.Substring(0, 5) + "-" + tmpSerialNumber.Substring(5)
                ClearAll()
            End If

            'get the new serial number and try it out
            'try it out on a license key and if fails, try the old one, then give up
            Try
                XheoSetLicense(serialNumber)
                _serialNumber = serialNumber
            Catch ex2 As Exception
                _serialNumber = ""
                ex = ex2
            End Try

            ' Whatever the outcome, the trial license is discarded. The previous license is
            ' restored, or none if there was none. Only _serialNumber records what was accepted.
            ClearAll()

            If tmpSerialNumber <> "" Then
                ' This restore is outside the Try. If it fails, its exception replaces any failure
                ' from the trial serial.
                XheoSetLicense(tmpSerialNumber)
            End If

        End SyncLock

        ' Rethrown after the lock is released so callers do not handle the failure while holding
        ' syncKey.
        If Not IsNothing(ex) Then
            Throw ex
        End If

    End Sub
    ''' <summary>
    ''' Returns "" on success and a message otherwise. Only the serial accepted by the last
    ''' TrySerialNumber, compared exactly, can be committed.
    ''' </summary>
    Friend Shared Function CommitSerialNumber(ByVal serialNumber As String) As String
        Dim InvalidSerialText As String = ""

        If serialNumber = "" Then
            InvalidSerialText = "Unable to commit an empty serial number."
            Return InvalidSerialText
        End If

        If serialNumber <> _serialNumber Then
            InvalidSerialText = "Unable to commit serial number, " & serialNumber
            InvalidSerialText &= " because it does not match the one expected, " & _serialNumber & "."
            Return InvalidSerialText
        End If

        Try
            ClearAll()
            XheoSetLicense(serialNumber)
            'fall through and return empty string as Text to update
        Catch ex As Exception
            ClearAll()
            InvalidSerialText = "The serial number " & serialNumber & " failed to commit." & vbCrLf
            InvalidSerialText &= ex.Message
            Return InvalidSerialText
        End Try

        Return InvalidSerialText

    End Function

    Friend Shared ReadOnly Property License() As SecureLicense
        Get
            Return _license
        End Get
    End Property

    Friend Shared Sub ClearAll()

        ' Safe to call repeatedly. Nothing happens when no license is held.
        If IsNothing(_license) Then Exit Sub

        ' We want to get rid of serials, etc., otherwise the helper will attempt
        ' to remembers us again...

        _license.ClearSerialNumbersAndActivationData(True)
        _license.Dispose()
        _license = Nothing
        _instance = Nothing

    End Sub

    Friend Shared Sub FlushLicense()
        If IsNothing(_license) = False Then
            _license.Flush()
        End If
    End Sub

    ''' <summary>
    ''' _license is Shared, so disposing any instance releases the license for every caller. Unlike
    ''' ClearAll, this keeps the stored serial and activation data.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If _license IsNot Nothing Then
                _license.Dispose()
                _license = Nothing
            End If
        End If

    End Sub
End Class
End Namespace
