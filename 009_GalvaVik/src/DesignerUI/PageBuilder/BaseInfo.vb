Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' Base for every tracked page element. It compares the element's original state (original item
    ''' and index) with its current one (shown flag and index) to decide whether to create, delete
    ''' or move it.
    ''' </summary>
    Friend Class BaseInfo
        Protected _initializing As Boolean

        Friend _parentRecord As RecordInfo
        Private _name As String
        Private _dirty As Boolean
        Private _forceBinding As Boolean = False
        Private _item As HTMLEditor.BaseItem
        Private _index As Long
        Private _originalIndex As Long
        Protected _isShown As Boolean
        Protected _wasOriginallyShown As Boolean

        Protected Shared _suppressWarning As Boolean = False

        ''' <summary>
        ''' The original index starts equal to the index, and the element counts as originally shown
        ''' only when an item exists. Initializing is raised during the assignments and restored in
        ''' Finally, so nested construction keeps the caller's state.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByRef item As HTMLEditor.BaseItem, ByVal index As Long)
            Dim initializingOnEntry As Boolean = _initializing
            Try
                _initializing = True

                _name = name
                _item = item
                _index = index
                _wasOriginallyShown = Not IsNothing(item)
                _isShown = False
                _originalIndex = index

                _parentRecord = Nothing
            Finally
                _initializing = initializingOnEntry
            End Try
        End Sub


        ''' <summary>
        ''' Double purpose property.
        ''' 1) Reading returns true when this object is being initialized from the designer.dat file during the load phase.
        ''' 2) Setting this to false tells us that this object is no longer in the initialization phase
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Friend Property Initializing() As Boolean
            Get
                Return _initializing
            End Get
            Set(ByVal Value As Boolean)
                ' InitializingCheck always returns True, so this guard never exits. The call only
                ' produces the warning dialog.
                If Not InitializingCheck("Set Initializing") Then
                    Exit Property
                End If
                ' Setting this can only move it from True to False. Assigning True is ignored.
                If _initializing AndAlso Not Value Then
                    _initializing = Value
                End If
                Exit Property
            End Set
        End Property

        ''' <summary>
        ''' Warns when a guarded setter runs outside initialization. Choosing Cancel sets a shared
        ''' flag that silences this warning for every instance from then on.
        ''' </summary>
        Friend Overridable Function InitializingCheck(ByVal functionName As String) As Boolean
            If Not Designer.PageBuilder.PageInfo._exempt AndAlso Not _suppressWarning AndAlso Not Initializing Then
                If IsNothing(Me.ParentRecord) Then
                    MessageBox.Show("The _parentRecord property is missing.", "Missing Parent", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ElseIf IsNothing(Me.ParentRecord.ParentPage) Then
                    MessageBox.Show("The _parentPage property is missing.", "Missing Parent", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ElseIf Not Initializing AndAlso Not Me._parentRecord.Initializing AndAlso Not Me._parentRecord.ParentPage.Initializing Then
                    If MessageBox.Show("You cannot and should not call the " & functionName & " function/property from your area of code.", "Invalid Function Call", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.Cancel Then
                        _suppressWarning = True
                    End If
                End If
            End If
            ' Always True. Callers go on with the assignment whatever the dialog result.
            Return True
        End Function

        ''' <summary>
        ''' Update if the field or record is shown for the given type.
        ''' </summary>
        ''' <param name="shown">Boolean. Allow to set the show status for the given type.</param>
        ''' <remarks></remarks>
        Friend Sub UpdateShown(ByVal shown As Boolean)
            _isShown = shown
        End Sub

        ''' <summary>
        ''' Indicate whether we support creation (original or dynamic) of this element for the designer.
        ''' For example, we do not support creating individual fields (FieldValueInfo objects) and
        ''' buttons in record wizard for designerjview, but this will be supported by designerdotnet.
        ''' Note that the item can exist originally, but not be supported in the dynamic designing.
        ''' </summary>
        ''' <returns></returns>
        Friend Overridable Function IsCreationSupported() As Boolean
            Return True
        End Function

        Friend Property ParentRecord() As RecordInfo
            Get
                Return _parentRecord
            End Get
            Set(ByVal Value As RecordInfo)
                _parentRecord = Value
            End Set
        End Property

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                If Not InitializingCheck("Set Name") Then
                    Exit Property
                End If
                _name = Value
            End Set
        End Property

        Friend ReadOnly Property IsDirty() As Boolean
            Get
                Return _dirty
            End Get
        End Property

        Friend Overridable Function IsReorderable() As Boolean
            Return False
        End Function

        Friend Overridable Function IsARecord() As Boolean
            Return False
        End Function

        Friend Overridable Function IsASearch() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Initializing is raised so that setting ForceBinding raises no warning, and is restored
        ''' in Finally even if a step throws. Marking an element dirty also marks it shown.
        ''' </summary>
        Friend Sub SetIsDirty()
            Dim ipUpdating As Boolean = _initializing
            Try
                _initializing = True
                _dirty = True
                Me.ForceBinding = True

                'Update the IsShown flag.
                Me.UpdateShown(True)
            Finally
                _initializing = ipUpdating
            End Try
        End Sub

        ''' <summary>
        ''' Determine whether we may need to update the bind of this tag (if it is shown) in PPW because of possible changes from configuration.
        ''' </summary>
        ''' <value>True when this layout item is not exactly matching with default bind in PPW; otherwise it will return false.</value>
        ''' <remarks>When this is set, configuration script needs to check this flag and apply association only 
        ''' when this tag item is shown (regardless of any other characteristics - ordering).</remarks>
        Friend Property ForceBinding() As Boolean
            Get
                Return _forceBinding
            End Get
            Set(ByVal Value As Boolean)
                If Not InitializingCheck("Set ForceBinding") Then
                    Exit Property
                End If
                _forceBinding = Value
            End Set
        End Property

        Friend Property Item() As HTMLEditor.BaseItem
            Get
                Return _item
            End Get
            Set(ByVal Value As HTMLEditor.BaseItem)
                _item = Value
            End Set
        End Property

        Friend Property Index() As Long
            Get
                Return _index
            End Get
            Set(ByVal Value As Long)
                If Not InitializingCheck("Set Index") Then
                    Exit Property
                End If
                _index = Value
            End Set
        End Property

        Friend Property OriginalIndex() As Long
            Get
                Return _originalIndex
            End Get
            Set(ByVal Value As Long)
                If Not InitializingCheck("Set OriginalIndex") Then
                    Exit Property
                End If
                _originalIndex = Value
            End Set
        End Property

        Friend ReadOnly Property IsShown() As Boolean
            Get
                Return _isShown
            End Get
        End Property

        Friend Property WasOriginallyShown() As Boolean
            Get
                Return _wasOriginallyShown
            End Get
            Set(ByVal Value As Boolean)
                If Not InitializingCheck("Set WasOriginallyShown") Then
                    Exit Property
                End If
                _wasOriginallyShown = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the first element whose name matches, or Nothing. Every entry in the list must
        ''' be a BaseInfo, or the loop throws an InvalidCastException.
        ''' </summary>
        Friend Shared Function GetItem(ByVal list As ArrayList, ByVal name As String) As BaseInfo
            For Each att As BaseInfo In list
                If att.Name = name Then
                    Return att
                End If
            Next
            Return Nothing
        End Function

        Friend Shared Function GetItem(ByVal list As ArrayList, ByVal index As Long) As BaseInfo
            ' An index at or past Count gives Nothing instead of throwing.
            If index >= list.Count Then
                Return Nothing
            End If
            Return CType(list.Item(CInt(index)), BaseInfo)
        End Function

        Private Sub GetReorderedFieldRange(ByVal firstItemToReorder As Integer, ByVal lastItemToReorder As Integer)
            Dim lastOriginalIndex As Integer = 0
            firstItemToReorder = -1
            lastItemToReorder = -1
        End Sub

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum ActionType
            None
            Create
            Delete
            Move
        End Enum

        ''' <summary>
        ''' The checks run in order. An element that was hidden gives Delete, and a newly shown one
        ''' gives Create when supported. Only an element that is both originally and currently shown
        ''' falls through to the dirty checks.
        ''' </summary>
        Friend Function GetActionType() As ActionType
            If _wasOriginallyShown AndAlso Not _isShown Then
                Return ActionType.Delete
            ElseIf Not _wasOriginallyShown AndAlso _isShown Then
                If Me.IsCreationSupported Then
                    Return ActionType.Create
                Else
                    Return ActionType.None
                End If
            ElseIf Me.IsDirty Then
                Dim firstItemToReorder As Integer = -1
                Dim lastItemToReorder As Integer = -1
                GetReorderedFieldRange(firstItemToReorder, lastItemToReorder)
                ' Only reorderable elements can be moved. For example, an index of 3 with an
                ' original index of 1 gives Move.
                If Me.IsReorderable AndAlso (Me.Index <> Me.OriginalIndex) Then
                    Return ActionType.Move
                ElseIf Me.IsARecord Then
                    If Me.IsCreationSupported Then
                        Return ActionType.Create
                    Else
                        Return ActionType.None
                    End If
                ElseIf Me.IsASearch Then
                    ' The cast relies on IsASearch returning True only for SearchInfo in this
                    ' hierarchy.
                    Dim s As SearchInfo = CType(Me, SearchInfo)
                    ' A dirty search with no fields, or with an empty first field, is removed from
                    ' the page.
                    If s.Fields.Length = 0 OrElse s.Fields(0) = "" Then
                        Return ActionType.Delete
                    End If
                End If
            End If
            Return ActionType.None
        End Function

        ''' <summary>
        ''' A shown element that is forced to bind always binds. Otherwise only Create needs
        ''' binding; Move, Delete and None do not.
        ''' </summary>
        Friend Function NeedsBinding() As Boolean
            If Me.ForceBinding AndAlso Me.IsShown Then Return True

            Select Case Me.GetActionType
                Case ActionType.Create
                    Return True
                Case ActionType.Delete
                    Return False
                Case Else

            End Select
            Return False
        End Function
    End Class

End Namespace
