Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' A bound field value. It can be reordered, so a changed index on a dirty field gives a Move
    ''' action.
    ''' </summary>
    Friend Class FieldValueInfo
        Inherits BaseDataInfo

        ''' <summary>
        ''' Initialized to false when created. 
        ''' Set on by the binding and caller script depending on association between the field value and field label tags.
        ''' </summary>
        ''' <remarks></remarks>
        Private _hasAConnectedFieldLabel As Boolean = False

        Friend Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal index As Long)
            MyBase.New(name, item, index)
        End Sub

        Friend Overrides Function IsReorderable() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Indicate whether we support creation (original or dynamic) of this element for the designer.
        ''' For example, we do not support creating individual fields (FieldValueInfo objects) and
        ''' buttons in record wizard for designerjview, but this will be supported by designerdotnet.
        ''' Note that the item can exist originally, but not be supported in the dynamic designing.
        ''' </summary>
        ''' <returns></returns>
        Friend Overrides Function IsCreationSupported() As Boolean
            ' Without a parent record there is no template to ask, so creation is refused.
            If IsNothing(Me.ParentRecord) Then
                Return False
            End If
            Return Me.ParentRecord.Template.AreFieldsSupported
        End Function

        Friend Property HasAConnectedFieldLabel() As Boolean
            Get
                Return _hasAConnectedFieldLabel
            End Get
            Set(ByVal Value As Boolean)
                ' No initialization check and no dirty marking. Changing the label link does not
                ' change the action type.
                _hasAConnectedFieldLabel = Value
            End Set
        End Property

        ''' <summary>
        ''' Indicate whether there is only a GEN tag pair.
        ''' </summary>
        ''' <remarks></remarks>
        Private _soleGENTag As Boolean

        Friend Property SoleGENTag() As Boolean
            Get
                Return _soleGENTag
            End Get
            Set(ByVal value As Boolean)
                _soleGENTag = value
            End Set
        End Property
    End Class
End Namespace
