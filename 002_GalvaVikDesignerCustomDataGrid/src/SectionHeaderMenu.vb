Option Explicit On

''' <summary>
''' Context menu for section headers. It offers only Insert Row.
''' </summary>
Public Class SectionHeaderMenu
    Inherits BaseMenu

    Public Sub New(ByVal grid As Grid)
        MyBase.New(grid)
    End Sub

#Region "Override From BaseMenu"
    ' for section header context menu, we only want show for the Insert Row
    ' So we override these methods.
    Protected Overrides Sub SetCutMIGroupItem()
        'do nothing
    End Sub

    Protected Overrides Sub SetMergeMIGroupItem()
        ' do nothing here
    End Sub

    Protected Overrides Sub SetAttributeMIGroupItem()
        'do nothing here
    End Sub

    Protected Overrides Sub SetCBFMIGroupItem()
        'do nothing here
    End Sub

    ''' <summary>
    ''' The below-insertion item is relabelled as Insert Row. There is no Above choice here.
    ''' </summary>
    Protected Overrides Sub SetLayoutMIGroupItem()
        insertRowBelowMI.Size = New Drawing.Size(116, 22)
        insertRowBelowMI.Text = "Insert Row"

        layoutMIGroup.AddRange(New ToolStripMenuItem() {insertRowBelowMI})
    End Sub

    Protected Overrides Sub SetConfigureMIGroupItem()
        ' currently do nothing as Section Header menu has no configure
        ' mi items.
    End Sub

    ''' <summary>
    ''' Items are cleared before the groups are refreshed.
    ''' </summary>
    Private Sub ResetMIItem()

        Items.Clear()

        ResetCutMIGroupItem()

        ResetMergeMIGroupItem()

        ResetAttributeMIGroupItem()

        ResetLayoutMIGroupItem()

        ResetConfigureMIGroupItem()

    End Sub

    Protected Overrides Sub ResetCutMIGroupItem()
        ' do nothing here
    End Sub

    Protected Overrides Sub ResetMergeMIGroupItem()
        'do nothing
    End Sub

    Protected Overrides Sub ResetAttributeMIGroupItem()
        ' do nothing here
    End Sub

    ''' <summary>
    ''' Insert Row's enabled state comes from the shared base rule.
    ''' </summary>
    Protected Overrides Sub ResetLayoutMIGroupItem()
        ' enable "Insert Row"
        EnableDisableInsertRow()
    End Sub

    Protected Overrides Sub ResetConfigureMIGroupItem()
        ' currently do nothing as Section Header menu has no configure
        ' mi items.
    End Sub

    Protected Overrides Sub ResetPageDirectiveMIGroupItem()
    End Sub

#End Region
End Class
