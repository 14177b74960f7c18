' Holds the name and layout strings of a header or footer control. It fills them either by copying
' another instance or by scanning a component definition's compositors for one whose Type
' attribute is "Header" or "Footer". The two Initialize methods clear Name before the scan, so
' Name stays empty when nothing matches, while Layout keeps its earlier value.
Imports GalvaVik.Designer.Cdf
Namespace Designer


<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class HeaderFooterControl

    Private nameField As String = ""
    Private layoutField As String = ""

    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    Public Property Layout() As String
        Get
            Return Me.layoutField
        End Get
        Set(ByVal value As String)
            Me.layoutField = value
        End Set
    End Property

    'Copy the values from the specified to this, if they are not nothing.
    'Used in preserving bufferPool id/ref attributes when compaitible control is applied to a panel
    Friend Sub Initialise(ByVal tctrl As HeaderFooterControl)
        ' A Nothing source leaves both fields unchanged, and each field is copied only when the
        ' source value is not Nothing.
        If IsNothing(tctrl) Then Return

        Dim str As String = tctrl.Layout
        If Not IsNothing(str) Then Layout = str
        str = tctrl.Name
        If Not IsNothing(str) Then Name = str
    End Sub


    Public Sub InitializeHeader(ByVal cbf As ComponentDefinition)
        Name = ""
        If (IsNothing(cbf)) Then Return
        ' Compositors are checked in order and Exit For stops at the first match, so a later
        ' "Header" group is ignored.
        For Each cag As ComponentAttributeGroup In cbf.GetCompositors("")
            If (cag.IsAttributePresent("Type")) Then
                ' The check ignores case, so "HEADER" and "header" both match.
                If (cag.GetAttribute("Type", Nothing).Equals("Header", StringComparison.InvariantCultureIgnoreCase)) Then
                    Name = cag.GetAttribute("Name", Nothing)
                    Layout = cag.GetAttribute("Layout", Nothing)
                    Exit For
                End If
            End If
        Next
    End Sub

    Public Sub InitializeFooter(ByVal cbf As ComponentDefinition)
        Name = ""
        If (IsNothing(cbf)) Then Return
        For Each cag As ComponentAttributeGroup In cbf.GetCompositors("")
            If (cag.IsAttributePresent("Type")) Then
                ' The check also ignores case here, and only the first "Footer" group is used.
                If (cag.GetAttribute("Type", Nothing).Equals("Footer", StringComparison.InvariantCultureIgnoreCase)) Then
                    Name = cag.GetAttribute("Name", Nothing)
                    Layout = cag.GetAttribute("Layout", Nothing)
                    Exit For
                End If
            End If
        Next
    End Sub


End Class
End Namespace
