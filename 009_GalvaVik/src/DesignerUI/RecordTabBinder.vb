' Binds a record tab's "Hide data until searched" checkbox to the "HideDataUntilSearched"
' passthrough value. Both constructors load the checkbox from the stored text, and SaveBindings
' writes it back as "True" or "False" before calling the base save.
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI

    Partial Class RecordTabBinder

        Friend Sub New()
            Call Me.InitializeComponent()
            'Do defaults for non-components
            Me.cbxHideUntilSearched.Checked = False
            ' The checkbox is ticked only when the stored text parses as True; empty, "False" or
            ' unparseable text all leave it unchecked.
            If Me.GetPassthrough("HideDataUntilSearched") <> "" Then
                Dim result As Boolean
                Dim str As String = Me.GetPassthrough("HideDataUntilSearched")
                Dim tempBool As Boolean
                result = Boolean.TryParse(str, tempBool)
                If result Then
                    If tempBool Then
                        Me.cbxHideUntilSearched.Checked = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Does the same load as the parameterless constructor, but first passes node, cbf and
        ''' compositorType to the base constructor.
        ''' </summary>
        Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition, ByVal compositorType As String)
            MyBase.New(node, cbf, compositorType)
            Call Me.InitializeComponent()
            'Do defaults for non-components
            Me.cbxHideUntilSearched.Checked = False
            If Me.GetPassthrough("HideDataUntilSearched") <> "" Then
                Dim result As Boolean
                Dim str As String = Me.GetPassthrough("HideDataUntilSearched")
                Dim tempBool As Boolean
                result = Boolean.TryParse(str, tempBool)
                If result Then
                    If tempBool Then
                        Me.cbxHideUntilSearched.Checked = True
                    End If
                End If
            End If
        End Sub

        Friend Overrides Sub SaveBindings(ByVal deviceSize As Constants.DeviceSizeEnum)
            ' An unchecked box writes "False" only when a value is already stored, so a record
            ' that never had the setting stays without it.
            If Me.cbxHideUntilSearched.Checked Then
                Me.SetPassthrough("HideDataUntilSearched", Boolean.TrueString, True)
            Else
                If Me.GetPassthrough("HideDataUntilSearched") <> "" Then
                    Me.SetPassthrough("HideDataUntilSearched", Boolean.FalseString, True)
                End If
            End If
            MyBase.SaveBindings(deviceSize)
        End Sub


    End Class

End Namespace
