Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' Genghis only handles Field Labels that are directly hyperlinked.
    ''' A hyperlinked label is created by a parent Anchor tag that directly surrounds the GEN With 
    ''' a HasHyperlink="true" attribute.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class FieldLabelInfo
        Inherits BaseDataInfo

        ''' <summary>
        ''' A field label. It cannot be reordered, so a changed index never gives Move.
        ''' </summary>
        Private _originalHyperlink As Boolean
        Friend _hyperlink As Boolean
        Private _originalOrderSort As Boolean
        Friend _ordersort As Boolean

        Friend Property Hyperlink() As Boolean
            Get
                Return _hyperlink
            End Get
            Set(ByVal Value As Boolean)
                If Not InitializingCheck("Set Hyperlink") Then
                    Exit Property
                End If
                ' A change in hyperlink state marks the label dirty and shown, so it can take part
                ' in binding.
                If _hyperlink <> Value Then
                    SetIsDirty()
                End If
                _hyperlink = Value
            End Set
        End Property

        Friend Property OrderSort() As Boolean
            Get
                Return _ordersort
            End Get
            Set(ByVal Value As Boolean)
                If Not InitializingCheck("Set OrderSort") Then
                    Exit Property
                End If
                If _ordersort <> Value Then
                    SetIsDirty()
                End If
                _ordersort = Value
            End Set
        End Property

        Friend Overrides Function IsReorderable() As Boolean
            Return False
        End Function

        Friend Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal index As Long, Optional ByVal hyperlink As Boolean = False)
            MyBase.New(name, item, index)
            ' The hyperlink flag is kept as both current and original, so a new label starts
            ' unchanged.
            _hyperlink = hyperlink
            _originalHyperlink = hyperlink
            _ordersort = OrderSort
            _originalOrderSort = OrderSort
        End Sub

        ''' <summary>
        ''' Indicate whether we support creation (original or dynamic) of this element for the designer.
        ''' For example, we do not support creating individual fields (FieldValueInfo objects) and
        ''' buttons in record wizard for designerjview, but this will be supported by designerdotnet.
        ''' Note that the item can exist originally, but not be supported in the dynamic designing.
        ''' </summary>
        ''' <returns></returns>
        Friend Overrides Function IsCreationSupported() As Boolean
            ' Labels share field support, so they can be created only where the template supports
            ' fields.
            If IsNothing(Me.ParentRecord) Then
                Return False
            End If
            Return Me.ParentRecord.Template.AreFieldsSupported
        End Function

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
