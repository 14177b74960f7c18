' A user control that shows a component binding file's full path and last-write time, and opens
' the binding wizard for the page selected in the main form's tree. The owner sets
' ComponentBindingFileInfo and then calls RefreshContents, which fills the text boxes and enables
' the bind button only when the selected node's layout file exists on disk. On a confirmed wizard,
' the click handler saves the browser's scroll position and raises a PageBindings Changed event
' through the main form's shared handler.
Option Strict Off
Option Explicit On

Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports System.IO

Namespace DesignerUI
Friend Class PagePropertiesGeneralLayoutFileComponentBindingFilePage
    Inherits System.Windows.Forms.UserControl

    Private _componentBindingFileInfo As FileInfo

    Friend Property ComponentBindingFileInfo() As FileInfo
        Get
            Return Me._componentBindingFileInfo
        End Get
        Set(ByVal value As FileInfo)
            Me._componentBindingFileInfo = value
        End Set
    End Property

#Region "Windows Form Designer generated code "
	
	'This call is required by the Windows Form Designer.
	Friend Sub New()
		MyBase.New()

		InitializeComponent()
        Me.LoadImages()
	End Sub
	
#End Region

    Friend Sub RefreshContents()
        If Not IsNothing(Me._componentBindingFileInfo) AndAlso _
            Me._componentBindingFileInfo.Exists Then
            Me.tbxFile.Text = Me._componentBindingFileInfo.FullName
            ' The short date and short time follow the current culture and are joined by a single
            ' space.
            Me.tbxModifiedDate.Text = Me._componentBindingFileInfo.LastWriteTime.ToShortDateString & " " & Me._componentBindingFileInfo.LastWriteTime.ToShortTimeString
        Else
            Me.tbxFile.Text = "<none>"
            Me.tbxModifiedDate.Text = "<none>"
        End If

        With MainForm.Instance
            Dim selectedNode As DesignerTreeNode = .objTreeView.CurrentSelectedNode
            ' Binding needs a selected node with a layout file path that exists on disk, and the
            ' button is disabled if any of the three checks fails.
            If Not IsNothing(selectedNode) AndAlso _
                    Not (IsNothing(selectedNode.LayoutFile)) AndAlso _
                    File.Exists(selectedNode.LayoutFile) Then
                Me.btnBind.Enabled = True
            Else
                Me.btnBind.Enabled = False
            End If
        End With

    End Sub

    Private Sub LoadImages()
        Me.btnBind.Image = MainForm.LoadImageResource("toolbar_component_bindings.gif")
    End Sub

    Private Sub btnBind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBind.Click
        Dim mainFormInstance As MainForm = MainForm.Instance
        Dim objBindingWizard As New BindingWizard
        ' The wizard starts on the control type tab in advanced mode for the current node, and its
        ' DialogResult is read as soon as Open returns.
        objBindingWizard.Open(mainFormInstance.objTreeView.CurrentSelectedNode, Nothing, BindingWizard.BindingMode.Advanced, BindingWizard.StartingTab.ControlType, False)
        If (objBindingWizard.DialogResult = DialogResult.OK) Then
            If Not (mainFormInstance.objWebBrowserControl Is Nothing) Then
                mainFormInstance.objWebBrowserControl.SaveScrollPosition()
            End If
            ' The event carries the selected node's text as the changed entity's name.
            Dim mainEventHandler As EntityChangeEventArgs = New EntityChangeEventArgs(EntityChangeEventArgs.EntityType.PageBindings, _
             EntityChangeEventArgs.EntityAction.Changed, mainFormInstance.objTreeView.CurrentSelectedNode.Text, False)
            If Not (mainFormInstance Is Nothing) Then mainFormInstance.MainEntityChangeHandler.RaiseEntityChangeEvent(Me, mainEventHandler)
        End If
        ' The wizard is disposed whether or not the user confirmed.
        objBindingWizard.Dispose()
    End Sub
End Class
End Namespace
