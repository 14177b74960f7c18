' Holds one tracking record: a sequence number drawn from the shared Tracking.SeqNo counter when
' the item is constructed, plus a time, location, action and detail that code in the same assembly
' sets afterwards.
Namespace Designer.Logging

	Public Class TrackItem

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
        Public Enum UserAction
            Back
            Cancel
            Close
            [Error]
            ErrorReply
            Finish
            Help
            [Next]
            Options
            [Select]
            Start
            Test
        End Enum

        Private _itemNo As Integer
        Private _eTime As DateTime
        Private _location As String
        Private _action As String
        Private _detail As String
        ''' <summary>
        ''' Shared by every instance, so the increment and the read of Tracking.SeqNo in the
        ''' constructor run as one step.
        ''' </summary>
        Private Shared ReadOnly _seqLock As New Object()

#Region "Properties"
        ''' <summary>
        ''' With the counter at 4, two constructors running at once get 5 and 6, never the same
        ''' number.
        ''' </summary>
        Friend Sub New()
            SyncLock _seqLock
                Tracking.SeqNo += 1
                _itemNo = Tracking.SeqNo
            End SyncLock
        End Sub

        ''' <summary>
        ''' Read-only, so the number stays as assigned at construction.
        ''' </summary>
        Friend ReadOnly Property ItemNo() As Integer
            Get
                Return _itemNo
            End Get
        End Property

        Friend Property ETime() As DateTime
            Get
                Return _eTime
            End Get
            Set(ByVal Value As DateTime)
                _eTime = Value
            End Set
        End Property

        Friend Property Location() As String
            Get
                Return _location
            End Get
            Set(ByVal Value As String)
                _location = Value
            End Set
        End Property

        Friend Property Action() As String
            Get
                Return _action
            End Get
            Set(ByVal Value As String)
                _action = Value
            End Set
        End Property

        Friend Property Detail() As String
            Get
                Return _detail
            End Get
            Set(ByVal Value As String)
                _detail = Value
            End Set
        End Property
#End Region

	End Class		'TrackItem

End Namespace
