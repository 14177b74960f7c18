' Merges regenerated page markup into an existing page by parsing both with two ASPXParser
' instances and copying tags between the two parse trees. The region map holds one entry per
' control name, and each entry is a Hashtable of Boolean flags keyed by
' RegionChangeObject.ChangableRegions. For each control, UpdatedContentAfterMerge picks a
' whole-page, whole-panel or per-region copy. The Replace helpers all read ControlName, which is
' set from each map key inside that loop. Both parsers are disposed when the merge returns or
' throws, so each instance serves a single merge.
Imports GalvaVik.Parser
Imports GalvaVik.DesignerUI


Namespace Designer

    Friend Class PostReconfigCodeIntegrator

#Region "Constructor"

        ''' <summary>
        ''' Both parsers start empty and are filled only in UpdatedContentAfterMerge. _controlName
        ''' is left unset here and is assigned per key later.
        ''' </summary>
        Friend Sub New(ByVal currentFilePath As String, ByVal newContent As String, ByVal controlName As String, ByVal placeHolderName As String, ByVal regionToChange As Hashtable)

            _currentFilePath = currentFilePath
            _newContentafterXSLT = newContent
            _placeHolderName = placeHolderName
            _regionToChangePanelList = regionToChange
            _currentParser = New ASPXParser()
            _newContentParser = New ASPXParser()

        End Sub

#End Region

