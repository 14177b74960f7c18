' Describes a named schema object as a table, view or query, maps type strings onto those kinds,
' and provides an IComparer for sorting such items. The comparer orders by name first and uses the
' kind only to break ties.
Imports System.Collections

Namespace Designer

    Friend Class TableItem

        Private _Name As String
        Private _TableType As TableTypeEnum

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Public Enum TableTypeEnum As Short
            Table
            View
            Query
        End Enum

        Friend Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property

        Friend Property TableType() As TableTypeEnum
            Get
                Return _TableType
            End Get
            Set(ByVal Value As TableTypeEnum)
                _TableType = Value
            End Set
        End Property

        Friend Sub New(ByVal name As String, ByVal tableType As TableTypeEnum)
            Me.Name = name
            Me.TableType = tableType
        End Sub

        Friend Shared Function TypeFromString(ByVal TableType As String) As TableTypeEnum
            ' Any string outside the listed literals falls through to Table, the same kind as
            ' GENERIC, TABLE and USER.
            Select Case TableType
                Case "GENERIC", "TABLE", "USER"
                    Return TableTypeEnum.Table
                Case "VIEW", "USERVIEW"
                    Return TableTypeEnum.View
                Case "VIRTUAL"
                    Return TableTypeEnum.Query
                Case Else
                    Return TableTypeEnum.Table
            End Select
        End Function

        Public Class TableItemComparer
            Implements IComparer
            Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

                ' Both arguments must be TableItem; any other type makes CType throw
                ' InvalidCastException.
                Dim Left As TableItem = CType(x, TableItem)
                Dim Right As TableItem = CType(y, TableItem)

                ' Names compare ignoring case under the invariant culture, so "orders" and
                ' "Orders" tie and the kind decides.
                Dim Result As Integer = String.Compare(Left.Name, Right.Name, True, System.Globalization.CultureInfo.InvariantCulture)

                If Result <> 0 Then
                    Return Result
                Else

                    If Left.TableType = Right.TableType Then
                        Return Result
                    End If

                    ' The tie-break ranks Table before View before Query. For example, a View on
                    ' the left and a Table on the right, both named Orders, returns 1, which
                    ' places the Table first.
                    If Left.TableType = TableTypeEnum.Table Then
                        Return -1
                    End If

                    If Right.TableType = TableTypeEnum.Table Then
                        Return 1
                    End If

                    If Left.TableType = TableTypeEnum.View Then
                        Return -1
                    End If

                    If Right.TableType = TableTypeEnum.View Then
                        Return 1
                    End If

                    Return Result

                End If

            End Function

        End Class


    End Class


End Namespace
