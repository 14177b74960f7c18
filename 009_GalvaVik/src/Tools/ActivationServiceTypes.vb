' Declares the request and reply types of the activation service, the generic base for Completed
' event arguments, and the argument classes of each operation. An sTR request goes out with a
' call; TR, A, ANU, D and AV complete with an sRC reply. CV, LC and CE complete with String, Long
' and Boolean. ResultCompletedEventArgs(Of T) also serves as the base of the site data event
' arguments.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace Tools

    ''' <summary>
    ''' Request sent to every operation of the activation service (ac). ActivationClient.GetRequestInfo
    ''' fills it; all values go as text except BD.
    ''' </summary>
    <XmlType([Namespace]:="http://www.vendor.example/AcS")> _
    Public Class sTR
        ''' <summary>
        ''' BD is the only non-string property, so XmlSerializer writes it as the text true or
        ''' false. A string property left as Nothing is omitted from the request, because no
        ''' IsNullable is set.
        ''' </summary>
        Public Property BD As Boolean
        Public Property PV2 As String
        Public Property PV3 As String
        Public Property F As String
        Public Property L As String
        Public Property C As String
        Public Property CC As String
        Public Property AC As String
        Public Property P As String
        Public Property E As String
        Public Property K As String
        Public Property MA As String
        Public Property IP As String
        Public Property HK As String
        Public Property O As String
        Public Property MN As String
        Public Property VI As String
        Public Property SR As String
        Public Property NK As String
        Public Property WR As String
        Public Property MI As String
        Public Property VMT As String
        Public Property VMI As String
        Public Property VMH As String
        Public Property TI As String
        Public Property A1 As String
        Public Property A2 As String
        Public Property CY As String
        Public Property ST As String
        Public Property ZC As String
        Public Property CN As String
    End Class

    ''' <summary>
    ''' Reply of the activation service: S success, M message, RC return code, WR web request ID,
    ''' BC build count, NK Nexus key.
    ''' </summary>
    <XmlType([Namespace]:="http://www.vendor.example/AcS")> _
    Public Class sRC
        ''' <summary>
        ''' S is written as true or false, RC and BC as integers. Strings missing from the reply
        ''' deserialize as Nothing.
        ''' </summary>
        Public Property S As Boolean
        Public Property M As String
        Public Property RC As Integer
        Public Property WR As String
        Public Property BC As Integer
        Public Property NK As String
    End Class

    ''' <summary>
    ''' Arguments of a web service Completed event: Result is the operation's return value and
    ''' rethrows the call's error, or throws when the call was cancelled.
    ''' </summary>
    Public Class ResultCompletedEventArgs(Of T)
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the raw values the call produced. Index 0 is the operation's return value, the
        ''' only one Result reads.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The exception, the cancel flag and the user state go to AsyncCompletedEventArgs. Only
        ''' results is kept here.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As T
            Get
                ' If Error is set, this throws a TargetInvocationException whose InnerException is
                ' that error. If the call was cancelled, it throws an InvalidOperationException.
                ' Check Error and Cancelled first to avoid the throw.
                Me.RaiseExceptionIfNecessary()
                ' CType runs late-bound under Option Strict Off. A Nothing entry becomes the
                ' default of T: 0 for Long, False for Boolean, and Nothing for String or sRC.
                Return CType(Me.results(0), T)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' TR, A, ANU, D and AV all complete with an sRC reply. Success, the message and the codes are
    ''' read from Result's properties.
    ''' </summary>
    Public Class TRCompletedEventArgs
        Inherits ResultCompletedEventArgs(Of sRC)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class ACompletedEventArgs
        Inherits ResultCompletedEventArgs(Of sRC)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class ANUCompletedEventArgs
        Inherits ResultCompletedEventArgs(Of sRC)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class DCompletedEventArgs
        Inherits ResultCompletedEventArgs(Of sRC)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    Public Class AVCompletedEventArgs
        Inherits ResultCompletedEventArgs(Of sRC)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' CV completes with plain text rather than an sRC.
    ''' </summary>
    Public Class CVCompletedEventArgs
        Inherits ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' LC completes with a Long. A Nothing entry reads as 0.
    ''' </summary>
    Public Class LCCompletedEventArgs
        Inherits ResultCompletedEventArgs(Of Long)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' CE completes with a Boolean. A Nothing entry reads as False.
    ''' </summary>
    Public Class CECompletedEventArgs
        Inherits ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
