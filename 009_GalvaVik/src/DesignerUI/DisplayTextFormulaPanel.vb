' Builds the child controls of a display text formula panel by hand, overriding InitializeComp
' from DatabasePopulatePanel. It places a caption label at the top left, a help link docked to the
' right, and an ActiproSoftware syntax editor below them that stretches with the panel. The editor
' gets a fresh Document and has its margins and scroll bars turned off, so it shows only the
' formula text. Layout is suspended while the properties are set and runs once at the end.
Namespace DesignerUI
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Partial Friend Class DisplayTextFormulaPanel
        Inherits DatabasePopulatePanel

        Protected Overrides Sub InitializeComp()
            Dim aDoc As New ActiproSoftware.SyntaxEditor.Document()
            Me.Label2 = New System.Windows.Forms.Label
            Me.tbFormula = New ActiproSoftware.SyntaxEditor.SyntaxEditor
            Me.lblHelpLink = New System.Windows.Forms.LinkLabel
            Me.Panel1 = New System.Windows.Forms.Panel
            Me.lbDataSource = New System.Windows.Forms.Label
            ' SuspendLayout stops each property change below from triggering its own layout pass
            ' until the ResumeLayout and PerformLayout calls at the end.
            Me.SuspendLayout()
            '
            'tbFormula
            '
            Me.tbFormula.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.tbFormula.Document = aDoc
            Me.tbFormula.IndicatorMarginVisible = False
            Me.tbFormula.IndicatorMarginWidth = 0
            ' A top of 17 leaves room for the label and link row, and 17 plus the editor height of
            ' 243 gives the panel's full height of 260.
            Me.tbFormula.Location = New System.Drawing.Point(0, 17)
            Me.tbFormula.Name = "tbFormula"
            Me.tbFormula.ScrollBarType = ActiproSoftware.SyntaxEditor.ScrollBarType.None
            Me.tbFormula.SelectionMarginWidth = 0
            ' The link text tells users to right-click for the function list, so a right-click
            ' leaves the caret and selection where they are instead of moving them to the clicked
            ' point.
            Me.tbFormula.SelectionMovesOnRightClick = False
            Me.tbFormula.Size = New System.Drawing.Size(462, 243)
            Me.tbFormula.TabIndex = 0
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(0, 0)
            Me.Label2.Name = "Label1"
            Me.Label2.Size = New System.Drawing.Size(47, 13)
            Me.Label2.TabIndex = 1
            Me.Label2.Text = "Formula:"
            '
            'lblHelpLink
            '
            Me.lblHelpLink.AutoSize = True
            Me.lblHelpLink.Dock = System.Windows.Forms.DockStyle.Right
            ' Start 32 and length 4 pick out the last word of the text set below. "Right-click for
            ' function list." plus its two spaces is 32 characters, so only "Help" acts as the
            ' link.
            Me.lblHelpLink.LinkArea = New System.Windows.Forms.LinkArea(32, 4)
            Me.lblHelpLink.Location = New System.Drawing.Point(297, 0)
            Me.lblHelpLink.Name = "lblHelpLink"
            Me.lblHelpLink.Size = New System.Drawing.Size(165, 17)
            Me.lblHelpLink.TabIndex = 5
            Me.lblHelpLink.TabStop = True
            Me.lblHelpLink.Text = "Right-click for function list.  Help"
            Me.lblHelpLink.UseCompatibleTextRendering = True
            '
            'GenericFormulaPanel
            '
            Me.AutoSize = True
            Me.Controls.Add(tbFormula)
            Me.Controls.Add(Me.Label2)
            Me.Controls.Add(Me.lblHelpLink)
            Me.Name = "GenericFormulaPanel"
            Me.Size = New System.Drawing.Size(462, 260)
            ' ResumeLayout(False) turns layout back on without running it, and PerformLayout then
            ' lays out the controls once with every property in place.
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

    End Class

End Namespace