#Region "Public Function"

        ''' <summary>
        ''' This function replaces the current module with the new module by replacing
        ''' the corresponding selected bits from current module into new module of the same type.
        ''' This integration is not a one step integration.
        ''' Sometimes first the entire panel has to be replaced then the sub parts
        '''  in the panel can be done.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function UpdatedContentAfterMerge() As String

            Dim regions As String()
            Dim replaceCompletePanel As Boolean
            Dim changedRegion As Collections.Hashtable
            Try
                'Implementing Parser
                CurrentParser.ParseFile(CurrentFilePath)
                ' The current page is read from disk and the new markup from the string. Every
                ' later tag or region lookup runs against these two parse trees.
                NewContentParser.Parse(NewContent)

                ' When no control is listed, only the page-wide button region is synced, and the
                ' current page is returned re-serialised.
                If (RegionsToChangePanelList.Count <= 0) Then
                    Me.ReplaceCurrentPageButtons()
                    Return CurrentParser.ConvertToString()
                Else
                    ' Keys are copied into a sized array first, so the loop walks a fixed snapshot
                    ' of the key collection.
                    ReDim regions(RegionsToChangePanelList.Count - 1)
                    RegionsToChangePanelList.Keys.CopyTo(regions, 0)
                    For Each List As String In regions
                        ' Must be set before any helper runs, because every per-control helper
                        ' reads ControlName.
                        _controlName = List
                        ' Region flags are Booleans. A key missing from the inner table returns
                        ' Nothing, which CBool turns into False, so absent regions count as
                        ' unchanged.
                        changedRegion = CType(RegionsToChangePanelList.Item(List), Collections.Hashtable)
                        replaceCompletePanel = True
                        ' A control whose flags are all False is skipped entirely.
                        If changedRegion.ContainsValue(True) Then
                            ' EntirePage takes priority: the patched new content is returned at once, and any
                            ' remaining panels are not processed.
                            If CBool(changedRegion(RegionChangeObject.ChangableRegions.EntirePage)) Then
                                ReplaceFileWithNewContent()
                                Return NewContentParser.ConvertToString()
                            End If
                            ' A whole-panel swap already covers every sub-region, so the
                            ' per-region copies are turned off for this control.
                            If CBool(changedRegion(RegionChangeObject.ChangableRegions.EntirePanel)) Then
                                ReplaceCurrentPnlWithNewPnl()
                                ReplaceCurrentPageButtons()
                                replaceCompletePanel = False
                            End If
                            ' True here means the panel was not swapped whole. Each flagged region
                            ' is copied in the fixed order below. For example, PanelHeader and
                            ' DataViewArea set gives a header copy, then a data view copy. A
                            ' helper that finds its region missing swaps the whole panel, so the
                            ' regions after it act on the swapped panel.
                            If replaceCompletePanel = True Then
                                If CBool(changedRegion(RegionChangeObject.ChangableRegions.PanelHeader)) Then
                                    ReplaceCurrentPanelHeader()
                                End If
                                If CBool(changedRegion(RegionChangeObject.ChangableRegions.SearchFilter)) Then
                                    ReplaceCurrentSearch()
                                End If
                                If CBool(changedRegion(RegionChangeObject.ChangableRegions.DropDownFilter)) Then
                                    ReplaceCurrentDropDownFilter()
                                End If
                                If CBool(changedRegion(RegionChangeObject.ChangableRegions.ButtonPaginationBar)) Then
                                    ReplaceCurrentButtonBar()
                                End If
                                If CBool(changedRegion(RegionChangeObject.ChangableRegions.DataViewArea)) Then
                                    ReplaceCurrentDataViewArea()
                                End If
                            End If
                        End If


                    Next
                    ' Runs once after all controls, so the page buttons match the new content
                    ' whatever panels changed.
                    Me.ReplaceCurrentPageButtons()
                    Return CurrentParser.ConvertToString()
                End If
            Catch ex As Exception
                ' Rethrows with the original stack; the Finally block still disposes both parsers.
                Throw
            Finally
                CurrentParser.Dispose()
                NewContentParser.Dispose()
            End Try
        End Function

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Works in the opposite direction from the other helpers: the new content becomes the
        ''' result. Each GEN:TABLE tag, and then each GEN:RECORD tag, in the new content whose NAME
        ''' matches a tag id on the current page is overwritten with that current tag. The tag named
        ''' ControlName is excluded, so the reconfigured control keeps its new markup.
        ''' </summary>
        Private Sub ReplaceFileWithNewContent()
            Dim newContentTagList As ArrayList
            Dim currentContentTagList As ArrayList = Nothing
            Dim newTag As Tag
            Dim patchTag As Tag
            Dim matchingNmidAttr As String

            'Replace all tables which are not the main table
            newContentTagList = NewContentParser.GetTagByName("GEN:TABLE")
            For Each newTag In newContentTagList
                matchingNmidAttr = newTag.Attributes.Item("NAME").Value
                patchTag = CurrentParser.GetTagById(matchingNmidAttr)
                If Not patchTag Is Nothing Then
                    If Not matchingNmidAttr.Equals(ControlName) Then
                        newTag.Replace(patchTag)
                    End If
                End If
            Next

            'Now replace the main table
            newContentTagList = NewContentParser.GetTagByName("GEN:RECORD")
            For Each newTag In newContentTagList
                matchingNmidAttr = newTag.Attributes.Item("NAME").Value
                patchTag = CurrentParser.GetTagById(matchingNmidAttr)
                ' The empty Then branch leaves the tag alone when it is the reconfigured control
                ' or has no counterpart; otherwise it takes the current page's tag.
                If matchingNmidAttr.Equals(ControlName) OrElse patchTag Is Nothing Then
                Else
                    newTag.Replace(patchTag)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Replaces the current page's tag whose id is ControlName with the new content's tag of
        ''' the same id. If the current page has no such tag, the tag whose id is PlaceHolderName is
        ''' replaced instead. Nothing changes when either side is missing.
        ''' </summary>
        Private Sub ReplaceCurrentPnlWithNewPnl()

            Dim newTag As Tag
            Dim patchTag As Tag
            patchTag = CurrentParser.GetTagById(ControlName)

            If (patchTag Is Nothing) AndAlso (Not Me.PlaceHolderName Is Nothing) Then
                patchTag = CurrentParser.GetTagById(Me.PlaceHolderName)
            End If

            newTag = NewContentParser.GetTagById(ControlName)

            If Not newTag Is Nothing AndAlso Not patchTag Is Nothing Then
                patchTag.Replace(newTag)
            End If
        End Sub


        ''' <summary>
        ''' Replaces the current header with the new header
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReplaceCurrentPanelHeader()
            Dim newTag As ArrayList = Nothing
            Dim patchTag As ArrayList

            newTag = NewContentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.PanelHeader.ToString)
            patchTag = CurrentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.PanelHeader.ToString)

            ' If either page lacks this region for the control, a region-level copy has nothing to
            ' match, so the whole panel is swapped instead.
            If (newTag Is Nothing OrElse newTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            ElseIf (patchTag Is Nothing OrElse patchTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            Else
                ' The region is named by the enum member's name, for example "PanelHeader", and
                ' receives the new content's tag list.
                CurrentParser.ReplaceInRegion(ControlName, RegionChangeObject.ChangableRegions.PanelHeader.ToString(), newTag)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the current search box with the new search box
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReplaceCurrentSearch()
            Dim newTag As ArrayList = Nothing
            Dim patchTag As ArrayList

            newTag = NewContentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.SearchFilter.ToString)
            patchTag = CurrentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.SearchFilter.ToString)

            ' Same fallback as the panel header: a region missing on either side swaps the whole
            ' panel.
            If (newTag Is Nothing OrElse newTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            ElseIf (patchTag Is Nothing OrElse patchTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            Else
                ' Region name here is "SearchFilter".
                CurrentParser.ReplaceInRegion(ControlName, RegionChangeObject.ChangableRegions.SearchFilter.ToString(), newTag)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the current dropdown filter with the new search box
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReplaceCurrentDropDownFilter()
            Dim newTag As ArrayList = Nothing
            Dim patchTag As ArrayList

            newTag = NewContentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.DropDownFilter.ToString)
            patchTag = CurrentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.DropDownFilter.ToString)

            ' A region missing on either page swaps the whole panel instead.
            If (newTag Is Nothing OrElse newTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            ElseIf (patchTag Is Nothing OrElse patchTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            Else
                CurrentParser.ReplaceInRegion(ControlName, RegionChangeObject.ChangableRegions.DropDownFilter.ToString(), newTag)
            End If
        End Sub

        ''' <summary>
        ''' Replaces the current button and pagination bar with the new button and pagination bar
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReplaceCurrentButtonBar()
            Dim newTag As ArrayList = Nothing
            Dim patchTag As ArrayList

            newTag = NewContentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.ButtonPaginationBar.ToString)
            patchTag = CurrentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.ButtonPaginationBar.ToString)

            ' A region missing on either page swaps the whole panel instead.
            If (newTag Is Nothing OrElse newTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            ElseIf (patchTag Is Nothing OrElse patchTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            Else
                CurrentParser.ReplaceInRegion(ControlName, RegionChangeObject.ChangableRegions.ButtonPaginationBar.ToString(), newTag)
            End If

        End Sub

        ''' <summary>
        ''' Replaces the current dataview area with the new dataview area
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReplaceCurrentDataViewArea()
            Dim newTag As ArrayList = Nothing
            Dim patchTag As ArrayList

            newTag = NewContentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.DataViewArea.ToString)
            patchTag = CurrentParser.GetContent(ControlName, RegionChangeObject.ChangableRegions.DataViewArea.ToString)

            ' A region missing on either page swaps the whole panel instead.
            If (newTag Is Nothing OrElse newTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            ElseIf (patchTag Is Nothing OrElse patchTag.Count <= 0) Then
                ReplaceCurrentPnlWithNewPnl()
            Else
                CurrentParser.ReplaceInRegion(ControlName, RegionChangeObject.ChangableRegions.DataViewArea.ToString(), newTag)
            End If
        End Sub

        ''' <summary>
        ''' Page buttons are looked up with Nothing as the control name, so this region is page-wide
        ''' rather than per panel. It returns at once if the new content has no buttons, and
        ''' replaces the region if the current page has one. Otherwise it calls Regionize and looks
        ''' again. If the region is still missing, the new buttons are inserted under the first FORM
        ''' tag, or under the root when the page has no form.
        ''' </summary>
        Private Sub ReplaceCurrentPageButtons()
            Dim newTag As ArrayList = Nothing

            newTag = NewContentParser.GetContent(Nothing, RegionChangeObject.ChangableRegions.PageButtons.ToString)

            If (newTag Is Nothing OrElse newTag.Count <= 0) Then
                Return
            End If

            Dim patchTag As ArrayList = CurrentParser.GetContent(Nothing, RegionChangeObject.ChangableRegions.PageButtons.ToString)

            If (patchTag IsNot Nothing AndAlso patchTag.Count > 0) Then
                CurrentParser.ReplaceInRegion(Nothing, RegionChangeObject.ChangableRegions.PageButtons.ToString(), newTag)
                Return
            End If

            ' The region may only be found once the current page has been regionized, so the
            ' lookup is repeated afterwards.
            CurrentParser.Regionize()

            patchTag = CurrentParser.GetContent(Nothing, RegionChangeObject.ChangableRegions.PageButtons.ToString)

            If (patchTag Is Nothing OrElse patchTag.Count <= 0) Then
                Dim form As ArrayList = CurrentParser.GetTagByName("FORM")

                If (form IsNot Nothing AndAlso form.Count > 0) Then
                    CurrentParser.Insert(CType(form(0), Tag), newTag, False)
                Else
                    CurrentParser.Insert(CType(CurrentParser.GetRoot(), Tag), newTag, False)
                End If

            Else
                CurrentParser.ReplaceInRegion(Nothing, RegionChangeObject.ChangableRegions.PageButtons.ToString(), newTag)
            End If
        End Sub

