' Stand-in for SHDocVw (the Internet Explorer browser type library): the command ids and options of
' ExecWB and the WebBrowser interface type.
Namespace SHDocVw

    Public Enum OLECMDID
        OLECMDID_PRINT = 6
    End Enum

    Public Enum OLECMDEXECOPT
        OLECMDEXECOPT_PROMPTUSER = 1
    End Enum

    Public Interface WebBrowser
        ReadOnly Property LocationURL As String
        Sub Navigate(ByVal URL As String, Optional ByVal Flags As Object = Nothing, Optional ByVal TargetFrameName As Object = Nothing,
                     Optional ByVal PostData As Object = Nothing, Optional ByVal Headers As Object = Nothing)
    End Interface

End Namespace
