' Adds a table alias and a field name to the shared page item state kept by BaseInfo. Each setter
' passes through InitializingCheck first. GetItem locates an entry in a list by that alias and
' field pair.
Namespace DesignerUI.PageBuilder
    Friend Class BaseDataInfo
        Inherits BaseInfo

        ''' <summary>
        ''' "YA" in Service YA.SomeTable
        ''' </summary>
        ''' <remarks></remarks>
        Private _tableAlias As String

        ''' <summary>
        ''' SomeTable in Service YA.SomeTable
        ''' </summary>
        ''' <remarks></remarks>
        Private _fieldName As String

        ''' <summary>
        ''' Passes name, item and index straight to BaseInfo, which records them as the original
        ''' state. The alias and field name start as Nothing.
        ''' </summary>
        Friend Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal index As Long)
            MyBase.New(name, item, index)
        End Sub

        Friend Property TableAlias() As String
            Get
                Return _tableAlias
            End Get
            Set(ByVal Value As String)
                ' The base InitializingCheck may show a warning dialog but returns True, so with
                ' it the assignment below still runs.
                If Not InitializingCheck("Set TableAlias") Then
                    Exit Property
                End If
                _tableAlias = Value
            End Set
        End Property

        Friend Property FieldName() As String
            Get
                Return _fieldName
            End Get
            Set(ByVal Value As String)
                If Not InitializingCheck("Set FieldName") Then
                    Exit Property
                End If
                _fieldName = Value
            End Set
        End Property

        ''' <summary>
        ''' Scans in list order and returns the first entry whose alias and field both match, or
        ''' Nothing when none does. VB string equality treats Nothing and "" alike. Every element is
        ''' cast to BaseDataInfo, so a list holding other types throws InvalidCastException.
        ''' </summary>
        Friend Overloads Shared Function GetItem(ByVal list As ArrayList, ByVal tableAlias As String, ByVal fieldName As String) As BaseDataInfo
            For Each att As BaseDataInfo In list
                If att.TableAlias = tableAlias AndAlso att.FieldName = fieldName Then
                    Return att
                End If
            Next
            Return Nothing
        End Function
    End Class
End Namespace