#End Region

#Region "Private properties"

        Private ReadOnly Property CurrentFilePath As String
            Get
                Return _currentFilePath
            End Get
        End Property

        ''' <summary>
        ''' A raw markup string for NewContentParser.Parse, not a file path.
        ''' </summary>
        Private ReadOnly Property NewContent As String
            Get
                Return _newContentafterXSLT
            End Get
        End Property

        ''' <summary>
        ''' Changes on each loop pass in UpdatedContentAfterMerge and is Nothing before the first
        ''' pass.
        ''' </summary>
        Private ReadOnly Property ControlName As String
            Get
                Return _controlName
            End Get
        End Property

        ''' <summary>
        ''' May be Nothing; ReplaceCurrentPnlWithNewPnl then has no fallback tag to replace.
        ''' </summary>
        Private ReadOnly Property PlaceHolderName As String
            Get
                Return _placeHolderName
            End Get
        End Property

        Private ReadOnly Property RegionsToChangePanelList As Collections.Hashtable
            Get
                Return _regionToChangePanelList
            End Get
        End Property

        Private Property CurrentParser() As ASPXParser
            Get
                Return _currentParser
            End Get
            Set(ByVal value As ASPXParser)
                _currentParser = value
            End Set
        End Property

        Private Property NewContentParser() As ASPXParser
            Get
                Return _newContentParser
            End Get
            Set(ByVal value As ASPXParser)
                _newContentParser = value
            End Set
        End Property

#End Region

#Region "Private class member variables"
        Private _currentFilePath As String
        Private _newContentafterXSLT As String
        Private _controlName As String
        Private _placeHolderName As String
        Private _regionToChangePanelList As Collections.Hashtable
        Private _currentParser As ASPXParser
        Private _newContentParser As ASPXParser
#End Region
    End Class

End Namespace
