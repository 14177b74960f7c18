' A base user control for panes that edit the bindings of whichever component is selected in the
' binding wizard's tree. When the pane gets a parent, it takes the wizard's tree view and follows
' its BeforeSelect and AfterSelect events. These first clear and then rebuild the cached selection
' fields through SetSelectedComponent, which looks up or creates a ComponentAttributeGroup in the
' wizard's component definition. NodeBound and NodeUnBound events from other senders refresh the
' cache when they concern the same node. PreSaveDirtyFlagCheck and PostSaveDirtyFlagCheck must be
' called as a pair on one thread around a save, because the first enters a monitor on Bindings and
' the second exits it.
#Region "Imports statements"



#End Region

Namespace DesignerUI
Partial Friend Class BaseBinderPane
    Inherits System.Windows.Forms.UserControl

#Region "Properties"
#Region "Ui Element Properties"
    ''' <summary>
    ''' Taken from the wizard in ParentChanged and declared WithEvents so that the select handlers
    ''' below attach to the wizard's own tree.
    ''' </summary>
    Private WithEvents treeBinderMain As BinderTreeView
    Protected WithEvents formBinder As BindingWizard
#End Region

    ''' <summary>
    ''' Lazily caches BindingWizard.Instance in formBinder, which also hooks its NodeBound and
    ''' NodeUnBound events. In the designer it returns Nothing so design-time hosting never reaches
    ''' the wizard.
    ''' </summary>
    Protected ReadOnly Property Binder() As BindingWizard
        Get
            If Not IsNothing(Site) AndAlso Site.DesignMode Then Return Nothing
            If IsNothing(formBinder) Then formBinder = BindingWizard.Instance
            Return formBinder
        End Get
    End Property

    ''' <summary>
    ''' The wizard's component definition, which SetSelectedComponent both reads and adds to. It is
    ''' Nothing in design mode.
    ''' </summary>
    Protected ReadOnly Property Bindings() As GalvaVik.Designer.Cdf.ComponentDefinition
        Get
            If Not IsNothing(Site) AndAlso Site.DesignMode Then Return Nothing
            Return Binder.ComponentBinding
        End Get
    End Property

    Private _SelectedComponent As GalvaVik.Designer.Cdf.ComponentAttributeGroup
    Protected ReadOnly Property SelectedComponent() As GalvaVik.Designer.Cdf.ComponentAttributeGroup
        Get
            Return _SelectedComponent
        End Get
    End Property

    Private _SelectedComponentName As String
    Protected ReadOnly Property SelectedComponentName() As String
        Get
            Return _SelectedComponentName
        End Get
    End Property
    Private _SelectedComponentType As String
    Protected ReadOnly Property SelectedComponentType() As String
        Get
            Return _SelectedComponentType
        End Get
    End Property
    Private _SelectedComponentNode As BinderTreeNode
    Protected ReadOnly Property SelectedComponentNode() As BinderTreeNode
        Get
            Return _SelectedComponentNode
        End Get
    End Property

    ''' <summary>
    ''' True only for the root node whose own "Type" attribute equals "Page" ignoring case, so
    ''' "PAGE" also counts.
    ''' </summary>
    Protected ReadOnly Property IsSelectedComponentAPage() As Boolean
        Get
            If IsSelectedComponentTheRootNode Then
                Dim value As String = Bindings.GetSelfAttribute("Type", Nothing)
                Select Case BaseClasses.Utils.StringUtils.InvariantLCase(value)
                    Case BaseClasses.Utils.StringUtils.InvariantLCase("Page")
                        Return True
                End Select
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Any root that is not a page is treated as a user control.
    ''' </summary>
    Protected ReadOnly Property IsSelectedComponentAUserControl() As Boolean
        Get
            Return IsSelectedComponentTheRootNode AndAlso Not IsSelectedComponentAPage()
        End Get
    End Property
    Protected ReadOnly Property IsSelectedComponentAUseTag() As Boolean
        Get
            If IsSelectedComponentTheRootNode Then
                Return False
            ElseIf GalvaVik.Designer.CodeGenerator.ImlComponentFactory.IsUseTagOrAlias(SelectedComponentType) Then
                Return True
            End If
            ' Nothing converts to False here, so a non-root node whose type is not a use tag or
            ' alias yields False.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The root is recognised by a null type. SetSelectedComponent sets that both for a null node
    ''' and for a node with an empty TagType, so having no selection also reads as root.
    ''' </summary>
    Protected ReadOnly Property IsSelectedComponentTheRootNode() As Boolean
        Get
            Return IsNothing(SelectedComponentType)
        End Get
    End Property

    ''' <summary>
    ''' A non-root node with no group, for example an unnamed node, a non-bindable type or a lookup
    ''' that failed.
    ''' </summary>
    Protected ReadOnly Property IsSelectedComponentUnbound() As Boolean
        Get
            Return IsNothing(SelectedComponent) AndAlso Not IsSelectedComponentTheRootNode()
        End Get
    End Property
