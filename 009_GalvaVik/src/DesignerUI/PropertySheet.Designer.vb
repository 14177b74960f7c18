Imports System.ComponentModel
Imports href.Controls.PropGridEx

Namespace DesignerUI
    '-----------------------------------------------------------------------------
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Friend Class PropertySheet
        Inherits PropertyGridWithItemDropdown

#Region " Windows Form Designer generated code "

        Private components As System.ComponentModel.IContainer

        '-----------------------------------------------------------------------------
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        '-----------------------------------------------------------------------------
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            '
            'PropertySheet
            '
            Me.SuspendLayout()
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.Name = "PropertySheet"
            Me.Controls.SetChildIndex(Me.ControlDropdown, 0)
            Me.Controls.SetChildIndex(Me.propertyGridEx1, 0)
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class
End Namespace
