Imports BaseClasses
Imports BaseClasses.Utils

Imports GalvaVik.Designer
Imports GalvaVik.Designer.ImlParser

Namespace DesignerUI
  Partial Friend Class LayoutPanel
    Inherits TagBinderControlBase

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
      MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblLayoutFileName As System.Windows.Forms.Label
    Friend WithEvents gbxLayout As GalvaVik.DesignerUI.ClippedGroupBox
    Friend WithEvents infotipLayoutFileInstructions As GalvaVik.DesignerUI.InfoTip
    Friend WithEvents btnBrowseForFiles As System.Windows.Forms.Button
    Friend WithEvents lblLayoutFileLabel As System.Windows.Forms.Label
    Friend WithEvents fileLayoutFileSelector As System.Windows.Forms.OpenFileDialog
    <System.Diagnostics.DebuggerStepThrough()> 
    Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LayoutPanel))
      Me.lblLayoutFileName = New System.Windows.Forms.Label
      Me.gbxLayout = New GalvaVik.DesignerUI.ClippedGroupBox
      Me.infotipLayoutFileInstructions = New GalvaVik.DesignerUI.InfoTip
      Me.btnBrowseForFiles = New System.Windows.Forms.Button
      Me.lblLayoutFileLabel = New System.Windows.Forms.Label
      Me.fileLayoutFileSelector = New System.Windows.Forms.OpenFileDialog
      Me.SuspendLayout()
      '
      'lblLayoutFileName
      '
      Me.lblLayoutFileName.AutoSize = True
      Me.lblLayoutFileName.Location = New System.Drawing.Point(128, 19)
      Me.lblLayoutFileName.Name = "lblLayoutFileName"
      Me.lblLayoutFileName.Size = New System.Drawing.Size(63, 13)
      Me.lblLayoutFileName.TabIndex = 30
      Me.lblLayoutFileName.Text = "<layout file>"
      Me.lblLayoutFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'gbxLayout
      '
      Me.gbxLayout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                  Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.gbxLayout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.gbxLayout.LineText = "ASCX Control"
      Me.gbxLayout.Location = New System.Drawing.Point(0, 1)
      Me.gbxLayout.Name = "gbxLayout"
      Me.gbxLayout.Size = New System.Drawing.Size(248, 14)
      Me.gbxLayout.TabIndex = 28
      Me.gbxLayout.TabStop = False
      '
      'infotipLayoutFileInstructions
      '
      Me.infotipLayoutFileInstructions.AutomaticDelay = 500
      Me.infotipLayoutFileInstructions.AutoPopDelay = 5000
      Me.infotipLayoutFileInstructions.Cursor = System.Windows.Forms.Cursors.Arrow
      Me.infotipLayoutFileInstructions.Image = CType(resources.GetObject("infotipLayoutFileInstructions.Image"), System.Drawing.Image)
      Me.infotipLayoutFileInstructions.InfoText = "Rebuild your application (Build, Rebuild All) to see all available ASCX controls"
      Me.infotipLayoutFileInstructions.InitialDelay = 500
      Me.infotipLayoutFileInstructions.Location = New System.Drawing.Point(216, 54)
      Me.infotipLayoutFileInstructions.Name = "infotipLayoutFileInstructions"
      Me.infotipLayoutFileInstructions.Size = New System.Drawing.Size(16, 16)
      Me.infotipLayoutFileInstructions.TabIndex = 32
      '
      'btnBrowseForFiles
      '
      Me.btnBrowseForFiles.Cursor = System.Windows.Forms.Cursors.Arrow
      Me.btnBrowseForFiles.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.btnBrowseForFiles.Location = New System.Drawing.Point(128, 48)
      Me.btnBrowseForFiles.Name = "btnBrowseForFiles"
      Me.btnBrowseForFiles.Size = New System.Drawing.Size(75, 23)
      Me.btnBrowseForFiles.TabIndex = 0
      Me.btnBrowseForFiles.Text = "Browse..."
      '
      'lblLayoutFileLabel
      '
      Me.lblLayoutFileLabel.AutoSize = True
      Me.lblLayoutFileLabel.Location = New System.Drawing.Point(16, 16)
      Me.lblLayoutFileLabel.Name = "lblLayoutFileLabel"
      Me.lblLayoutFileLabel.Size = New System.Drawing.Size(58, 13)
      Me.lblLayoutFileLabel.TabIndex = 29
      Me.lblLayoutFileLabel.Text = "&ASCX control file:"
      Me.lblLayoutFileLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'fileLayoutFileSelector
      '
      Me.fileLayoutFileSelector.DefaultExt = "html"
      Me.fileLayoutFileSelector.Title = "Select a layout file:"
      '
      'LayoutPanel
      '
      Me.Controls.Add(Me.lblLayoutFileName)
      Me.Controls.Add(Me.gbxLayout)
      Me.Controls.Add(Me.infotipLayoutFileInstructions)
      Me.Controls.Add(Me.btnBrowseForFiles)
      Me.Controls.Add(Me.lblLayoutFileLabel)
      Me.Name = "LayoutPanel"
      Me.Size = New System.Drawing.Size(250, 80)
      Me.ResumeLayout(False)
      Me.PerformLayout()

    End Sub

#End Region
  End Class
End Namespace
