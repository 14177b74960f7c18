' Shows a small information icon whose tooltip carries help text, and clicking the icon opens the
' same text in a message box. The text is kept in the tooltip with CRLF line breaks and exchanged
' with callers as "<br>" markers, converted in both directions. Shared counters, each incremented
' under a lock on the InfoTip type, count instances, and the constructor bumps the construction
' count.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace DesignerUI
Friend Class InfoTip
    Inherits UserControl

    Private Shared _Constructed As Integer = 0
    Private Shared _Destructed As Integer = 0
    Private Shared _Finalized As Integer = 0

    Friend Shared ReadOnly Property Contructed() As Integer
        Get
            Return _Constructed
        End Get
    End Property

    Private Shared Sub IncrementConstructed()
        ' Locking on the type object serialises increments from any thread; the read properties
        ' take no lock.
        SyncLock GetType(InfoTip)
            _Constructed += 1
        End SyncLock
    End Sub

    Friend Shared ReadOnly Property Destructed() As Integer
        Get
            Return _Destructed
        End Get
    End Property

    Private Shared Sub IncrementDestructed()
        SyncLock GetType(InfoTip)
            _Destructed += 1
        End SyncLock
    End Sub

    Friend Shared ReadOnly Property Finalized() As Integer
        Get
            Return _Finalized
        End Get
    End Property

    Private Shared Sub IncrementFinalized()
        SyncLock GetType(InfoTip)
            _Finalized += 1
        End SyncLock
    End Sub

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
        ' Counted only after InitializeComponent returns, so a failure while building the controls
        ' is not counted.
        IncrementConstructed()
    End Sub

    Friend Property Image() As Drawing.Image
        Get
            Return Me.pbxInfoIcon.Image
        End Get
        Set(ByVal Value As Drawing.Image)
            Me.pbxInfoIcon.Image = Value
        End Set
    End Property

    Friend Property InfoText() As String
        Get
            Dim sOut As String
            ' The tooltip holds CRLF breaks, and converting them back to "<br>" makes a round trip
            ' stable: setting "a<br>b" and then reading returns "a<br>b".
            sOut = Me.ttpToolTip1.GetToolTip(Me.pbxInfoIcon)
            If Not IsNothing(sOut) Then
                sOut = sOut.Replace(Chr(13) & Chr(10), "<br>")
            End If
            Return sOut
        End Get
        Set(ByVal Value As String)
            If Not IsNothing(Value) Then
                ' Nothing goes to SetToolTip unchanged, which skips Replace, since Replace would
                ' throw on Nothing.
                Value = Value.Replace("<br>", Chr(13) & Chr(10))
            End If
            Me.ttpToolTip1.SetToolTip(Me.pbxInfoIcon, Value)
        End Set
    End Property

    Friend Property AutomaticDelay() As Integer
        Get
            Return Me.ttpToolTip1.AutomaticDelay
        End Get
        Set(ByVal Value As Integer)
            Me.ttpToolTip1.AutomaticDelay = Value
        End Set
    End Property

    Friend Property AutoPopDelay() As Integer
        Get
            Return Me.ttpToolTip1.AutoPopDelay
        End Get
        Set(ByVal Value As Integer)
            Me.ttpToolTip1.AutoPopDelay = Value
        End Set
    End Property

    Friend Property InitialDelay() As Integer
        Get
            Return Me.ttpToolTip1.InitialDelay
        End Get
        Set(ByVal Value As Integer)
            Me.ttpToolTip1.InitialDelay = Value
        End Set
    End Property

    Friend Sub pbxInfoIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbxInfoIcon.Click
        Dim sText As String
        Dim dr As DialogResult
        sText = Me.InfoText
        ' Len returns 0 for both Nothing and "", so no box appears when no text is set; the "<br>"
        ' markers from InfoText are turned back into CRLF for display.
        If Len(sText) > 0 Then
            dr = MessageBox.Show(sText.Replace("<br>", Chr(13) & Chr(10)), "More Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

End Class
End Namespace
