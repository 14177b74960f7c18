Imports System.IO
Imports System.DirectoryServices

Namespace DesignerUI
Partial Class AddConnectionStrings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Private isChanged As Boolean

    Private defaultName As String = "LDAP:"

    ''' <summary>
    ''' Dispose the control and its resources cleanly
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        'This is important to discard the value of connetion string if it 
        ' is not properly set by checking the securitylevel dropbox, add 
        ' button or edit button.

        If isChanged = False Then
            _connString = ""
        End If

        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend WithEvents tbxConnectionString As System.Windows.Forms.TextBox
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblFormat As System.Windows.Forms.Label
    Friend WithEvents csInfoTip As InfoTip
    Friend WithEvents lblFormatExample As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddConnectionStrings))
        Me.tbxConnectionString = New System.Windows.Forms.TextBox
        Me.btnClear = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblFormat = New System.Windows.Forms.Label
        Me.lblFormatExample = New System.Windows.Forms.Label
        Me.csInfoTip = New InfoTip
        Me.SuspendLayout()
        '
        'tbxConnectionString
        '
        Me.tbxConnectionString.AcceptsReturn = True
        Me.tbxConnectionString.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tbxConnectionString.Location = New System.Drawing.Point(12, 12)
        Me.tbxConnectionString.Multiline = True
        Me.tbxConnectionString.Name = "tbxConnectionString"
        Me.tbxConnectionString.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxConnectionString.Size = New System.Drawing.Size(475, 44)
        Me.tbxConnectionString.TabIndex = 5
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(251, 125)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(75, 23)
        Me.btnClear.TabIndex = 4
        Me.btnClear.Text = "Clear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(413, 125)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(332, 125)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblFormat
        '
        Me.lblFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFormat.AutoSize = True
        Me.lblFormat.Location = New System.Drawing.Point(9, 78)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(365, 13)
        Me.lblFormat.TabIndex = 16
        Me.lblFormat.Text = "The Microsoft LDAP provider requires the following connection string format:"
        '
        'lblFormatExample
        '
        Me.lblFormatExample.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFormatExample.AutoSize = True
        Me.lblFormatExample.Location = New System.Drawing.Point(32, 95)
        Me.lblFormatExample.Name = "lblFormatExample"
        Me.lblFormatExample.Size = New System.Drawing.Size(265, 13)
        Me.lblFormatExample.TabIndex = 32
        Me.lblFormatExample.Text = "LDAP://HostName[:PortNumber][/DistinguishedName]"
        '
        'csInfoTip
        '
        Me.csInfoTip.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.csInfoTip.AutomaticDelay = 500
        Me.csInfoTip.AutoPopDelay = 5000
        Me.csInfoTip.InfoText = "See these resources for detailed information about connection string configuration" & _
            ":" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "http://msdn2.microsoft.com/en-us/library/aa746384.aspx"
        Me.csInfoTip.InitialDelay = 500
        Me.csInfoTip.Location = New System.Drawing.Point(413, 75)
        Me.csInfoTip.Name = "csInfoTip"
        Me.csInfoTip.Size = New System.Drawing.Size(16, 16)
        Me.csInfoTip.TabIndex = 31
        Me.csInfoTip.TabStop = False
        '
        'AddConnectionStrings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(518, 160)
        Me.Controls.Add(Me.lblFormatExample)
        Me.Controls.Add(Me.csInfoTip)
        Me.Controls.Add(Me.lblFormat)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.tbxConnectionString)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(415, 173)
        Me.Name = "AddConnectionStrings"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Active Directory Connection String"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
