' Holds the URL Moniker (urlmon) INET_E error HRESULTs as named Integer constants and turns a code
' into a short English message. A single shared function does the conversion by matching the value
' against the constants, so callers never create an instance. No state is kept, and the result
' depends only on the code passed in.
Namespace DesignerUI
Class WebBrowserError
    'Constants  
    Friend Const INET_E_INVALID_URL As Integer = &H800C0002
    ''' <summary>
    ''' Each literal sets the high bit, so VB stores it as a negative Integer; for example
    ''' &amp;H800C0003 equals -2146697213, and a caller must pass the code in that signed form for a
    ''' Case to match.
    ''' </summary>
    Friend Const INET_E_NO_SESSION As Integer = &H800C0003
    Friend Const INET_E_CANNOT_CONNECT As Integer = &H800C0004
    Friend Const INET_E_RESOURCE_NOT_FOUND As Integer = &H800C0005
    Friend Const INET_E_OBJECT_NOT_FOUND As Integer = &H800C0006
    Friend Const INET_E_DATA_NOT_AVAILABLE As Integer = &H800C0007
    Friend Const INET_E_DOWNLOAD_FAILURE As Integer = &H800C0008
    Friend Const INET_E_AUTHENTICATION_REQUIRED As Integer = &H800C0009
    Friend Const INET_E_NO_VALID_MEDIA As Integer = &H800C000A
    Friend Const INET_E_CONNECTION_TIMEOUT As Integer = &H800C000B
    Friend Const INET_E_INVALID_REQUEST As Integer = &H800C000C
    Friend Const INET_E_UNKNOWN_PROTOCOL As Integer = &H800C000D
    Friend Const INET_E_SECURITY_PROBLEM As Integer = &H800C000E
    Friend Const INET_E_CANNOT_LOAD_DATA As Integer = &H800C000F
    Friend Const INET_E_CANNOT_INSTANTIATE_OBJECT As Integer = &H800C0010
    ''' <summary>
    ''' No constants exist for &amp;H800C0011 through &amp;H800C0013, so those codes get the default
    ''' message.
    ''' </summary>
    Friend Const INET_E_REDIRECT_FAILED As Integer = &H800C0014
    Friend Const INET_E_REDIRECT_TO_DIR As Integer = &H800C0015
    Friend Const INET_E_CANNOT_LOCK_REQUEST As Integer = &H800C0016
    Friend Const INET_E_USE_EXTEND_BINDING As Integer = &H800C0017
    Friend Const INET_E_TERMINATED_BIND As Integer = &H800C0018
    ''' <summary>
    ''' From here the codes step by &amp;H100 rather than by one: &amp;H800C0100, &amp;H800C0200,
    ''' &amp;H800C0300.
    ''' </summary>
    Friend Const INET_E_CODE_DOWNLOAD_DECLINED As Integer = &H800C0100
    Friend Const INET_E_RESULT_DISPATCHED As Integer = &H800C0200
    Friend Const INET_E_CANNOT_REPLACE_SFP_FILE As Integer = &H800C0300

    'Methods
    Friend Shared Function ErrorCodeToString(ByVal errorCode As Integer) As String
        ' Each Case compares against one constant in turn and returns at the first match; for
        ' example &H800C000B, the timeout code, gives "Connection timed out.".
        Select Case errorCode
            Case INET_E_INVALID_URL
                Return ("URL string is not valid.")
            Case INET_E_NO_SESSION
                Return ("No session found.   ")
            Case INET_E_CANNOT_CONNECT
                Return ("Unable to connect to server.")
            Case INET_E_RESOURCE_NOT_FOUND
                Return ("Requested resource is not found.")
            Case INET_E_OBJECT_NOT_FOUND
                Return ("Requested object is not found.")
            Case INET_E_DATA_NOT_AVAILABLE
                Return ("Requested data is not available.")
            Case INET_E_DOWNLOAD_FAILURE
                Return ("Failure occurred during download.")
            Case INET_E_AUTHENTICATION_REQUIRED
                Return ("Requested navigation requires authentication.")
            Case INET_E_NO_VALID_MEDIA
                Return ("Required media not available or valid.")
            Case INET_E_CONNECTION_TIMEOUT
                Return ("Connection timed out.")
            Case INET_E_INVALID_REQUEST
                Return ("Request is invalid.")
            Case INET_E_UNKNOWN_PROTOCOL
                Return ("Protocol is not recognized.")
            Case INET_E_SECURITY_PROBLEM
                Return ("Navigation request has encountered a security issue.")
            Case INET_E_CANNOT_LOAD_DATA
                Return ("Unable to load data from the server.")
            Case INET_E_CANNOT_INSTANTIATE_OBJECT
                Return ("Unable to create an instance of the object.")
            Case INET_E_REDIRECT_FAILED
                Return ("Attempt to redirect the navigation failed.")
            Case INET_E_REDIRECT_TO_DIR
                Return ("Navigation redirected to a directory.")
            Case INET_E_CANNOT_LOCK_REQUEST
                Return ("Unable to lock request with the server.")
            Case INET_E_USE_EXTEND_BINDING
                Return ("Reissue request with extended binding.")
            Case INET_E_TERMINATED_BIND
                Return ("Binding is terminated.")
            Case INET_E_CODE_DOWNLOAD_DECLINED
                Return ("Permission to download is declined.")
            Case INET_E_RESULT_DISPATCHED
                Return ("Result is dispatched.")
            Case INET_E_CANNOT_REPLACE_SFP_FILE
                Return ("Cannot replace a protected System File Protection (SFP) file.")
            ' Every code not named above, including 0 and any positive value, ends here, so the
            ' function never returns Nothing.
            Case Else
                Return ("Unspecified error.")
        End Select
    End Function
End Class
End Namespace
