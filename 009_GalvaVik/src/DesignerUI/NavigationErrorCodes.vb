' Gathers 23 Integer constants into one class, so callers compare a returned status with a named
' value instead of a literal. Because they are Const, they can also serve as Case labels in a
' Select Case.
Option Strict On


Namespace DesignerUI
''' <summary>
''' Signed Integer codes to compare against navigation error statuses. Most run consecutively:
''' -2146697214 through -2146697200, then -2146697196 through -2146697192. The last three stand
''' apart.
''' </summary>
Friend Class NavigationErrorCodes
    ''' <summary>
    ''' First run of 15 codes: starting at -2146697214 and adding one 14 times reaches -2146697200
    ''' at NS_ERROR_CACHE_CANT_WRITE.
    ''' </summary>
    Friend Const NS_ERROR_NET_RESET As Integer = -2146697214
    Friend Const NS_ERROR_NET_INTERRUPT As Integer = -2146697213
    Friend Const NS_ERROR_NET_TIMEOUT As Integer = -2146697212
    Friend Const NS_ERROR_CONNECTION_REFUSED As Integer = -2146697211
    Friend Const NS_ERROR_OFFLINE As Integer = -2146697210
    Friend Const NS_ERROR_NO_CONTENT As Integer = -2146697209
    Friend Const NS_ERROR_UNKNOWN_HOST As Integer = -2146697208
    Friend Const NS_ERROR_PROXY_AUTHENTICATION_FAILED As Integer = -2146697207
    Friend Const NS_ERROR_MALFORMED_URI As Integer = -2146697206
    Friend Const NS_ERROR_OFFLINE_USER_CLICK As Integer = -2146697205
    Friend Const NS_ERROR_CACHE_READ_ACCESS_DENIED As Integer = -2146697204
    Friend Const NS_ERROR_CACHE_WRITE_ACCESS_DENIED As Integer = -2146697203
    Friend Const NS_ERROR_CACHE_WAIT_TIMEOUT As Integer = -2146697202
    Friend Const NS_ERROR_CACHE_KEY_COLLISION As Integer = -2146697201
    Friend Const NS_ERROR_CACHE_CANT_WRITE As Integer = -2146697200

    ''' <summary>
    ''' Second run of 5 codes. No constant here takes the values -2146697199 to -2146697197 between
    ''' the runs.
    ''' </summary>
    Friend Const NS_ERROR_UCONV_NOCONV As Integer = -2146697196
    Friend Const NS_ERROR_UCONV_NOCHAR As Integer = -2146697195
    Friend Const NS_ERROR_UCONV_BUFFTOOSMALL As Integer = -2146697194
    Friend Const NS_ERROR_UCONV_OUTPUTFULL As Integer = -2146697193
    Friend Const NS_ERROR_UCONV_BADINPUT As Integer = -2146697192
    ''' <summary>
    ''' NS_ERROR_INVALID_COMMAND lies 746 below the first run, while NS_ERROR_FAILURE and
    ''' NS_ERROR_ABORT lie above the second run. A range test over the two runs therefore misses
    ''' these three.
    ''' </summary>
    Friend Const NS_ERROR_INVALID_COMMAND As Integer = -2146697960
    Friend Const NS_ERROR_FAILURE As Integer = -2146696704
    Friend Const NS_ERROR_ABORT As Integer = -2146696448

End Class
End Namespace
