' Defines a wizard step that previews a thumbnail when it loads and decides whether Finish is
' available. It also defines a comparer that ranks panel templates by their PanelType text.
' Record-display types rank first, then multi-record editing, then single-record show, edit and
' add. Any other type ranks last.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Drawing.Drawing2D
Imports System.Collections

Imports System.Web.UI
Imports System.Web.UI.Design

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Util
Imports GalvaVik.Designer.ScrollableDataGrid
Imports GalvaVik.Logging
Imports System.Collections.Generic

Namespace DesignerUI
Class PanelTypeStep
    Inherits PageBuilderBaseWizardStep

    Dim _currentTemplateListPanel As Panel

    Friend Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        If PageBuilderWizardDialog.Instance.ThumbnailPath <> "" Then
            Dim thumbnailImag As Bitmap
            ' The file-backed bitmap is copied and then disposed, so the picture box holds an
            ' in-memory image and the thumbnail file is not kept open.
            Using fileImag As New Bitmap(PageBuilderWizardDialog.Instance.ThumbnailPath)
                thumbnailImag = New Bitmap(fileImag)
            End Using
            pbxThumbnail.Image = thumbnailImag
        End If

        ' Finish is allowed only when IsEditMode or IsVisibleOnce is true; otherwise it is
        ' switched off each time the step loads.
        If Me.IsEditMode OrElse Me.IsVisibleOnce Then
            CurrentWizard.FinishEnabled = True
        Else
            CurrentWizard.FinishEnabled = False
        End If
    End Sub
End Class
Class TemplatesComparer
    Implements IComparer

    ''' <summary>
    ''' Both arguments must be PanelTemplate objects, or CType throws. For example, "Show Gallery"
    ''' (rank 1) against "Edit One Record" (rank 4) returns -1.
    ''' </summary>
    Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim template_x As PanelTemplate = CType(x, PanelTemplate)
        Dim template_y As PanelTemplate = CType(y, PanelTemplate)

        Dim xOrder As Integer = GetTempateOrder(template_x)
        Dim yOrder As Integer = GetTempateOrder(template_y)

        If xOrder > yOrder Then
            Return 1
        End If
        If xOrder < yOrder Then
            Return -1
        End If
        Return 0
    End Function 'IComparer.Compare

    Private Function GetTempateOrder(ByVal template As PanelTemplate) As Integer
        Dim currentLabel As String = template.PanelType

        Select Case currentLabel
            Case "Show Multiple Records", "Show Gallery"
                Return 1
            Case "Edit Multiple Records"
                Return 2
            Case "Show One Record"
                Return 3
            Case "Edit One Record"
                Return 4
            Case "Add One Record"
                Return 5
            ' Unrecognised types share rank 1000, so they sort after the known ones and compare
            ' equal to each other.
            Case Else
                Return 1000
        End Select
    End Function
End Class
End Namespace
