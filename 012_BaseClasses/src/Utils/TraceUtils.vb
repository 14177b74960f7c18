' Writes ASP.NET request trace messages for data access calls, transaction cache hits and misses,
' and database command execution, each only when its own flag is on. Each Trace_ method first
' calls its matching Is...Enabled function. That function returns False outside a request or when
' request tracing is off. Otherwise it reads an application setting into a module field once and
' parses it as a Boolean, falling back to False when the value is empty or unparsable. Enabled
' messages go through WriteTrace to the current request's trace log.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Data.Common

Imports BaseClasses.Configuration

Namespace Utils
Public Module TraceUtils


    ' Keep these private for safety and consistency of the class.  
    Private msTraceDataAccessMethods As String
    ''' <summary>
    ''' Each field stays Nothing until the first check reads its setting, then keeps the raw text
    ''' for later calls; if the setting comes back Nothing it is read again on the next call.
    ''' </summary>
    Private msTraceDbCommand As String
    Private msTraceTransactionCache As String
    Private msLogDbCommand As String

#Region " General Trace Utils "

    Public Function IsTraceEnabled() As Boolean
        ' HttpContext.Current is Nothing outside a request, for example on a worker thread, so
        ' this returns False there instead of throwing.
        If IsNothing(HttpContext.Current) OrElse Not HttpContext.Current.Trace.IsEnabled Then
            Return False
        End If

        Return True
    End Function

    Public Function IsTraceDataAccessMethodsEnabled() As Boolean

        ' Check that tracing has not completely been disabled.
        If Not IsTraceEnabled() Then Return False

        ' Check whether the tracing option is on.
        If IsNothing(msTraceDataAccessMethods) Then
            msTraceDataAccessMethods = _
                ApplicationSettings.Current.GetAppSetting(ApplicationSettings.ConfigurationKey.TraceDataAccessMethods)
        End If

        Dim bRet As Boolean = False

        ' Verify that the setting does not hold garbage.
        If Len(msTraceDataAccessMethods) > 0 Then
            Try
                ' Boolean.Parse accepts only True or False, case-insensitive and with surrounding
                ' whitespace, so a value such as 1 or yes throws and leaves the result False.
                bRet = Boolean.Parse(msTraceDataAccessMethods)
            Catch ex As Exception
                ' Ignore an invalid setting and use the default.
            End Try
        End If

        Return bRet

    End Function

    Public Function IsTraceDbCommandEnabled() As Boolean
        If Not IsTraceEnabled() Then Return False

        If IsNothing(msTraceDbCommand) Then
            msTraceDbCommand = _
                ApplicationSettings.Current.GetAppSetting(ApplicationSettings.ConfigurationKey.TraceDatabaseCommands)
        End If

        Dim bRet As Boolean = False

        ' Verify that the setting does not hold garbage.
        If Len(msTraceDbCommand) > 0 Then
            Try
                bRet = Boolean.Parse(msTraceDbCommand)
            Catch ex As Exception
                ' Ignore an invalid setting and use the default.
            End Try
        End If

        Return bRet
    End Function

    Public Function IsTraceTransactionCacheEnabled() As Boolean

        If Not IsTraceEnabled() Then Return False

        If IsNothing(msTraceTransactionCache) Then
            msTraceTransactionCache = _
                ApplicationSettings.Current.GetAppSetting(ApplicationSettings.ConfigurationKey.TraceTransactionCache)
        End If

        Dim bRet As Boolean = False

        ' Verify that the setting does not hold garbage.
        If Len(msTraceTransactionCache) > 0 Then
            Try
                bRet = Boolean.Parse(msTraceTransactionCache)
            Catch ex As Exception
                ' Ignore an invalid setting and use the default.
            End Try
        End If

        Return bRet

    End Function


    ''' <summary>
    ''' Unlike the three trace checks, this one does not call IsTraceEnabled, so it can return True
    ''' when no request is in progress or request tracing is off.
    ''' </summary>
    Public Function IsLogDbCommandEnabled() As Boolean
        If IsNothing(msLogDbCommand) Then
            msLogDbCommand = _
                ApplicationSettings.Current.GetAppSetting(ApplicationSettings.ConfigurationKey.LogDatabaseCommands)
        End If

        Dim bRet As Boolean = False

        ' Verify that the setting does not hold garbage.
        If Len(msLogDbCommand) > 0 Then
            Try
                bRet = Boolean.Parse(msLogDbCommand)
            Catch ex As Exception
                ' Ignore an invalid setting and use the default.
            End Try
        End If

        Return bRet
    End Function


    ''' <summary>
    ''' HttpContext.Current must not be Nothing here; the Trace_ methods in this module call
    ''' WriteTrace only after a check that has already ensured that.
    ''' </summary>
    Public Sub WriteTrace(ByVal category As String, ByVal message As String)
        HttpContext.Current.Trace.Write(category, message)

    End Sub

    Public Sub WriteTrace(ByVal category As String, ByVal message As String, ByVal errorInfo As Exception)
        HttpContext.Current.Trace.Write(category, message, errorInfo)

    End Sub

#End Region

#Region " Trace Data Access Methods "

    Public Sub Trace_DataAccess(ByVal bBegin As Boolean, ByVal methodSignature As String)
        If Not IsTraceDataAccessMethodsEnabled() Then Return

        ' Set up the trace message.
        Const category As String = "Data Access"

        ' For example, a call with True and "GetRecord()" writes "Begin GetRecord()" under the
        ' Data Access category.
        If bBegin Then
            WriteTrace(category, "Begin " & methodSignature)
        Else
            WriteTrace(category, "End " & methodSignature)
        End If
    End Sub
#End Region


#Region " Trace Transaction Cache Access "
    Public Sub Trace_TransactionCacheAccess(ByVal bCacheHit As Boolean, ByVal methodSignature As String)
        If Not IsTraceTransactionCacheEnabled() Then Return

        ' The hit or miss goes into the category text, so cache hits and misses can be told apart
        ' by category in the trace output.
        If bCacheHit Then
            WriteTrace("TxCache Hit", "From " & methodSignature)
        Else
            WriteTrace("TxCache Miss", "From " & methodSignature)
        End If
    End Sub
#End Region

#Region " Trace Database Command Execution "

    Public Sub Trace_DbCommandExecution _
        (ByVal bSuccessful As Boolean, ByVal duration As TimeSpan, ByVal details As String, ByVal methodSignature As String)

        If Not IsTraceDbCommandEnabled() Then Return

        Dim msg As String = details
        ' The outcome is carried by the category text, so a failed command shows under "IDbCommand
        ' error." with details as the message.
        If bSuccessful Then
            WriteTrace("IDbCommand executed.", msg)
        Else
            WriteTrace("IDbCommand error.", msg)
        End If

    End Sub

#End Region

End Module
End Namespace
