Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' A grand total. It can be created only under a parent record whose template supports grand
    ''' totals.
    ''' </summary>
    Friend Class GrandTotalInfo
        Inherits BaseTotalInfo

        ''' <summary>
        ''' Indicate whether we support creation (original or dynamic) of this element for the designer.
        ''' For example, we do not support creating individual fields (FieldValueInfo objects) and
        ''' buttons in record wizard for designerjview, but this will be supported by designerdotnet.
        ''' Note that the item can exist originally, but not be supported in the dynamic designing.
        ''' </summary>
        ''' <returns></returns>
        Friend Overrides Function IsCreationSupported() As Boolean
            If IsNothing(Me.ParentRecord) Then
                Return False
            End If
            Return Me.ParentRecord.Template.AreGrandTotalsSupported
        End Function

        Friend Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal index As Long)
            MyBase.New(name, item, index)
        End Sub
    End Class
    
    ''' <summary>
    ''' A page total. It can be created only under a parent record whose template supports page
    ''' totals.
    ''' </summary>
    Friend Class PageTotalInfo
        Inherits BaseTotalInfo

        ''' <summary>
        ''' Indicate whether we support creation (original or dynamic) of this element for the designer.
        ''' For example, we do not support creating individual fields (FieldValueInfo objects) and
        ''' buttons in record wizard for designerjview, but this will be supported by designerdotnet.
        ''' Note that the item can exist originally, but not be supported in the dynamic designing.
        ''' </summary>
        ''' <returns></returns>
        Friend Overrides Function IsCreationSupported() As Boolean
            If IsNothing(Me.ParentRecord) Then
                Return False
            End If
            Return Me.ParentRecord.Template.ArePageTotalsSupported
        End Function

        Friend Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal index As Long)
            MyBase.New(name, item, index)
        End Sub
    End Class
End Namespace
