' Gives a tab-control-like surface whose properties and methods forward to the tab strip of the
' main form (MainForm.Instance.objMainTabControl.tabctrlTabs). When the form, its tab control or
' the strip is not available yet, most members fall back to local backing fields or return neutral
' values, so each member walks that Nothing chain before touching the real control. The nested
' MyTabPages and MyControl classes forward collection operations the same way. Only pages named
' "tabpageDesignAndPreview" and "tabpageLayoutSource" are treated as this control's pages: they
' map to indexes 0 and 1 and are the only ones counted or listed.
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
    Friend Class PagePropertiesPageVirtualTC

        Friend Event SelectionChanged As SelectionChangedEventHandler

        ''' <summary>
        ''' Control and TabPages are Shared, so each new instance replaces the helper objects seen
        ''' by every instance.
        ''' </summary>
        Friend Sub New()
            Control = New MyControl()
            TabPages = New MyTabPages()
        End Sub

        ''' <summary>
        ''' When the main strip's selected tab is the design-and-preview page, the live SelectedTab
        ''' of the strip is returned. Otherwise the cached _selectedTab is returned, and it is
        ''' filled with the design-and-preview page the first time it is empty. Any exception makes
        ''' the getter return Nothing.
        ''' </summary>
        Friend Property SelectedTab() As Crownwood.DotNetMagic.Controls.TabPage
            Get
                Try
                    If Not MainForm.Instance Is Nothing AndAlso _
                       Not MainForm.Instance.objMainTabControl Is Nothing AndAlso _
                       Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing AndAlso _
                       MainForm.Instance.objMainTabControl.GetSelectedTab() Is MainForm.Instance.objMainTabControl.tabPageDesignAndPreview Then
                        ' A disposed StartFocus control is reset to Nothing so later focus
                        ' handling does not reach a control that no longer exists.
                        If Not MainForm.Instance.objMainTabControl.GetSelectedTab().StartFocus Is Nothing Then 'Make sure to start focus object is not already disposed.
                            If MainForm.Instance.objMainTabControl.GetSelectedTab().StartFocus.IsDisposed() Then
                                MainForm.Instance.objMainTabControl.GetSelectedTab().StartFocus = Nothing
                            End If
                        End If
                        Return MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab
                    Else
                        ' The cache is filled only while empty. Once it is set here or through the
                        ' setter, the same page is returned until the setter changes it.
                        If _selectedTab Is Nothing Then
                            If Not MainForm.Instance Is Nothing Then
                                If Not MainForm.Instance.objMainTabControl Is Nothing Then
                                    If Not MainForm.Instance.objMainTabControl.tabPageDesignAndPreview Is Nothing Then
                                        ' tabctrlTabs is read here without its own Nothing check;
                                        ' if that throws, the outer Catch leads to the Nothing
                                        ' return.
                                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab Is Nothing Then
                                            If Not MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus Is Nothing Then
                                                If MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus.IsDisposed Then
                                                    'user can delete the selected page manually, so look out for such problems.
                                                    MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus = Nothing
                                                End If
                                            End If
                                        End If
                                        ' This runs whether or not the StartFocus cleanup above
                                        ' happened, so the design-and-preview page becomes the
                                        ' fallback whenever the strip is not showing it.
                                        _selectedTab = MainForm.Instance.objMainTabControl.tabPageDesignAndPreview
                                    End If
                                End If
                            End If
                        End If

                        Return _selectedTab
                    End If
                Catch ex As Exception

                End Try
                ' Reached only after an exception has been swallowed by the Catch above.
                Return Nothing
            End Get
            Set(ByVal value As Crownwood.DotNetMagic.Controls.TabPage)
                ' The setter only updates the cache and does not change the real strip's
                ' selection. The getter ignores the cache while design-and-preview is selected.
                _selectedTab = value
            End Set
        End Property

        Private _allowDrop As Boolean = False
        ''' <summary>
        ''' Prefers the live strip value and uses the local field only when the chain is missing.
        ''' For example, setting True before the main form exists stores True, and the getter
        ''' returns True until the strip exists, then reports the strip's own value.
        ''' </summary>
        Friend Property AllowDrop() As Boolean
            Get
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            Return MainForm.Instance.objMainTabControl.tabctrlTabs.AllowDrop
                        End If
                    End If
                End If
                Return _allowDrop
            End Get
            Set(ByVal value As Boolean)
                _allowDrop = value
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            MainForm.Instance.objMainTabControl.tabctrlTabs.AllowDrop = value
                        End If
                    End If
                End If
            End Set
        End Property

        Private _allowDragReorder As Boolean = False
        ''' <summary>
        ''' Same forwarding pattern as AllowDrop: the value is stored locally and pushed to the
        ''' strip when it exists.
        ''' </summary>
        Friend Property AllowDragReorder() As Boolean
            Get
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            Return MainForm.Instance.objMainTabControl.tabctrlTabs.AllowDragReorder
                        End If
                    End If
                End If
                Return _allowDragReorder
            End Get
            Set(ByVal value As Boolean)
                _allowDragReorder = value
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            MainForm.Instance.objMainTabControl.tabctrlTabs.AllowDragReorder = value
                        End If
                    End If
                End If
            End Set
        End Property

        Private _boldSelectedpage As Boolean = False
        ''' <summary>
        ''' Same forwarding pattern as AllowDrop, applied to the strip's BoldSelectedPage.
        ''' </summary>
        Friend Property BoldSelectedPage() As Boolean
            Get
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            Return MainForm.Instance.objMainTabControl.tabctrlTabs.BoldSelectedPage
                        End If
                    End If
                End If
                Return _boldSelectedpage
            End Get
            Set(ByVal value As Boolean)
                _boldSelectedpage = value
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            MainForm.Instance.objMainTabControl.tabctrlTabs.BoldSelectedPage = value
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Suspends layout on objMainTabControl itself, not on the inner strip. Without a main form
        ''' or tab control it does nothing, so it should be paired with a ResumeLayout call.
        ''' </summary>
        Friend Sub SuspendLayout()
            If Not MainForm.Instance Is Nothing Then
                If Not MainForm.Instance.objMainTabControl Is Nothing Then
                    MainForm.Instance.objMainTabControl.SuspendLayout()
                End If
            End If
        End Sub

        Friend Sub ResumeLayout()
            If Not MainForm.Instance Is Nothing Then
                If Not MainForm.Instance.objMainTabControl Is Nothing Then
                    MainForm.Instance.objMainTabControl.ResumeLayout()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Passes performLayout through unchanged to the main tab control.
        ''' </summary>
        Friend Sub ResumeLayout(ByVal performLayout As Boolean)

            If Not MainForm.Instance Is Nothing Then
                If Not MainForm.Instance.objMainTabControl Is Nothing Then
                    MainForm.Instance.objMainTabControl.ResumeLayout(performLayout)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Dock and Name are kept only locally and are never forwarded to the main form.
        ''' </summary>
        Private _dock As System.Windows.Forms.DockStyle
        Friend Property Dock() As System.Windows.Forms.DockStyle
            Get
                Return _dock
            End Get
            Set(ByVal value As System.Windows.Forms.DockStyle)
                _dock = value
            End Set
        End Property

        Private _name As String
        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property
        Private _selectedIndex As Integer = 0
        ''' <summary>
        ''' Maps the live selection by page name: design-and-preview gives 0 and layout-source gives
        ''' 1. Any other selected tab, or a missing chain, returns the last value stored by the
        ''' setter.
        ''' </summary>
        Friend Property SelectedIndex() As Integer
            Get
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            If Not MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab Is Nothing AndAlso MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab.Name = "tabpageDesignAndPreview" Then
                                Return 0
                            ElseIf Not MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab Is Nothing AndAlso MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedTab.Name = "tabpageLayoutSource" Then
                                Return 1
                            End If
                        End If
                    End If
                End If

                Return _selectedIndex
            End Get
            Set(ByVal value As Integer)
                ' The stored value is recorded first, so the getter can return it even if no
                ' matching page is found below.
                _selectedIndex = value
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            ' cnt tracks the real position among all tab pages, which can differ
                            ' from the 0/1 index. For example, with tabs [start page,
                            ' tabpageDesignAndPreview, tabpageLayoutSource], value 1 matches at
                            ' cnt = 2, so the strip's SelectedIndex becomes 2. Values other than 0
                            ' and 1 select nothing.
                            Dim cnt As Integer = 0
                            Try
                                For Each tP As Crownwood.DotNetMagic.Controls.TabPage In MainForm.Instance.objMainTabControl.tabctrlTabs.TabPages
                                    If value = 0 AndAlso tP.Name = "tabpageDesignAndPreview" Then
                                        If Not tP Is Nothing Then
                                            If Not tP.StartFocus Is Nothing Then 'Make sure to start focus object is not already disposed.
                                                If tP.StartFocus.IsDisposed() Then
                                                    tP.StartFocus = Nothing
                                                End If
                                            End If
                                        End If

                                        ' Exit For stops at the first page whose name matches.
                                        MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedIndex = cnt
                                        Exit For
                                    ElseIf value = 1 AndAlso tP.Name = "tabpageLayoutSource" Then
                                        ' The layout-source page gets no StartFocus cleanup before
                                        ' it is selected.
                                        MainForm.Instance.objMainTabControl.tabctrlTabs.SelectedIndex = cnt
                                        Exit For
                                    End If
                                    cnt += 1
                                Next
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                End If

            End Set
        End Property

        ''' <summary>
        ''' Forwards tab-page collection calls to the main strip. Count and TabPagesCollection look
        ''' only at the two named pages.
        ''' </summary>
        Friend Class MyTabPages

            ''' <summary>
            ''' Returns early if there is no main form or tab control. Otherwise it appends each
            ''' page in array order through the strip's Controls collection.
            ''' </summary>
            Friend Sub AddRange(ByVal tPages As Crownwood.DotNetMagic.Controls.TabPage())
                If MainForm.Instance Is Nothing Then Return
                If MainForm.Instance.objMainTabControl Is Nothing Then Return

                For Each tp As Crownwood.DotNetMagic.Controls.TabPage In tPages
                    MainForm.Instance.objMainTabControl.tabctrlTabs.Controls.Add(tp)
                Next
            End Sub

            ''' <summary>
            ''' Returns False when the chain is missing.
            ''' </summary>
            Friend Function Contains(ByVal tP As Crownwood.DotNetMagic.Controls.TabPage) As Boolean
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            Return MainForm.Instance.objMainTabControl.tabctrlTabs.TabPages.Contains(tP)
                        End If
                    End If
                End If
                Return False
            End Function

            ''' <summary>
            ''' When the start page is present, position counts from the tab after it, so the real
            ''' insert index is position + 1. For example, with 3 controls and position 1 the page
            ''' goes to index 2, and position 3 is ignored. Without the start page, any position up
            ''' to the control count is accepted, including an append at the end. Out-of-range
            ''' positions are ignored without an error.
            ''' </summary>
            Friend Sub Insert(ByVal position As Integer, ByVal tP As Crownwood.DotNetMagic.Controls.TabPage)
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            'This is to handle if the start page is the first tab always. In such a case, need to move over by one, before inserting,
                            'since the start page is always the first tab.
                            If MainForm.Instance.objMainTabControl.tabctrlTabs.TabPages.Contains(MainForm.Instance.objMainTabControl.tabpageStartPage) Then
                                If position < MainForm.Instance.objMainTabControl.tabctrlTabs.Controls.Count Then
                                    MainForm.Instance.objMainTabControl.tabctrlTabs.TabPages.Insert(position + 1, tP)
                                End If
                            Else
                                If position <= MainForm.Instance.objMainTabControl.tabctrlTabs.Controls.Count Then
                                    MainForm.Instance.objMainTabControl.tabctrlTabs.TabPages.Insert(position, tP)
                                End If
                            End If
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Does nothing when the chain is missing.
            ''' </summary>
            Friend Sub Remove(ByVal tP As Crownwood.DotNetMagic.Controls.TabPage)
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            MainForm.Instance.objMainTabControl.tabctrlTabs.TabPages.Remove(tP)
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Counts only the design-and-preview and layout-source pages. For example, [start
            ''' page, tabpageDesignAndPreview, tabpageLayoutSource, an added page] gives 2. Without
            ''' the strip the count is 0.
            ''' </summary>
            Friend Function Count() As Integer
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            'Only the Design&Preview and Layout & Source tabs are counted. Counting every tab page gives a wrong count
                            'when one of the pre-defined pages is selected and another added tab is closed, so the selected tab
                            'would be set to Design&Preview instead of the remaining added tab.
                            Dim cnt As Integer = 0

                            For Each tp As Crownwood.DotNetMagic.Controls.TabPage In MainForm.Instance.objMainTabControl.tabctrlTabs.TabPages
                                If tp.Name = "tabpageDesignAndPreview" OrElse tp.Name = "tabpageLayoutSource" Then
                                    cnt += 1
                                End If
                            Next

                            Return cnt

                        End If
                    End If
                End If
                Return 0
            End Function

            ''' <summary>
            ''' Builds a new array with only the two named pages, in tab order. The array is empty
            ''' when the chain is missing or neither page is present.
            ''' </summary>
            Friend Function TabPagesCollection() As Crownwood.DotNetMagic.Controls.TabPage()
                Dim tp As New List(Of Crownwood.DotNetMagic.Controls.TabPage)
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            For Each tPage As Crownwood.DotNetMagic.Controls.TabPage In MainForm.Instance.objMainTabControl.tabctrlTabs.TabPages
                                If tPage.Name = "tabpageDesignAndPreview" OrElse tPage.Name = "tabpageLayoutSource" Then
                                    tp.Add(tPage)
                                End If
                            Next
                        End If
                    End If
                End If
                Return tp.ToArray()
            End Function

        End Class

        ''' <summary>
        ''' Shared instance, assigned by every constructor call.
        ''' </summary>
        Friend Shared Control As MyControl
        Friend Class MyControl

            ''' <summary>
            ''' Adds to the strip's Controls collection. Without a main form or tab control the page
            ''' is not added.
            ''' </summary>
            Friend Sub Add(ByVal tabP As Crownwood.DotNetMagic.Controls.TabPage)
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        MainForm.Instance.objMainTabControl.tabctrlTabs.Controls.Add(tabP)
                    End If
                End If
            End Sub

        End Class

        ''' <summary>
        ''' Cache that the SelectedTab getter uses when design-and-preview is not the live
        ''' selection.
        ''' </summary>
        Private _selectedTab As Crownwood.DotNetMagic.Controls.TabPage
        Friend Shared TabPages As MyTabPages

        ''' <summary>
        ''' Handlers receive the tab control and the page that became selected.
        ''' </summary>
        Friend Delegate Sub SelectionChangedEventHandler(ByVal sender As Crownwood.DotNetMagic.Controls.TabControl, ByVal newPage As Crownwood.DotNetMagic.Controls.TabPage)

        ''' <summary>
        ''' Has no backing field. The getter returns True when the chain is missing, and the setter
        ''' drops the value in that case.
        ''' </summary>
        Friend Property TextTips() As Boolean
            Get
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            Return MainForm.Instance.objMainTabControl.tabctrlTabs.TextTips
                        End If
                    End If
                End If
                Return True
            End Get
            Set(ByVal value As Boolean)
                If Not MainForm.Instance Is Nothing Then
                    If Not MainForm.Instance.objMainTabControl Is Nothing Then
                        If Not MainForm.Instance.objMainTabControl.tabctrlTabs Is Nothing Then
                            MainForm.Instance.objMainTabControl.tabctrlTabs.TextTips = value
                        End If
                    End If
                End If
            End Set
        End Property
    End Class
End Namespace
