''' <summary>
''' Abstract toolbox page that builds its tree view lazily through InitializeTreeView. RefreshTab
''' stores the block editor and, when a rebuild is pending, captures the device size. It then
''' rebuilds at once if this page is the selected tab, or leaves the rebuild pending for the first
''' click on the page. ResetOnNextVisit marks a rebuild as pending. Subclasses build the tree and
''' handle drops. IncludeForDevice, MarkForDeviceCompatibility and GrayOutChildNodes test each
''' node's "parent:text" key against fixed lists and the captured device size.
''' </summary>
Friend MustInherit Class BaseToolBoxTab
    Inherits Global.ComponentFactory.Krypton.Navigator.KryptonPage

    Friend WithEvents trFields As System.Windows.Forms.TreeView
    Private _bEditor As GalvaVik.DesignerUI.BlockEditor
    Private _DeviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum

    ''' <summary>
    ''' Starts True, so the first click or refresh after construction builds the tree. It is cleared
    ''' after each build and set again by ResetOnNextVisit, or by RefreshTab when the page is not
    ''' selected.
    ''' </summary>
    Private _resetOnNextVisit As Boolean = True

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' A click builds the tree only while a rebuild is pending, so repeated clicks don't rebuild
    ''' it.
    ''' </summary>
    Private Sub Me_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
        If _resetOnNextVisit Then
            InitializeTreeView()
            _resetOnNextVisit = False
        End If
    End Sub

    Protected MustOverride Sub InitializeTreeView()

    Public MustOverride Function GetHTMLToInsert(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As String

    Public MustOverride Function Drop(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As DesignerUI.UpdateForDrop

    ''' <summary>
    ''' Commits pending edits in the block editor of the main form's current page, not the editor
    ''' stored by RefreshTab, whenever the field tree gains focus.
    ''' </summary>
    Private Sub trFields_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles trFields.GotFocus
        GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CommitChanges()
    End Sub

    Private Sub FieldValueTab_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        'scrollbars don't refresh properly when rendered on a mobile device set to 240X320 pixels
        Me.AutoScroll = False
        Me.AutoScroll = True
    End Sub

    Public ReadOnly Property BEditor() As GalvaVik.DesignerUI.BlockEditor
        Get
            Return _bEditor
        End Get
    End Property

    Public ReadOnly Property GetDeviceSize() As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum
        Get
            Return _DeviceSize
        End Get
    End Property

    ''' <summary>
    ''' The editor is stored on every call, but the device size and tree change only while a rebuild
    ''' is pending. After a build, a caller must call ResetOnNextVisit first to get another one.
    ''' </summary>
    Friend Sub RefreshTab(ByVal blockEditor As GalvaVik.DesignerUI.BlockEditor)
        _bEditor = blockEditor
        If Not _resetOnNextVisit Then
            Return
        End If

        ' The device size comes from the main form's current page editor rather than the
        ' blockEditor argument. Because it is captured only here, GetDeviceSize keeps its value
        ' between pending refreshes.
        _DeviceSize = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize

        If _bEditor.TabControl1.SelectedPage Is Me Then
            InitializeTreeView()
            _resetOnNextVisit = False
        Else
            _resetOnNextVisit = True 'setting the reset flag for the next time the tab is clicked.
        End If
    End Sub

    Friend Sub ResetOnNextVisit()
        _resetOnNextVisit = True
    End Sub


    ''' <summary>
    ''' On a Large target, returns True when the key is in the list for the panel type, and False
    ''' for unlisted keys or unknown panel types. On any other target, returns True if this tab's
    ''' captured size is Large, and otherwise returns True unless the key is in the Ajax list.
    ''' </summary>
    Protected Function IncludeForDevice(ByVal panelType As String, ByVal parentNodeText As String, ByRef node As TreeNode, ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum) As Boolean
        Static lstrUnsupportedItemsAjaxOn As String = ";pagebuttons:menu;pagebuttons:edit;pagebuttons:delete;rowbuttons:menu;"
        Static lstrUnsupportedItemsForNewOne As String = ";pagebuttons:menu;pagebuttons:cancel;pagebuttons:save;pagebuttons:save and new;"
        Static lstrUnsupportedItemsForEditOne As String = ";pagebuttons:menu;pagebuttons:cancel;pagebuttons:save;"
        Static lstrUnsupportedItemsForShowOne As String = ";pagebuttons:menu;pagebuttons:cancel;pagebuttons:delete;pagebuttons:edit;rowbuttons:menu;"
        Static lstrUnsupportedItemsForShowMultiple As String = ";rowbuttons:menu;buttons:new;buttons:refresh;buttons:reset;buttons:pdf report;buttons:word report;buttons:export to excel;buttons:export to csv;buttons:import;"
        Static lstrUnsupportedItemsForSecurity As String = ";pagebuttons:menu;pagebuttons:cancel;pagebuttons:save;"

        Dim lstrTreeViewNodeName As String
        lstrTreeViewNodeName = parentNodeText & ":"
        lstrTreeViewNodeName = lstrTreeViewNodeName & node.Text
        ' The key is the lower-cased "parent:text" wrapped in semicolons: parent "PageButtons" and
        ' node "Save" give ";pagebuttons:save;". This matches the save entry but not "save and
        ' new", because the closing semicolon must match too.
        lstrTreeViewNodeName = ";" & lstrTreeViewNodeName.ToLowerInvariant() & ";"
        Select Case deviceSize
            Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large
                ' Panel types are matched case-sensitively by exact text, except security panels,
                ' which match on "\Security\" anywhere in the panel type.
                If panelType = "Add One Record" Then
                    If lstrUnsupportedItemsForNewOne.IndexOf(lstrTreeViewNodeName) >= 0 Then
                        Return True
                    End If
                ElseIf panelType = "Edit One Record" Then
                    If lstrUnsupportedItemsForEditOne.IndexOf(lstrTreeViewNodeName) >= 0 Then
                        Return True
                    End If
                ElseIf panelType = "Show One Record" Then
                    If lstrUnsupportedItemsForShowOne.IndexOf(lstrTreeViewNodeName) >= 0 Then
                        Return True
                    End If
                ElseIf panelType = "Show Multiple Records" OrElse _
                       panelType = "Show Gallery" Then
                    If lstrUnsupportedItemsForShowMultiple.IndexOf(lstrTreeViewNodeName) >= 0 Then
                        Return True
                    End If
                ElseIf (panelType.IndexOf("\Security\") >= 0) Then
                    If lstrUnsupportedItemsForSecurity.IndexOf(lstrTreeViewNodeName) >= 0 Then
                        Return True
                    End If
                End If
            Case Else
                If Me.GetDeviceSize = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large Then
                    Return True
                End If
                If lstrUnsupportedItemsAjaxOn.IndexOf(lstrTreeViewNodeName) >= 0 Then
                    Return False
                Else
                    Return True
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Only ever sets a node's colour to gray and never restores it, so a node grayed earlier stays
    ''' gray.
    ''' </summary>
    Protected Sub MarkForDeviceCompatibility(ByVal parentNodeText As String, ByRef node As TreeNode, ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)
        Static lstrMobileWhiteList As String = _
            ";ajax:calendar extender;" & _
            "ajax:drag panel;" & _
                    "ajax:dropdown extender;" & _
                    "ajax:hover menu;" & _
                    "ajax:numeric updown;" & _
                    "ajax:popup extender;" & _
                    "ajax:tabs;" & _
                    "ajax:validator callout;" & _
                    "aspx:wizard;" & _
                    "rowbuttons:toggle all checkbox;" & _
                    "rowbuttons:row selection checkbox;" & _
                    "rowbuttons:expand collapse row;" & _
                    "rowbuttons:update panels;" & _
                    "rowbuttons:view record;" & _
                    "rowbuttons:edit record;" & _
                    "rowbuttons:copy record;" & _
                    "rowbuttons:delete record;" & _
                    "buttons:copy;" & _
                    "buttons:add button;" & _
                    "buttons:pdf report;" & _
                    "buttons:word report;" & _
                    "buttons:export to excel;" & _
                    "buttons:export to csv;" & _
                    "buttons:import;" & _
                    "buttons:edit;" & _
                    "buttons:delete;" & _
                    "thirdparty:report display button;" & _
                    ":workflow for...;"

        Static lstrUnsupportedItemsForMobileForSecurity As String = ";pagebuttons:menu;pagebuttons:edit;pagebuttons:delete;rowbuttons:menu;"

        Dim lfltEnabled As Boolean = True
        Dim lstrTreeViewNodeName As String
        Dim lstrWhiteList As String = lstrMobileWhiteList
        Dim lstrBlackList As String = lstrUnsupportedItemsForMobileForSecurity

        ' For a component definition whose Type attribute is "Master", the accordion entry is
        ' appended to the local copies of both lists, leaving the static strings unchanged.
        If Not GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage Is Nothing AndAlso Not GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor Is Nothing AndAlso Not GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef Is Nothing AndAlso Not GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef Is Nothing AndAlso GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef.GetSelfAttribute("Type", Nothing) = "Master" Then
            lstrWhiteList = lstrWhiteList & "ajax:accordion;"
            lstrBlackList = lstrBlackList & "ajax:accordion;"
        End If


        lstrTreeViewNodeName = parentNodeText & ":"
        lstrTreeViewNodeName = lstrTreeViewNodeName & node.Text
        lstrTreeViewNodeName = ";" & lstrTreeViewNodeName.ToLowerInvariant() & ";"
        ' Nodes are grayed as follows: if the target and the tab are both Large, whitelisted items
        ' are grayed. If exactly one of them is Large, every node is grayed. Otherwise only
        ' blacklisted items are grayed.
        Select Case deviceSize
            Case GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large 'Disable the Mobile items
                If Me.GetDeviceSize = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large Then
                    If lstrWhiteList.IndexOf(lstrTreeViewNodeName) >= 0 Then
                        lfltEnabled = False
                    End If
                Else
                    lfltEnabled = False
                End If
            Case Else
                If Me.GetDeviceSize = GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large Then
                    lfltEnabled = False
                Else
                    'Blacklisted mobile items
                    If lstrBlackList.IndexOf(lstrTreeViewNodeName) >= 0 Then
                        lfltEnabled = False
                    End If
                End If
        End Select
        If Not lfltEnabled Then
            node.ForeColor = Drawing.Color.Gray
        End If
    End Sub
    ''' <summary>
    ''' Propagates gray downward: a child is grayed when its parent is gray, before the method
    ''' recurses into it, so one gray node grays its whole subtree. A non-gray node leaves its
    ''' children's colours unchanged but still descends into them.
    ''' </summary>
    Protected Sub GrayOutChildNodes(ByVal parentNode As TreeNode)
        Dim lobjCurrentNode As TreeNode
        If parentNode Is Nothing Then
            Return
        End If

        For Each lobjCurrentNode In parentNode.Nodes
            If parentNode.ForeColor = Drawing.Color.Gray Then
                lobjCurrentNode.ForeColor = Drawing.Color.Gray
            End If
            Me.GrayOutChildNodes(lobjCurrentNode)
        Next

    End Sub

End Class
