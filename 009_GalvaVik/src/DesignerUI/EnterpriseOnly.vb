' Shows an information icon whose tooltip explains that a feature belongs to a higher product
' level, and repeats that text in a message box when the icon is clicked. The tooltip component
' holds the only copy of the text: InfoText reads and writes it there, and the delay properties
' pass straight through to the same component.
#Region " EnterpriseOnly Docs "
#End Region

#Region " Includes "
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.Compatibility
#End Region

Namespace DesignerUI
Friend Class EnterpriseOnly
    Inherits System.Windows.Forms.UserControl

#Region " Initialization "
    Friend Sub New()
        MyBase.New()

        'Add any initialization after the InitializeComponent()

        InitializeComponent()
    End Sub
#End Region

#Region " Designer Generated "


#End Region

#Region " Properties "
    Friend Property InfoText() As String
        Get
            Dim tipText = ttpToolTip1.GetToolTip(pbxInfoIcon)
            Return tipText
        End Get
        Set(ByVal Value As String)
            ' An empty or missing value is replaced by a standard notice, and a contact line is
            ' added only when the licensed product level is not Enterprise.
            If IsNothing(Value) OrElse Value = "" Then
                Value = "The feature you have selected is an enhanced capability of Brightline Studio.  "
                If GalvaVik.Designer.LicenseFeatures.GetProductLevel() <> GalvaVik.Designer.LicenseFeatures.Levels.Enterprise Then
                    Value = Value & "<br>You can upgrade Brightline Studio by contacting Brightline <br>at sales@brightline.example."
                End If
            End If
            ' Line breaks are written as "<br>" and turned into CRLF before storing, so the getter
            ' returns CRLF text rather than the markup.
            Value = Value.Replace("<br>", vbCrLf)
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

#End Region

#Region " Events "

    Friend Sub pbxInfoIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxInfoIcon.Click
        Dim tipText = ttpToolTip1.GetToolTip(pbxInfoIcon)
        ' Nothing happens when the icon has no tooltip. The replace also covers "<br>" in tooltip
        ' text that did not pass through InfoText.
        If Len(tipText) > 0 Then
            Dim res As DialogResult
            res = MessageBox.Show(tipText.Replace("<br>", vbCrLf), "Enhanced Feature", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

#End Region

End Class
End Namespace