#End Region


#Region "Events"

#Region "Form Events"
    ''' <summary>
    ''' Fills the cache in stages and stops at the first stage that cannot go on. Each early exit
    ''' leaves _SelectedComponent as Nothing, so later code can rely on the Unbound and Root checks.
    ''' </summary>
    Private Sub SetSelectedComponent(ByVal node As BinderTreeNode)
        _SelectedComponentNode = node

        If IsNothing(node) Then
            _SelectedComponent = Nothing
            _SelectedComponentName = Nothing
            _SelectedComponentType = Nothing
            Exit Sub
        End If

        _SelectedComponentType = node.TagType
        ' An empty TagType marks the root, which is named "Self" and has no group of its own.
        If Len(SelectedComponentType) < 1 Then
            _SelectedComponentType = Nothing
            _SelectedComponentName = "Self"
            _SelectedComponent = Nothing
            Exit Sub
        End If

        _SelectedComponentName = node.NameParam
        ' Unnamed nodes keep their type but get no group, because groups are keyed by name.
        If Len(SelectedComponentName) < 1 Then
            _SelectedComponent = Nothing
            Exit Sub
        End If

        ' If the object is not bindable skip binding.
        If Not GalvaVik.Designer.BinderUtils.TagTypeIsBindable(SelectedComponentType) Then
            _SelectedComponent = Nothing
            Exit Sub
        End If

        ' Existing entries are fetched by name, and a missing entry is created only for a valid
        ' node.
        If Not Bindings.IsCompositorExisting(SelectedComponentName) Then
            ' if it is a valid binder node and the cbf entry for it also exists - do not create a new one.
            ' Only create cbf entries for the valid nodes in the binder tree
            If node.IsValid Then
                Dim newComponent As GalvaVik.Designer.Cdf.ComponentAttributeGroup
                Try
                    newComponent = New GalvaVik.Designer.Cdf.ComponentAttributeGroup(SelectedComponentName, SelectedComponentType)
                    Bindings.AddCompositor(SelectedComponentName, newComponent)
                    ' Marks the definition dirty and raises NodeBound with Me as sender so that
                    ' this pane's own handler skips it. An error in notifying is swallowed so the
                    ' new group is still kept, while an error in creating or adding it leaves
                    ' Nothing.
                    Binder.CbfIsDirty = True
                    Try
                        Dim btna As New BinderTreeNodeArgs(SelectedComponentNode)
                        Binder.OnNodeBound(Me, btna)
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                    newComponent = Nothing
                End Try

                _SelectedComponent = newComponent

            End If
        Else
            Try
                _SelectedComponent = Bindings.GetCompositor(SelectedComponentName, False)
            Catch ex As Exception
                _SelectedComponent = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' When detached, the pane drops the wizard and the tree. When attached, it clears formBinder
    ''' so Binder fetches the instance again, takes that instance's tree and refreshes the selection
    ''' at once.
    ''' </summary>
    Private Sub BaseBinderPane_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ParentChanged
        If Not IsNothing(Site) AndAlso Site.DesignMode Then Exit Sub

        If IsNothing(Parent) Then
            formBinder = Nothing
            treeBinderMain = Nothing
        Else
            formBinder = Nothing
            treeBinderMain = Binder.treeBinderMain
            OnSelectedComponentChanged(EventArgs.Empty)
        End If
    End Sub

    Private Sub treeBinderMain_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles treeBinderMain.BeforeSelect
        OnSelectedComponentChanging(EventArgs.Empty)
    End Sub
#End Region

#Region "Binder Tree Combo Events"
    Friend Delegate Sub SelectedComponentChangingEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Friend Event SelectedComponentChanging As SelectedComponentChangingEventHandler

    ''' <summary>
    ''' Raised before the tree changes selection so subscribers still see the old component, and the
    ''' cache is cleared afterwards. Locking on the wizard serialises this with the other selection
    ''' updates.
    ''' </summary>
    Protected Overridable Sub OnSelectedComponentChanging(ByVal e As EventArgs)
        SyncLock Binder
            RaiseEvent SelectedComponentChanging(Me, e)
            SetSelectedComponent(Nothing)
        End SyncLock
    End Sub

    Private Sub treeBinderMain_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeBinderMain.AfterSelect
        OnSelectedComponentChanged(EventArgs.Empty)
    End Sub

    Friend Delegate Sub SelectedComponentChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Friend Event SelectedComponentChanged As SelectedComponentChangedEventHandler

    ''' <summary>
    ''' Rebuilds the cache before raising the event, so handlers read the new selection.
    ''' </summary>
    Protected Overridable Sub OnSelectedComponentChanged(ByVal e As EventArgs)
        SyncLock Binder
            Dim n As BinderTreeNode = GetSelectedBinderTreeNode()
            SetSelectedComponent(n)

            RaiseEvent SelectedComponentChanged(Me, e)
        End SyncLock
    End Sub

    Private Function GetSelectedBinderTreeNode() As BinderTreeNode
        Dim bt As BinderTreeView = Binder.treeBinderMain
        GetSelectedBinderTreeNode = bt.SelectedNode
    End Function

#End Region

#Region "Mappings and SQL Events"
    ''' <summary>
    ''' Ignores its own notifications and those for other nodes, then rebuilds the cache for its
    ''' node, which picks up the group another pane created.
    ''' </summary>
    Private Sub formBinder_NodeBound(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.NodeBound
        If sender Is Me Then Exit Sub
        If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then Exit Sub
        SyncLock Binder
            SetSelectedComponent(btna.Node)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Clears the cache when its current node is unbound elsewhere.
    ''' </summary>
    Private Sub formBinder_NodeUnBound(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.NodeUnBound
        If sender Is Me Then Exit Sub
        If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then Exit Sub
        SyncLock Binder
            SetSelectedComponent(Nothing)
        End SyncLock
    End Sub
#End Region

#End Region


#Region "Methods"

    ''' <summary>
    ''' Empty hooks for derived panes to persist and restore their bindings.
    ''' </summary>
    Friend Overridable Sub SaveBindings()
    End Sub
    Friend Overridable Sub LoadBindings()
    End Sub

#Region "Save VS Dirty Flag Check helpers"
    ''' <summary>
    ''' XML snapshot of Bindings, held only between the pre-save and post-save calls.
    ''' </summary>
    Dim _PreSaveDirtyFlagCheck_originalCdfXml As String
    ''' <summary>
    ''' Enters a monitor that only PostSaveDirtyFlagCheck releases. A snapshot is taken only when
    ''' the definition is not already dirty, since otherwise the save is already known to be needed.
    ''' </summary>
    Protected Overridable Sub PreSaveDirtyFlagCheck()
        ' put monitor on the bindings
        Threading.Monitor.Enter(Bindings)
        If Not Binder.CbfIsDirty Then
            ' only save the xml and perform the dirty fblg check if the cbf is not already dirty.
            _PreSaveDirtyFlagCheck_originalCdfXml = Bindings.ToStrXml()
        Else
            ' In case _PreSaveDirtyFlagCheck_originalCdfXml had a value, let's make sure it is now set
            ' to nothing since this control's bindings have now been saved.
            _PreSaveDirtyFlagCheck_originalCdfXml = Nothing
        End If
    End Sub
    Protected Overridable Sub PostSaveDirtyFlagCheck()
        If Not Binder.CbfIsDirty Then
            Dim newValue As String = Bindings.ToStrXml()
            ' Any textual change in the XML since the snapshot marks the definition dirty. An
            ' unchanged save leaves the flag as it was.
            If _PreSaveDirtyFlagCheck_originalCdfXml <> newValue Then
                Binder.CbfIsDirty = True
            End If
        End If
        ' Be DLL friendly and clean up the string immediately.
        _PreSaveDirtyFlagCheck_originalCdfXml = Nothing
        ' Releases the monitor entered in PreSaveDirtyFlagCheck, which needs the same thread and
        ' the same Bindings instance.
        Threading.Monitor.Exit(Bindings)
    End Sub
#End Region
#End Region

End Class
End Namespace
