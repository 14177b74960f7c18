' Holds one record's column values as a ColumnValue array, together with an optional
' CheckSumValue. Both constructors go through Initialize, and equality and hashing are both
' derived from ToString, so the two stay consistent.
Option Strict On
Option Explicit On

Namespace Data

    <Serializable()> _
    Public Class RecordValue

        ''' <summary>
        ''' Creates an array of size empty slots for callers to fill, with no checksum; size 3 gives
        ''' three Nothing entries, and a negative size makes Array.CreateInstance throw.
        ''' </summary>
        Public Sub New(ByVal size As Integer)
            Me.Initialize(CType(Array.CreateInstance(GetType(ColumnValue), size), ColumnValue()), Nothing)
        End Sub

        Public Sub New(ByVal columnValues() As ColumnValue, ByVal checkSumValue As CheckSumValue)
            Me.Initialize(columnValues, checkSumValue)
        End Sub

        Private Sub Initialize(ByVal columnValues() As ColumnValue, ByVal checkSumValue As CheckSumValue)
            Me.ColumnValues = columnValues
            Me.CheckSumValue = checkSumValue
        End Sub

        ''' <summary>
        ''' Any exception raised while comparing is turned into False rather than passed on.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Try
                If IsNothing(obj) Then
                    Return False
                End If

                If Not GetType(RecordValue).IsInstanceOfType(obj) Then
                    Return False
                End If

                If Me.ToString <> obj.ToString Then
                    Return False
                End If

                Return True

            Catch e As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Uses the same ToString text as Equals, so equal values hash alike; -1 is returned if
        ''' producing that text throws.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Try
                Return ToString.GetHashCode
            Catch e As Exception
                Return -1
            End Try
        End Function

        Public Property ColumnValues() As ColumnValue()
            Get
                Return _ColumnValues
            End Get
            Set(ByVal Value As ColumnValue())
                ' Stores the given array reference itself, so later changes to that array are seen
                ' here.
                _ColumnValues = Value
            End Set
        End Property
        Private _ColumnValues() As ColumnValue

        Public Property CheckSumValue() As CheckSumValue
            Get
                Return _CheckSumValue
            End Get
            Set(ByVal Value As CheckSumValue)
                _CheckSumValue = Value
            End Set
        End Property
        Private _CheckSumValue As CheckSumValue

    End Class

End Namespace
