' Derives from WebClient only to give every request it creates a 3000 millisecond timeout in place
' of the WebRequest default.
Option Strict On
Option Explicit On 
Imports System.Threading
Imports System.Web.HttpUtility
Imports System.Net

Imports ComponentFactory.Krypton.Toolkit
Imports ComponentFactory.Krypton.Navigator

Namespace DesignerUI
    Public Class CustomWebClient : Inherits WebClient


        Protected Overrides Function GetWebRequest(ByVal uri As System.Uri) As System.Net.WebRequest
            Dim w As WebRequest = MyBase.GetWebRequest(uri)
            w.Timeout = 3000                    '3 seconds
            Return w
        End Function

    End Class
End Namespace
