' The Start tab builds a New Application button and five hidden recent-application links in code;
' UpdatePage fills the links from the five recent paths in the settings, and a click on a shown
' link opens the folder it maps to in _links.
Imports GalvaVik.Designer
Imports System.IO
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI
''' <summary>
''' The Start tab of the main tab control: New Application and the recent applications.
''' Its fields stand in AAAAF; this class lays them out and fills them.
''' </summary>
Friend Class StartPage
    Inherits AAAAF

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._links = New System.Collections.Hashtable()
        Me.pnlContents = New System.Windows.Forms.Panel()
        Me.btnNewApplication = New Genghis.Windows.Forms.ThemedButton()
        Me.pnlRecentApps = New System.Windows.Forms.Panel()
        Me.tbxRecent = New System.Windows.Forms.Label()
        Me.lblRecent1 = New System.Windows.Forms.LinkLabel()
        Me.lblRecent2 = New System.Windows.Forms.LinkLabel()
        Me.lblRecent3 = New System.Windows.Forms.LinkLabel()
        Me.lblRecent4 = New System.Windows.Forms.LinkLabel()
        Me.lblRecent5 = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()

        Me.btnNewApplication.Name = "btnNewApplication"
        Me.btnNewApplication.Text = "New Application..."
        Me.btnNewApplication.Location = New System.Drawing.Point(20, 20)
        Me.btnNewApplication.Size = New System.Drawing.Size(160, 28)
        Me.btnNewApplication.TabIndex = 0

        Me.tbxRecent.Name = "tbxRecent"
        Me.tbxRecent.Text = "Recent Applications"
        Me.tbxRecent.AutoSize = True
        Me.tbxRecent.Location = New System.Drawing.Point(0, 0)

        Me.pnlRecentApps.Name = "pnlRecentApps"
        Me.pnlRecentApps.Location = New System.Drawing.Point(20, 64)
        Me.pnlRecentApps.Size = New System.Drawing.Size(600, 140)
        Me.pnlRecentApps.Controls.Add(Me.tbxRecent)
        Dim top As Integer = 24
        For Each lnk As System.Windows.Forms.LinkLabel In New System.Windows.Forms.LinkLabel() {Me.lblRecent1, Me.lblRecent2, Me.lblRecent3, Me.lblRecent4, Me.lblRecent5}
            lnk.AutoSize = True
            lnk.Location = New System.Drawing.Point(8, top)
            lnk.Visible = False
            AddHandler lnk.LinkClicked, AddressOf lblRecent_LinkClicked
            Me.pnlRecentApps.Controls.Add(lnk)
            top += 22
        Next
        Me.lblRecent1.Name = "lblRecent1"
        Me.lblRecent2.Name = "lblRecent2"
        Me.lblRecent3.Name = "lblRecent3"
        Me.lblRecent4.Name = "lblRecent4"
        Me.lblRecent5.Name = "lblRecent5"

        Me.pnlContents.Name = "pnlContents"
        Me.pnlContents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContents.Controls.Add(Me.btnNewApplication)
        Me.pnlContents.Controls.Add(Me.pnlRecentApps)

        Me.Controls.Add(Me.pnlContents)
        Me.Name = "StartPage"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Shows the recent applications whose folders still exist, in the order of the settings.
    ''' </summary>
    Friend Sub UpdatePage()
        Dim lnks As System.Windows.Forms.LinkLabel() = New System.Windows.Forms.LinkLabel() {Me.lblRecent1, Me.lblRecent2, Me.lblRecent3, Me.lblRecent4, Me.lblRecent5}
        Dim paths As String() = New String() {DesignerSettings.Current.RecentApplication1, DesignerSettings.Current.RecentApplication2, _
            DesignerSettings.Current.RecentApplication3, DesignerSettings.Current.RecentApplication4, DesignerSettings.Current.RecentApplication5}
        ' Clearing the table first drops the paths of links that this update may hide.
        Me._links.Clear()
        Me._i_recent_count = 0
        For Each path As String In paths
            If Not String.IsNullOrEmpty(path) AndAlso Directory.Exists(path) Then
                ' Links are filled in turn and missing folders are skipped, so with paths 2 and 4
                ' gone, path 3 lands in lblRecent2 and path 5 in lblRecent3.
                Dim lnk As System.Windows.Forms.LinkLabel = lnks(Me._i_recent_count)
                lnk.Text = path
                lnk.Visible = True
                Me._links(lnk) = path
                Me._i_recent_count += 1
            End If
        Next
        ' Hides links left over from an earlier, longer list.
        For i As Integer = Me._i_recent_count To lnks.Length - 1
            lnks(i).Visible = False
        Next
        Me.tbxRecent.Visible = Me._i_recent_count > 0
    End Sub

    Private Sub btnNewApplication_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNewApplication.Click
        FileMenuHandler.NewApplication()
    End Sub

    Private Sub lblRecent_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ' A link missing from _links yields Nothing, so the click does nothing.
        Dim path As String = CStr(Me._links(sender))
        If Not IsNothing(path) Then
            FileMenuHandler.OpenApplication(path, False)
        End If
    End Sub
End Class
End Namespace
