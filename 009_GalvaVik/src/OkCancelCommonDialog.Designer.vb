Option Explicit On
Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OkCancelCommonDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Text = "OkCancelCommonDialog"
    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents pnlCommon As System.Windows.Forms.Panel
    Friend WithEvents gbxRoleControls As System.Windows.Forms.Panel
    Friend WithEvents txtPattern As System.Windows.Forms.TextBox
    Friend WithEvents lblPattern As System.Windows.Forms.Label
    Friend WithEvents lblNoOfRecords As System.Windows.Forms.Label
    Friend WithEvents lblNoOfRecordsSuff As System.Windows.Forms.Label
    Friend WithEvents txtNoOfRecords As System.Windows.Forms.TextBox
    Friend WithEvents lblInfoPagesSecurityFilter As System.Windows.Forms.Label

End Class
