' Turns the sort choices on the order-by wizard step into sort settings on the panel being built
' by the query wizard. After the base step validates, the first sort combo becomes the
' "DataReaderSortBy" passthrough attribute, and all five combos are packed into the panel's
' OrderBys array. Nothing is written for the custom query wizard or when the panel is not being
' edited.
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class QueryWizardOrderByStep

    Inherits OrderByStep

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

    End Sub

#End Region

    ''' <summary>
    ''' Runs the base validation first; if that cancels, the panel definition is left untouched so
    ''' the user stays on this step.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnValidateStep(e)
        If e.Cancel Then
            'lets return to again
            Return
        End If

        ' The panel's attribute group comes from the current wizard, which must be a QueryWizard
        ' or the cast throws.
        Dim panelCBF As Cdf.ComponentAttributeGroup = CType(CurrentWizardDialog.CurrentWizard, QueryWizard).CurrentControlCBF

        ' OrderBy
        Dim OrderBy, OrderByAlways As String 'to save the order by clause
        OrderBy = ""
        OrderByAlways = ""
        ' Only the first combo feeds the sort string, as "column Asc" or "column Desc".
        If Not BinderUtils.GetSelectedItemValue(cmbSort1) = "" Then
            OrderBy = BinderUtils.GetSelectedItemValue(cmbSort1) + " " + CStr(IIf(rbtnSort1Ascending.Checked, "Asc", "Desc"))
        End If

        ' These exits come after the sort string is built, so for a custom query wizard or an
        ' unedited panel neither attribute nor OrderBys is changed.
        If CurrentWizardDialog.CurrentWizardType = PageBuilderWizardDialog.WizardType.CustomQueryWizard Then
            Return
        End If
        If CurrentWizardDialog.IsPanelEdited = False Then
            Return
        End If
        ' An empty choice removes any stale attribute instead of writing an empty one.
        If OrderBy.Trim = "" Then
            If panelCBF.IsPropertyExists("DataReaderSortBy", False) Then
                panelCBF.RemoveProperty("DataReaderSortBy", False)
            End If
        Else
            'a valid sort entry so add it
            panelCBF.CreateOrUpdatePassthroughAttribute("DataReaderSortBy", OrderBy)
        End If
        ' OrderByAlways is only ever set to an empty string above, so this branch removes any
        ' existing "DataReaderAlwaysSortBy".
        If OrderByAlways.Trim = "" Then
            If panelCBF.IsPropertyExists("DataReaderAlwaysSortBy", False) Then
                panelCBF.RemoveProperty("DataReaderAlwaysSortBy", False)
            End If
        Else
            'a valid sort entry so add it
            panelCBF.CreateOrUpdatePassthroughAttribute("DataReaderAlwaysSortBy", OrderByAlways)
        End If


        ' First pass counts combos whose SelectedIndex is above 0 so the array can be sized
        ' exactly; index 0 is not counted as a sort choice.
        Dim orderByCount As Integer = 0
        If cmbSort1.SelectedIndex > 0 Then
            orderByCount = orderByCount + 1
        End If
        If cmbSort2.SelectedIndex > 0 Then
            orderByCount = orderByCount + 1
        End If
        If cmbSort3.SelectedIndex > 0 Then
            orderByCount = orderByCount + 1
        End If
        If cmbSort4.SelectedIndex > 0 Then
            orderByCount = orderByCount + 1
        End If
        If cmbSort5.SelectedIndex > 0 Then
            orderByCount = orderByCount + 1
        End If

        ' With a count of 0 this declares a zero-length array, so OrderBys is still replaced and
        ' any earlier sorts are cleared.
        Dim orderByArray(orderByCount - 1) As GalvaVik.Designer.Cdf.Generated.OrderByType
        If orderByCount > 0 Then
            ' Entries are packed with no gaps, while Position keeps the combo slot; with combos 1
            ' and 3 chosen, the count is 2 and the array holds Position "0" at index 0 and
            ' Position "2" at index 1.
            Dim orderByArrayIndex As Integer = 0
            If cmbSort1.SelectedIndex > 0 Then
                orderByArray(orderByArrayIndex) = New GalvaVik.Designer.Cdf.Generated.OrderByType
                orderByArray(orderByArrayIndex).Position = "0"
                orderByArray(orderByArrayIndex).ColumnName = GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbSort1)
                If rbtnSort1Ascending.Checked Then
                    orderByArray(orderByArrayIndex).Direction = "Asc"
                Else
                    orderByArray(orderByArrayIndex).Direction = "Desc"
                End If
                orderByArrayIndex = orderByArrayIndex + 1
            End If
            If cmbSort2.SelectedIndex > 0 Then
                orderByArray(orderByArrayIndex) = New GalvaVik.Designer.Cdf.Generated.OrderByType
                orderByArray(orderByArrayIndex).Position = "1"
                orderByArray(orderByArrayIndex).ColumnName = GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbSort2)
                If rbtnSort2Ascending.Checked Then
                    orderByArray(orderByArrayIndex).Direction = "Asc"
                Else
                    orderByArray(orderByArrayIndex).Direction = "Desc"
                End If
                orderByArrayIndex = orderByArrayIndex + 1
            End If
            If cmbSort3.SelectedIndex > 0 Then
                orderByArray(orderByArrayIndex) = New GalvaVik.Designer.Cdf.Generated.OrderByType
                orderByArray(orderByArrayIndex).Position = "2"
                orderByArray(orderByArrayIndex).ColumnName = GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbSort3)
                If rbtnSort3Ascending.Checked Then
                    orderByArray(orderByArrayIndex).Direction = "Asc"
                Else
                    orderByArray(orderByArrayIndex).Direction = "Desc"
                End If
                orderByArrayIndex = orderByArrayIndex + 1
            End If
            If cmbSort4.SelectedIndex > 0 Then
                orderByArray(orderByArrayIndex) = New GalvaVik.Designer.Cdf.Generated.OrderByType
                orderByArray(orderByArrayIndex).Position = "3"
                orderByArray(orderByArrayIndex).ColumnName = GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbSort4)
                If rbtnSort4Ascending.Checked Then
                    orderByArray(orderByArrayIndex).Direction = "Asc"
                Else
                    orderByArray(orderByArrayIndex).Direction = "Desc"
                End If
                orderByArrayIndex = orderByArrayIndex + 1
            End If
            If cmbSort5.SelectedIndex > 0 Then
                orderByArray(orderByArrayIndex) = New GalvaVik.Designer.Cdf.Generated.OrderByType
                orderByArray(orderByArrayIndex).Position = "4"
                orderByArray(orderByArrayIndex).ColumnName = GalvaVik.Designer.BinderUtils.GetSelectedItemValue(cmbSort5)
                If rbtnSort5Ascending.Checked Then
                    orderByArray(orderByArrayIndex).Direction = "Asc"
                Else
                    orderByArray(orderByArrayIndex).Direction = "Desc"
                End If
                orderByArrayIndex = orderByArrayIndex + 1
            End If
        End If
        panelCBF.OrderBys = orderByArray
    End Sub

End Class
End Namespace
