' Hosts this control as the content of its own tab page, which callers reach through TabPage. The
' constructor creates the page, gives it khaki and white colours, the title "Formulas" and an icon
' made from the embedded Formula.png, docks the control to fill, and adds it to the page. Comp
' returns the protected component group field as it is.
#Region "Imports statements"

#Region "Imports statements"

Imports System
Imports System.Collections.Generic

#End Region

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.Main

#End Region

Namespace DesignerUI

Partial Public Class FormulaTab
    Inherits UserControl

#Region "Constructors"

    Public Sub New()

        MyBase.New()

        Me.InitializeComponent()

        _TabPage = New Crownwood.DotNetMagic.Controls.TabPage

        _TabPage.InactiveBackColor = System.Drawing.Color.Khaki
        _TabPage.SelectBackColor = System.Drawing.Color.White
        _TabPage.Title = "Formulas"

        Me.Dock = DockStyle.Fill

        Dim img As System.Drawing.Image = MainForm.LoadImageResource("Formula.png")
        Dim bitMap As System.Drawing.Bitmap = New System.Drawing.Bitmap(img)
        ' GetHicon creates an unmanaged icon handle that Icon.FromHandle does not own. Cloning
        ' gives the page its own icon, so the handle and the temporary wrapper can be released
        ' right after.
        Dim hIcon As IntPtr = bitMap.GetHicon
        Using tmpIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon)
            _TabPage.Icon = CType(tmpIcon.Clone(), System.Drawing.Icon)
        End Using
        ' DestroyIcon is Windows' own; elsewhere the icon's handle is no system handle.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcon)
        ' The bitmap and source image only feed the icon, so they are disposed once the clone
        ' exists.
        bitMap.Dispose()
        img.Dispose()

        ' The tab page becomes this control's parent, and Dock = Fill above makes the control
        ' cover the whole tab.
        _TabPage.Controls.Add(Me)


    End Sub

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

#End Region

#Region "Instance Variables"

    Protected _childToDispose As New List(Of Control)

    Protected _Comp As ComponentAttributeGroup

    Protected _PanelType As String

    Protected _isNodeExpanded As New Dictionary(Of String, Boolean)
    Protected _isNodeEnabled As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Shared, so every instance of the tab sees one stored path for the last selected node.
    ''' </summary>
    Protected Shared _prevSelectedNodePath As String = ""
    Protected _shouldPanelRefresh As New Dictionary(Of String, Boolean)

    Protected _compDefName As String = ""

    Protected WithEvents _TabPage As Crownwood.DotNetMagic.Controls.TabPage

#End Region

#Region "Public Nested Types"

#Region "Enums"

#End Region

#End Region

#Region "Events"

#End Region

#Region "Instance Properties"

    Public ReadOnly Property TabPage() As Crownwood.DotNetMagic.Controls.TabPage
        Get
            Return Me._TabPage
        End Get
    End Property

    Public ReadOnly Property Comp() As ComponentAttributeGroup
        Get
            Return _Comp
        End Get
    End Property

#End Region

End Class
End Namespace
