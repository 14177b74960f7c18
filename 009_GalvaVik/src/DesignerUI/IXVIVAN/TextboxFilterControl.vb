' Provides a text search filter that exposes the typed text and a match style picked from a combo
' box, plus a class holding two read-only strings. The filter's fields are never assigned
' directly: the TextChanged and SelectedIndexChanged handlers copy the control values into them.
' Any code that sets the controls, including the constructors and Reset, therefore updates
' SearchText and SearchStyle as a side effect. Reset, also reached through IFilterControl, empties
' the search text and returns to the first style.
Namespace DesignerUI.IXVIVAN
''' <summary>
''' Holds the two strings given at construction and exposes them read-only.
''' </summary>
Public Class BMWpayload

    Private _CbfFile As String
    Private _ControlName As String

    Sub New(ByVal cbfFile As String, ByVal controlName As String)
        Me._CbfFile = cbfFile
        Me._ControlName = controlName
    End Sub

    Friend ReadOnly Property CbfFile() As String
        Get
            Return _CbfFile
        End Get
    End Property

    Friend ReadOnly Property ControlName() As String
        Get
            Return _ControlName
        End Get
    End Property
End Class

Public Class TextboxFilterControl
    Implements IFilterControl


#Region "Private members"
    Private _SearchText As String
    Private _MatchCase As Boolean
    Private _MatchStyleIndex As Integer = 0
#End Region

#Region "Friend members"
    ''' <summary>
    ''' Each member's value equals the index of its entry in cmbMatchStyle, and both the constructor
    ''' and SearchStyle rely on that match when mapping between the two.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend Enum [IXVIVANSearchStyle]
        Contains = 0
        StartsWith = 1
        EndsWith = 2
        WholeWord = 3
    End Enum
#End Region

#Region "Constructors"
    Public Sub New()
        Me.InitializeComponent()
        cmbMatchStyle.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Me.New() runs first so the controls exist before they are set. Setting tbSearch.Text and
    ''' SelectedIndex then fires the handlers; for example, StartsWith sets index 1, so
    ''' _MatchStyleIndex becomes 1 and SearchStyle reports StartsWith.
    ''' </summary>
    Friend Sub New(ByVal searchText As String,
                        ByVal searchStyle As TextboxFilterControl.IXVIVANSearchStyle)
        Me.New()
        tbSearch.Text = searchText
        Select Case searchStyle
            Case TextboxFilterControl.IXVIVANSearchStyle.Contains
                cmbMatchStyle.SelectedIndex = 0
            Case TextboxFilterControl.IXVIVANSearchStyle.StartsWith
                cmbMatchStyle.SelectedIndex = 1
            Case TextboxFilterControl.IXVIVANSearchStyle.EndsWith
                cmbMatchStyle.SelectedIndex = 2
            Case TextboxFilterControl.IXVIVANSearchStyle.WholeWord
                cmbMatchStyle.SelectedIndex = 3
        End Select
    End Sub
#End Region

#Region "Properties"
    <System.ComponentModel.DisplayName("FilterLabel")> _
    <System.ComponentModel.Browsable(True)> _
    Public Property FilterLabel() As String
        Get
            Return Label1.Text
        End Get
        Set(ByVal value As String)
            Label1.Text = value
        End Set
    End Property

    Friend ReadOnly Property SearchText() As String
        Get
            Return _SearchText
        End Get
    End Property

    Friend ReadOnly Property MatchCase() As Boolean
        Get
            Return _MatchCase
        End Get
    End Property

    ''' <summary>
    ''' Any index other than 1 to 3, such as -1 when nothing is selected, falls through to Contains.
    ''' </summary>
    Friend ReadOnly Property SearchStyle() As TextboxFilterControl.IXVIVANSearchStyle
        Get
            Select Case _MatchStyleIndex
                Case 1
                    Return TextboxFilterControl.IXVIVANSearchStyle.StartsWith
                Case 2
                    Return TextboxFilterControl.IXVIVANSearchStyle.EndsWith
                Case 3
                    Return TextboxFilterControl.IXVIVANSearchStyle.WholeWord
                Case Else
                    Return TextboxFilterControl.IXVIVANSearchStyle.Contains
            End Select
        End Get
    End Property
#End Region

#Region "Methods"
    Friend Sub Reset()
        tbSearch.Text = ""
        cmbMatchStyle.SelectedIndex = 0
    End Sub

    Private Sub ResetControl() Implements IFilterControl.Reset
        Me.Reset()
    End Sub
#End Region

#Region "Private event handlers"
    ''' <summary>
    ''' Keeps _MatchStyleIndex in step with the combo box so SearchStyle can read it without
    ''' touching the control.
    ''' </summary>
    Private Sub cmbMatchStyle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMatchStyle.SelectedIndexChanged
        _MatchStyleIndex = cmbMatchStyle.SelectedIndex
    End Sub

    Private Sub tbSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSearch.TextChanged
        _SearchText = tbSearch.Text
    End Sub
#End Region

End Class
End Namespace
