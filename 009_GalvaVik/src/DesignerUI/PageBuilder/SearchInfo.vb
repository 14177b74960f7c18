' Tracks one search element on a page and marks it dirty whenever its definition changes. The
' definition is the searched fields, the operator and case sensitivity. It also holds the label,
' button and button URL tied to the search. Dirtiness flows through BaseInfo.SetIsDirty, which
' also sets ForceBinding and marks the item shown. IsASearch returning True lets
' BaseInfo.GetActionType treat a dirty search with no usable fields as a deletion.
Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' All searches will have this support (In the past, this only included
    ''' OneRecord pages only), but now all searches support it.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class SearchInfo
        Inherits BaseDataInfo

        ''' <summary>
        ''' Fields and OriginalFields are untyped arrays. BaseInfo.GetActionType reads element 0 and
        ''' compares it with "", so the first entry matters.
        ''' </summary>
        Private _fields As Array
        ''' <summary>
        ''' Not set by the constructor, so this stays Nothing until OriginalFields is assigned.
        ''' </summary>
        Private _originalFields As Array
        Private _operator As String
        Private _isCaseSensitive As Boolean
        Private _correspondingLabel As HTMLEditor.HTMLItem
        Private _correspondingButton As HTMLEditor.HTMLItem
        Private _correspondingButtonURL As String

        Friend Property Fields() As Array
            Get
                Return _fields
            End Get
            Set(ByVal Value As Array)
                If Not InitializingCheck("Set Fields") Then
                    Exit Property
                End If
                ' The comparison is by reference. Assigning a different array with equal contents
                ' still marks the search dirty, while editing the current array in place does not.
                If Not _fields Is Value Then
                    SetIsDirty()
                End If
                _fields = Value
            End Set
        End Property

        Friend Property OriginalFields() As Array
            Get
                Return _originalFields
            End Get
            Set(ByVal Value As Array)
                If Not InitializingCheck("Set OriginalFields") Then
                    Exit Property
                End If
                ' The same reference rule applies here. Any new array assigned as the original
                ' fields marks the item dirty and forces binding.
                If Not _originalFields Is Value Then
                    SetIsDirty()
                End If
                _originalFields = Value
            End Set
        End Property

        Friend Property [Operator]() As String
            Get
                Return _operator
            End Get
            Set(ByVal Value As String)
                If Not InitializingCheck("Set Operator") Then
                    Exit Property
                End If
                ' This uses VB string inequality, so changing between Nothing and "" is not
                ' treated as a change and leaves the dirty state alone.
                If _operator <> Value Then
                    SetIsDirty()
                End If

                _operator = Value
            End Set
        End Property

        Friend Property IsCaseSensitive() As Boolean
            Get
                Return _isCaseSensitive
            End Get
            Set(ByVal Value As Boolean)
                If Not InitializingCheck("Set IsCaseSensitive") Then
                    Exit Property
                End If
                ' Only a real flip of the flag marks the item dirty. Assigning the current value
                ' again has no effect.
                If _isCaseSensitive <> Value Then
                    SetIsDirty()
                End If
                _isCaseSensitive = Value
            End Set
        End Property

        Friend Property CorrespondingLabel() As HTMLEditor.HTMLItem
            Get
                Return _correspondingLabel
            End Get
            Set(ByVal Value As HTMLEditor.HTMLItem)
                If Not InitializingCheck("Set CorrespondingLabel") Then
                    Exit Property
                End If
                _correspondingLabel = Value
            End Set
        End Property

        Friend Property CorrespondingButton() As HTMLEditor.HTMLItem
            Get
                Return _correspondingButton
            End Get
            Set(ByVal Value As HTMLEditor.HTMLItem)
                If Not InitializingCheck("Set CorrespondingButton") Then
                    Exit Property
                End If
                _correspondingButton = Value
            End Set
        End Property

        Friend Property CorrespondingButtonURL() As String
            Get
                Return _correspondingButtonURL
            End Get
            Set(ByVal Value As String)
                If Not InitializingCheck("Set CorrespondingButtonURL") Then
                    Exit Property
                End If
                _correspondingButtonURL = Value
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
            ' A search with no parent record cannot be created. Otherwise the parent's template
            ' decides through IsSearchSupported.
            If IsNothing(Me.ParentRecord) Then
                Return False
            End If
            Return Me.ParentRecord.Template.IsSearchSupported
        End Function

        ''' <summary>
        ''' Returning True makes BaseInfo.GetActionType return Delete for a dirty, still-existing
        ''' search whose Fields array is empty or whose first entry is "".
        ''' </summary>
        Friend Overrides Function IsASearch() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Fields, operator and case sensitivity are stored straight into the fields, bypassing the
        ''' setters. Constructing a search therefore neither calls InitializingCheck nor marks it
        ''' dirty.
        ''' </summary>
        Friend Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal fields As Array, ByVal [operator] As String, ByVal isCaseSensitive As Boolean, ByVal index As Long)
            MyBase.New(name, item, index)

            Me._fields = fields
            Me._operator = [operator]
            Me._isCaseSensitive = isCaseSensitive

            Me._correspondingLabel = Nothing
            Me._correspondingButton = Nothing

            ' The button URL starts as "" while the label and button items start as Nothing.
            Me._correspondingButtonURL = ""
        End Sub
    End Class
End Namespace
