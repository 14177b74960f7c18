Imports System.ComponentModel

Namespace Designer.Logging

    ''' <summary>
    ''' Stands in for the client of the designer's tracking web service (AddLogEntryService), a
    ''' server that does not run here: each entry is written to the trace listeners of the
    ''' process instead of being sent, and AddLogEntryServiceCompleted is raised as the web
    ''' service client would after the call.
    ''' </summary>
    Public Class AddLogService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Event AddLogEntryServiceCompleted As AddLogEntryServiceCompletedEventHandler

        Public Sub AddLogEntryService(ByVal message As String, ByVal ipAddress As String, ByVal assemblyVersion As String, _
                ByVal machineName As String, ByVal macAddress As String, ByVal osVersion As String, ByVal cookie As String, _
                ByVal dotNetVersion As String, ByVal cultureName As String, ByVal userName As String, ByVal sequenceNumber As String, _
                ByVal serialNumber As String, ByVal customerNotes As String, ByVal userEmail As String, ByVal parentName As String, _
                ByVal subVersion As String, ByVal machineKey As String, ByVal loginDate As String, ByVal gatherId As String, _
                ByVal logType As Integer)
            Trace.WriteLine(String.Format("{0} [{1}] {2} {3} {4} .NET {5} {6}: {7}", _
                DateTime.Now.ToString("s"), logType, assemblyVersion, subVersion, machineName, dotNetVersion, osVersion, message), "Tracking")
            RaiseEvent AddLogEntryServiceCompleted(Me, New AddLogEntryServiceCompletedEventArgs(Nothing, False, Nothing))
        End Sub

    End Class

    ''' <summary>The outcome of an AddLogEntryService call.</summary>
    Public Class AddLogEntryServiceCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Friend Sub New(ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub

    End Class

End Namespace
