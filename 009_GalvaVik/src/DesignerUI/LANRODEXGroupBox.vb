' A Syncfusion GroupBar that shows toolbox tabs as group items. Add wraps each BaseToolBoxTab in a
' GroupBarItem cached in _HT, so adding the same tab again reuses its item, and then rebuilds
' Pages from the cache keys. SelectedPage maps between tabs and the bar's selected index through
' the same cache. SuspendLayout and ResumeLayout are shadowed with empty bodies.
#Region " Imports "

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Syncfusion.Windows.Forms.Tools
#End Region

Namespace DesignerUI


Friend Class LANRODEXGroupBox
    Inherits Syncfusion.Windows.Forms.Tools.GroupBar

    ''' <summary>
    ''' Tab-to-item cache; Clear does not empty it, so tabs added earlier keep their items and stay
    ''' in Pages.
    ''' </summary>
    Private _HT As New Dictionary(Of BaseToolBoxTab, GroupBarItem)
    ''' <summary>
    ''' Starts empty so Pages returns an array even before the first Add.
    ''' </summary>
    Private _Pages() As BaseToolBoxTab = New BaseToolBoxTab() {}

    Sub New()
        MyBase.New()

        Me.AllowDrop = False
        Me.BeforeTouchSize = New System.Drawing.Size(220, 300)
        Me.BorderColor = System.Drawing.Color.White
        Me.HeaderBackColor = System.Drawing.Color.FromArgb(244, 247, 252)
        Me.IndexOnVisibleItems = True
        Me.Location = New System.Drawing.Point(138, 28)
        Me.Name = "GroupBar1"
        Me.PopupClientSize = New System.Drawing.Size(0, 0)
        Me.Size = New System.Drawing.Size(220, 300)
        Me.TabIndex = 0
        Me.Text = "GroupBar1"
        Me.TextAlign = Syncfusion.Windows.Forms.Tools.TextAlignment.Center
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AnimatedSelection = False
        Me.Dock = System.Windows.Forms.DockStyle.Fill

    End Sub

    Public Sub Add(ByVal item As BaseToolBoxTab)

        If Not _HT.ContainsKey(item) Then
            Dim barItem As New GroupBarItem

            barItem.Tag = item
            barItem.Client = item
            barItem.Text = item.Text
            barItem.ForeColor = System.Drawing.Color.FromArgb(48, 115, 165)
            barItem.BackColor = System.Drawing.Color.FromArgb(244, 247, 252)

            _HT.Add(item, barItem)


        End If

        ' Runs for new and cached tabs alike, which lets a tab be shown again after Clear.
        Me.Controls.Add(item)
        Me.GroupBarItems.Add(_HT.Item(item))

        ' Resized to the cache size and refilled from its keys: with three tabs cached, Pages
        ' holds indices 0 to 2.
        ReDim _Pages(_HT.Count - 1)
        _HT.Keys.CopyTo(_Pages, 0)

    End Sub

    Public Sub Clear()
        Me.GroupBarItems.Clear()

        Me.Controls.Clear()
    End Sub

    Public Property SelectedPage() As BaseToolBoxTab
        Get
            ' A negative index, meaning no selection, or one past the end yields Nothing.
            If Me.SelectedItem < 0 Or Me.SelectedItem >= Me.GroupBarItems.Count Then
                Return Nothing
            Else
				' Tag holds the BaseToolBoxTab that Add stored there.
				Return Me.GroupBarItems.Item(CType(Me.SelectedItem, Short)).Tag
            End If

        End Get
        Set(ByVal value As BaseToolBoxTab)
            ' This checks the index of value. A page never added throws from _HT.
            Dim index As Integer = Me.GroupBarItems.IndexOf(_HT.Item(value))
            ' IndexOf gives -1 when the tab is cached but its item is not currently in the bar,
            ' for example after Clear.
            If index < 0 Or index >= Me.GroupBarItems.Count Then
                Throw New Exception("Invalid index")
            Else
				' Assigns only on a change, so setting the current page again does not reselect
				' it.
				If Me.SelectedItem <> index Then
					Me.SelectedItem = index
				End If

            End If
        End Set
    End Property

    Public ReadOnly Property Pages() As BaseToolBoxTab()
        Get
            Return _Pages
        End Get
    End Property

    Public Shadows Property SelectedItem() As Integer
        Get
            Return MyBase.SelectedItem
        End Get
        Set(ByVal value As Integer)
            MyBase.SelectedItem = value
        End Set
    End Property

    ''' <summary>
    ''' Calls through an LANRODEXGroupBox reference do nothing. Calls through a base-type reference still
    ''' reach the base methods.
    ''' </summary>
    Public Shadows Sub SuspendLayout()

    End Sub

    Public Shadows Sub ResumeLayout()
    End Sub

End Class

End Namespace
