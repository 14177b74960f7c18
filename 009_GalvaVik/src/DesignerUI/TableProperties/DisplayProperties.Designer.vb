Namespace DesignerUI.TableProperties
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DisplayProperties
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try

    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PropertyGrid_Database = New DevComponents.DotNetBar.AdvPropertyGrid
        CType(Me.PropertyGrid_Database, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PropertyGrdiEx1 = New href.Controls.PropGridEx.PropertyGridEx2
        Me.SuspendLayout()
        '
        'PropertyGrid_Database
        '
        Me.PropertyGrid_Database.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertyGrid_Database.GridLinesColor = System.Drawing.Color.WhiteSmoke
        Me.PropertyGrid_Database.HelpType = DevComponents.DotNetBar.ePropertyGridHelpType.None
        Me.PropertyGrid_Database.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.PropertyGrid_Database.Location = New System.Drawing.Point(0, 0)
        Me.PropertyGrid_Database.Name = "PropertyGrid_Database"
        Me.PropertyGrid_Database.PropertySort = DevComponents.DotNetBar.ePropertySort.Categorized
        Me.PropertyGrid_Database.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PropertyGrid_Database.SearchBoxVisible = False
        Me.PropertyGrid_Database.Size = New System.Drawing.Size(500, 500)
        Me.PropertyGrid_Database.TabIndex = 1
        '
        'PropertyGrdiEx1
        '
        Me.PropertyGrdiEx1.Location = New System.Drawing.Point(0, 0)
        Me.PropertyGrdiEx1.Name = "PropertyGrid_Database"
        Me.PropertyGrdiEx1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PropertyGrdiEx1.Size = New System.Drawing.Size(729, 550)
        Me.PropertyGrdiEx1.TabIndex = 1
        '
        'DisplayProperties
        '
        Me.Size = New System.Drawing.Size(729, 550)
        Me.Controls.Add(Me.PropertyGrdiEx1)
        Me.PropertyGrdiEx1.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top
        Me.Name = "DisplayProperties"
        CType(Me.PropertyGrid_Database, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PropertyGrid_Database As DevComponents.DotNetBar.AdvPropertyGrid
    Friend WithEvents PropertyGrdiEx1 As href.Controls.PropGridEx.PropertyGridEx2

End Class
End Namespace
