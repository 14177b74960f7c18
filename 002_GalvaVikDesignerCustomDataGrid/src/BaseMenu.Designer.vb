Partial Public MustInherit Class BaseMenu
    Inherits System.Windows.Forms.ContextMenuStrip

    Friend WithEvents deleteMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents renameMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents stylesMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rowAttributesMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cellAttributesMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tableAttributesMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertRowMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertRowAboveMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertRowBelowMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertColMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertMenuMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertHeaderMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertFooterMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertColLeftMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertColRightMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertPanelMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents removeMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents removeRowMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents removeColMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertTabMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertAccordMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents insertBlankPanelMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents removeTabMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents removeAccordMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents alignMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents leftAlignMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents centerAlignMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rightAlignMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents justifyAignMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents bottomAlignMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents middleAlignMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents topAlignMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mergeMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents unmergeMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pasteMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cutMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents copyMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pageDirMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents propertiesMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolboxMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents formulasMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cellEditorMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dataSourcesMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents codeMI As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents configureMi As New System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents configureEditorMI As New System.Windows.Forms.ToolStripMenuItem

End Class
