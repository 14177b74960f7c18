Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' A page button, identified by its action type.
    ''' </summary>
    Friend Class ButtonInfo
        Inherits BaseDataInfo

        Private _buttonActionType As Designer.PanelTemplate.ButtonActionTypes
        Friend Property ButtonActionType() As Designer.PanelTemplate.ButtonActionTypes
            Get
                Return _buttonActionType
            End Get
            Set(ByVal Value As Designer.PanelTemplate.ButtonActionTypes)
                If Not InitializingCheck("Set ButtonActionType") Then
                    Exit Property
                End If
                _buttonActionType = Value
            End Set
        End Property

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
            ' A button can be created only when the template makes buttons of this action type
            ' visible.
            Return Me.ParentRecord.Template.IsButtonSupported(Me.ButtonActionType)
        End Function

        Friend Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal index As Long)
            MyBase.New(name, item, index)
        End Sub

        ''' <summary>
        ''' WasOriginallyShown is set through its property while Initializing is raised, so no
        ''' warning is shown. The action type is assigned directly, without the setter's check.
        ''' </summary>
        Friend Sub New(ByVal name As String, ByVal buttonActionType As Designer.PanelTemplate.ButtonActionTypes, ByRef item As HTMLEditor.BaseItem, ByVal index As Long, ByVal shown As Boolean)
            MyBase.New(name, item, index)

            Dim initializingOnEntry As Boolean = _initializing
            Try
                _initializing = True
                Me.WasOriginallyShown = shown
                _buttonActionType = buttonActionType
            Finally
                _initializing = initializingOnEntry
            End Try
        End Sub
    End Class
End Namespace
