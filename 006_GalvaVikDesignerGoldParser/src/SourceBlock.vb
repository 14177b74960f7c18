' Holds a grammar item's name, its item and parent names, and four positions. CompareTo orders
' blocks by Begin1 alone, so sorting a list of them puts them in order of where they start.
' Contains tests a position against the outer span from Begin1 to End2, and ToString prints every
' field in one line.
Imports System


Public Class SourceBlock
    Implements IComparable

    Private _bnfname As String
    Private _itemname As String
    Private _parentname As String

    Private _ptr1 As Long
    Private _ptr2 As Long
    Private _ptr3 As Long
    Private _ptr4 As Long

    Public Sub New(ByVal rname As String, _
      ByVal iname As String, ByVal pname As String, _
      ByVal p1 As Long, ByVal p2 As Long, _
      ByVal p3 As Long, ByVal p4 As Long)

        _bnfname = rname
        _itemname = iname
        _parentname = pname
        _ptr1 = p1
        _ptr2 = p2
        _ptr3 = p3
        _ptr4 = p4
    End Sub

    ''' <summary>
    ''' DirectCast means any argument that is not a SourceBlock throws InvalidCastException. Blocks
    ''' with equal Begin1 compare as 0, whatever their other positions are.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer _
      Implements IComparable.CompareTo

        Dim thisBegin As Long = Me.Begin1
        Dim otherBegin As Long = DirectCast(obj, SourceBlock).Begin1

        If thisBegin < otherBegin Then
            Return -1
        ElseIf thisBegin > otherBegin Then
            Return 1
        Else
            Return 0
        End If
    End Function

    #Region " Properties "

        Public ReadOnly Property BnfName() As String
            Get
                Return _bnfname
            End Get
        End Property

        Public ReadOnly Property ItemName() As String
            Get
                Return _itemname
            End Get
        End Property

        Public ReadOnly Property ParentName() As String
            Get
                Return _parentname
            End Get
        End Property

        Public ReadOnly Property Begin1() As Long
            Get
                Return _ptr1
            End Get
        End Property

        Public ReadOnly Property Begin2() As Long
            Get
                Return _ptr2
            End Get
        End Property

        Public ReadOnly Property End1() As Long
            Get
                Return _ptr3
            End Get
        End Property

        Public ReadOnly Property End2() As Long
            Get
                Return _ptr4
            End Get
        End Property

    #End Region

    #Region " Methods "

        ''' <summary>
        ''' The span is half-open: Begin1 is included and End2 is excluded. For example, with Begin1
        ''' = 10 and End2 = 20, a ptr of 10 gives True and a ptr of 20 gives False. Begin2 and End1
        ''' play no part in the test.
        ''' </summary>
        Public Function Contains(ByVal ptr As Long) As Boolean
            If ptr >= Begin1 AndAlso ptr < End2 Then
                Return True
            Else
                Return False
            End If
        End Function

    #End Region

    Public Overrides Function ToString() As String

        Dim s As String = BnfName & " " & ItemName

        ' A parent name that is Nothing or empty is left out, so no bracket pair appears.
        If ParentName IsNot Nothing AndAlso ParentName <> "" Then
            s &= " [" & ParentName & "]"
        End If

        ' With positions 10, 12, 18 and 20, the string ends " (10 - 12) (18 - 20)".
        s &= " (" & Begin1 & " - " & Begin2 & ")"
        s &= " (" & End1 & " - " & End2 & ")"

        Return s
    End Function

End Class
