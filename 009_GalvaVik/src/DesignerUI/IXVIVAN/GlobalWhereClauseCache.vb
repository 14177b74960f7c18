' Keeps where-clause objects in a hashtable keyed by their text, so a clause with the same left
' side, operand and right side replaces the earlier entry. Add builds its key with the GetHashCode
' overload, and Remove and the default indexer take such a key string. The IsUpdated flag is only
' stored here and is never set by these methods.
#Region "using"

Imports System.Collections.Generic
Imports GalvaVik.Design.IXVIVAN
Imports System.Collections
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports HttpUtility = System.Web.HttpUtility

#End Region 'using

Namespace DesignerUI.IXVIVAN

    Friend Class GlobalWhereClauseCache

        Private Cache As System.Collections.Hashtable = New System.Collections.Hashtable(100)
        Private _isUpdated As Boolean = False

        Public Property IsUpdated() As Boolean
            Get
                Return Me._isUpdated
            End Get
            Set(ByVal value As Boolean)
                Me._isUpdated = value
            End Set
        End Property

        Friend Sub Add(ByVal obj As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause)
            ' Removing first lets Add replace an entry, because Hashtable.Add throws on an
            ' existing key.
            Dim key As String = GetHashCode(obj)

            If Cache.ContainsKey(key) Then
                Cache.Remove(key)
            End If

            Cache.Add(key, obj)
            Return
        End Sub

        'reset the cache
        Friend Sub Clear()
            Cache.Clear()
        End Sub 'Clear

        Friend Function Values() As System.Collections.ICollection
            Return Cache.Values
        End Function 'Values

        Default Public Overloads ReadOnly Property GetObject(ByVal key As String) As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause
            Get
                ' Hashtable's indexer returns Nothing for a missing key, so an unknown key yields
                ' Nothing and does not throw.
                Dim obj As Object = Cache.Item(key)
                If obj Is Nothing Then
                    Return Nothing
                Else
                    Return CType(obj, GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause)
                End If
            End Get
        End Property 'Default GetObject

        Friend Sub Remove(ByVal key As String)
            If Cache.ContainsKey(key) Then
                Cache.Remove(key)
            End If
            Return
        End Sub 'Remove

        ''' <summary>
        ''' Joins the three parts with single spaces. For example, LHS Status, Operand = and RHS 1
        ''' give the key "Status = 1".
        ''' </summary>
        Friend Overloads Function GetHashCode(ByVal obj As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause) As String
            Return obj.LHS & " " & obj.Operand & " " & obj.RHS

        End Function

        ''' <summary>
        ''' Two Nothing arguments count as equal, and a Nothing first argument with a non-Nothing
        ''' second counts as unequal. Otherwise the three parts are compared with Equals, and any
        ''' exception, such as one raised by a Nothing second argument, returns False.
        ''' </summary>
        Overloads Function Equals(ByVal obj1 As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause, ByVal obj2 As GalvaVik.Designer.WebConfigDataAccessLayerWhereClauseSection.WhereClause) As Boolean

            Try
                If (IsNothing(obj1) AndAlso IsNothing(obj2) = True) Then
                    Return True
                ElseIf (IsNothing(obj1)) Then
                    Return False
                End If

                If Not (obj1.LHS.Equals(obj2.LHS) AndAlso obj1.Operand.Equals(obj2.Operand) AndAlso obj1.RHS.Equals(obj2.RHS) = True) Then
                    Return False
                End If

                Return True
            Catch
                Return False
            End Try

        End Function


    End Class 'GlobalWhereClauseCache

End Namespace 'GalvaVik.DesignerUI.IXVIVAN
