' Rebuilds the panel's page-total and grand-total controls from the field rows in pnlFieldRows
' when the step is validated. Each section runs only if its IfHas check passes. Outside a gallery
' it produces one control per row, with blank placeholders for unchecked rows. For a "Show
' Gallery" panel, it produces blank padding cells followed by the checked totals only. The
' resulting arrays and Has flags are written onto the wizard's current panel control.
#Region " Imports "

Imports GalvaVik.Designer
#End Region

Namespace DesignerUI
    Friend Class ConfigureWizardTotalsStep
        Inherits TotalsStep

#Region " Properties "

        Private ReadOnly Property ConfigureWizard() As ConfigureWizard
            Get
                Return CType(Me.CurrentWizard, ConfigureWizard)
            End Get
        End Property
#End Region

#Region " Public Methods "

        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            MyBase.OnShowStep(e)
            InitializeUI()
            Me.LastRefreshedPanelStyle = Me.ConfigureWizard.CurrentPanelStyle
        End Sub
#End Region

#Region "Control Variables"
        Friend Property LastRefreshedPanelStyle() As String = ""
#End Region

#Region "Public Methods"
        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            ' Base validation runs before the panel-style check and before the totals are rebuilt.
            MyBase.OnValidateStep(e)
            Try
                If Not Me.ConfigureWizard.CurrentPanelStyle = Me.LastRefreshedPanelStyle Then
                    InitializeUI()
                End If

                Me.LastRefreshedPanelStyle = Me.ConfigureWizard.CurrentPanelStyle

                Dim curPanel As PanelControl = Me.ConfigureWizard.CurrentPanelControl

                Dim ptColl As New ArrayList
                Dim gtColl As New ArrayList

                ' The padding count is shared by both sections, and the grand-total section resets
                ' it before use.
                Dim fillCell As Integer = 0

                'for grid layout add pagetotal controls
                If IfHasPageTotals() Then

                    Dim ptCount As Integer = 0

                    If curPanel.PanelType = "Show Gallery" Then
                        For Each row As TotalsStep.TotalsRow In Me.pnlFieldRows.Controls
                            If row.PageTotalChecked Then
                                ptCount = ptCount + 1
                            End If
                        Next
                        ' Number of blank cells placed ahead of the totals in a gallery. With
                        ' ColumnSpan 2, NumberOfColumns 3 and two checked rows, the result is 2*3
                        ' + 3 - (2 + 2 + 1) = 4. A result of zero or less adds no padding.
                        fillCell = (curPanel.ColumnSpan * curPanel.NumberOfColumns) + curPanel.NumberOfColumns - (ptCount + curPanel.ColumnSpan + 1)
                    End If

                    ' Outside a gallery every row yields a control, so an unchecked row keeps an
                    ' empty FieldName and the name &nbsp; as a blank cell.
                    For Each row As TotalsStep.TotalsRow In Me.pnlFieldRows.Controls
                        Dim pt As New PageTotalControl
                        pt.FieldName = ""
                        pt.Name = "&nbsp;"
                        pt.TableName = row.TableName
                        If row.PageTotalChecked Then
                            pt.FieldName = row.FieldName
                            ' The field name plus PageTotal is passed through GetVbName and then
                            ' made unique by the wizard.
                            pt.Name = Me.ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(row.FieldName & "PageTotal"), True)

                        End If
                        If curPanel.PanelType = "Show Gallery" Then
                            If fillCell > 0 Then
                                For t As Integer = 0 To fillCell - 1
                                    Dim s As New PageTotalControl
                                    s.FieldName = ""
                                    s.Name = "&nbsp;"
                                    s.TableName = row.TableName
                                    ptColl.Add(s)
                                Next
                            End If
                            ' Reset after the first row, so padding is inserted only once, ahead
                            ' of the first total.
                            fillCell = 0
                            ' In a gallery, unchecked rows are dropped instead of being kept as
                            ' blank cells.
                            If pt.FieldName = "" Then
                                Continue For
                            End If
                        End If
                        ptColl.Add(pt)
                    Next

                    ' The count includes padding and placeholder controls. A gallery with no
                    ' checked rows can still set HasPageTotals to True when padding was added.
                    If Not (ptColl Is Nothing) AndAlso ptColl.Count <> 0 Then
                        curPanel.PageTotals = CType(ptColl.ToArray(GetType(PageTotalControl)), PageTotalControl())
                        curPanel.HasPageTotals = True
                    Else
                        curPanel.PageTotals = Nothing
                        If curPanel.HasPageTotals Then

                        End If
                        curPanel.HasPageTotals = False
                    End If


                End If

                'for grid layout add grandtotal controls
                If IfHasGrandTotals() Then

                    Dim gtCount As Integer = 0

                    ' Reset so grand-total padding is computed on its own, independent of what the
                    ' page-total section left.
                    fillCell = 0

                    If curPanel.PanelType = "Show Gallery" Then
                        For Each row As TotalsStep.TotalsRow In Me.pnlFieldRows.Controls
                            If row.GrandTotalChecked Then
                                gtCount = gtCount + 1
                            End If
                        Next
                        ' Uses the same formula as for page totals, with the count of grand-total
                        ' checks.
                        fillCell = ((curPanel.ColumnSpan * curPanel.NumberOfColumns) + curPanel.NumberOfColumns) - (gtCount + curPanel.ColumnSpan + 1)
                    End If

                    For Each row As TotalsStep.TotalsRow In Me.pnlFieldRows.Controls
                        Dim gt As New GrandTotalControl
                        gt.FieldName = ""
                        gt.Name = "&nbsp;"
                        gt.TableName = row.TableName
                        If row.GrandTotalChecked Then
                            gt.FieldName = row.FieldName
                            gt.Name = Me.ConfigureWizard.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(row.FieldName & "GrandTotal"), True)
                        End If
                        If curPanel.PanelType = "Show Gallery" Then
                            If fillCell > 0 Then
                                For k As Integer = 0 To fillCell - 1
                                    Dim ss As New GrandTotalControl
                                    ss.FieldName = ""
                                    ss.Name = "&nbsp;"
                                    ss.TableName = row.TableName
                                    gtColl.Add(ss)
                                Next
                            End If
                            fillCell = 0
                            If gt.FieldName = "" Then
                                Continue For
                            End If
                        End If
                        gtColl.Add(gt)
                    Next

                    If Not (gtColl Is Nothing) AndAlso gtColl.Count <> 0 Then
                        curPanel.GrandTotals = CType(gtColl.ToArray(GetType(GrandTotalControl)), GrandTotalControl())
                        curPanel.HasGrandTotals = True
                    Else
                        curPanel.GrandTotals = Nothing
                        curPanel.HasGrandTotals = False
                    End If
                End If

            Catch ex As Exception
                ' Rethrows with the full text of the original exception as the message. Unlike the
                ' search step, it does not set e.Cancel.
                Throw New Exception(ex.ToString)
            End Try

        End Sub

#End Region

    End Class
End Namespace
