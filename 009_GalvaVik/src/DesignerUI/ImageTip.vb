' Shows an information icon with a tooltip and, when an image has been supplied, opens that image
' in a PictureTipForm on click. The image is stored in a hidden picture box that serves only as
' its holder; ToolTipText and the delay properties pass straight through to the tooltip component.
' Shared counters record how many instances were constructed, with separate counters for
' destruction and finalization, all updated under one lock.
#Region " Includes "
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.Compatibility
Imports System.Threading
#End Region

#Region " InfoTip Docs "
#End Region


Namespace DesignerUI
Friend Class ImageTip
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shared by every instance in the process. Contructed returns its value without taking the
    ''' lock.
    ''' </summary>
    Shared _Constructed As Integer = 0
    Friend Shared ReadOnly Property Contructed() As Integer
        Get
            Return _Constructed
        End Get
    End Property
    Private Shared Sub IncrementConstructed()
        ' Locking on the type object serialises this increment with the other two counters, since
        ' all three use the same lock.
        SyncLock GetType(ImageTip) 'Only 1 thread at a time
            _Constructed += 1 'Increment the counter
        End SyncLock
    End Sub

    Shared _Destructed As Integer = 0
    Friend Shared ReadOnly Property Destructed() As Integer
        Get
            Return _Destructed
        End Get
    End Property
    Private Shared Sub IncrementDestructed()
        SyncLock GetType(ImageTip)   'Only 1 thread at a time
            _Destructed += 1  'Increment the counter
        End SyncLock
    End Sub

    Shared _Finalized As Integer = 0
    Friend Shared ReadOnly Property Finalized() As Integer
        Get
            Return _Finalized
        End Get
    End Property
    Private Shared Sub IncrementFinalized()
        SyncLock GetType(ImageTip)
            _Finalized += 1 'Increment the counter
        End SyncLock
    End Sub


    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent()
        pbxPictureBox1.Visible = False
        IncrementConstructed()
    End Sub


#Region " Designer Generated "


#End Region

#Region " Events "
    Friend Property ToolTipText() As String
        Get
            Return (ttpToolTip1.GetToolTip(pbxInfoIcon))
        End Get
        Set(ByVal Value As String)
            ttpToolTip1.SetToolTip(pbxInfoIcon, Value)
        End Set
    End Property


    Friend Property AutomaticDelay() As Integer
        Get
            Return (ttpToolTip1.AutomaticDelay)
        End Get
        Set(ByVal Value As Integer)
            ttpToolTip1.AutomaticDelay = Value
        End Set
    End Property

    Friend Property AutoPopDelay() As Integer
        Get
            Return (ttpToolTip1.AutoPopDelay)
        End Get
        Set(ByVal Value As Integer)
            ttpToolTip1.AutoPopDelay = Value
        End Set
    End Property


    Friend Property InitialDelay() As Integer
        Get
            Return (ttpToolTip1.InitialDelay)
        End Get
        Set(ByVal Value As Integer)
            ttpToolTip1.InitialDelay = Value
        End Set
    End Property

    Friend Property InfoImage() As Image
        Get
            Return pbxPictureBox1.Image
        End Get
        Set(ByVal Value As Image)
            pbxPictureBox1.Image = Value
        End Set
    End Property


    Private Sub pbxInfoIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxInfoIcon.Click
        If Not pbxPictureBox1.Image Is Nothing Then
            ' The form centres itself on the point it is given; for example, an image of 200 by
            ' 100 with this control at Location (300, 250) opens at (200, 200). ShowDialog blocks
            ' until the form closes itself when it is clicked.
            Dim pictureTip As New Global.GalvaVik.PictureTipForm(pbxPictureBox1.Image, Location)
            pictureTip.ShowDialog()
        End If
    End Sub
#End Region

End Class
End Namespace
