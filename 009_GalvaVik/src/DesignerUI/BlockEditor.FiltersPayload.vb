Imports GalvaVik.Designer

Namespace DesignerUI
    Partial Friend Class BlockEditor

        ''' <summary>
        ''' Filter data source: the target table and field of a filter and the join paths that
        ''' reach it, as SumsAndCountsPayload holds them. FilterWizard reads the fields directly.
        ''' </summary>
        Friend Class FiltersPayload
            ''' <summary>
            ''' Starts with an empty path list, so the Count checks of the filter wizard work on a
            ''' new instance.
            ''' </summary>
            Friend Sub New()
                _Joins = New List(Of List(Of Join))
            End Sub

            Friend Sub AddJoinList(ByVal j As List(Of Join))
                If j IsNot Nothing Then
                    _Joins.Add(j)
                End If
            End Sub

            Friend Property TargetTable() As SchemaManagement.XmlTableDefinition
                Get
                    Return _TargetTable
                End Get
                Set(ByVal value As SchemaManagement.XmlTableDefinition)
                    _TargetTable = value
                End Set
            End Property
            Friend Property TargetField() As String
                Get
                    Return _TargetField
                End Get
                Set(ByVal value As String)
                    _TargetField = value
                End Set
            End Property
            Friend Property Joins() As List(Of List(Of Join))
                Get
                    Return _Joins
                End Get
                Set(ByVal value As List(Of List(Of Join)))
                    _Joins = value
                End Set
            End Property

            ''' <summary>Joins are cloned one by one into new lists; the target table definition is shared.</summary>
            Friend Function Clone() As FiltersPayload
                Dim clonedPayload As New FiltersPayload
                For Each l As List(Of Join) In Me._Joins
                    Dim clonedList As New List(Of Join)
                    For Each j As Join In l
                        clonedList.Add(j.Clone)
                    Next
                    clonedPayload.AddJoinList(clonedList)
                Next
                clonedPayload.TargetField = Me._TargetField
                clonedPayload.TargetTable = Me._TargetTable
                Return clonedPayload
            End Function

            Friend _Joins As List(Of List(Of Join))
            Friend _TargetTable As SchemaManagement.XmlTableDefinition
            Friend _TargetField As String
        End Class

    End Class
End Namespace
