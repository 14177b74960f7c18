' Lets the user choose whether a selection field shows as check boxes or a drop-down list. On
' construction it reads the stored "FieldValueStyle" attribute into two radio buttons, and on save
' it writes the chosen style back. When the style changes, saving either strips the drop-down
' passthroughs or adds them together with a two-entry enumeration, and then the base class saves
' its bindings.
Option Strict On
Option Explicit On
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Namespace DesignerUI
Friend Class SelectionBinder

    Friend Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
        MyBase.New(node, cbf, "Selection")
        Me.InitializeComponent()

        gbxUI.LineText = "Display Properties"

        lblSelectionLabel.Visible = False

        ' If the compositor is missing, neither radio button is checked, so
        ' GetSelectedDisplayStyle returns an empty string.
        If ComponentDef.IsCompositorExisting(Me.CurrentCompositorName) = False Then
            Return
        End If

        Dim fieldValueStyle As String = GetAttribute("FieldValueStyle")

        ' Any other stored value also leaves both buttons unchecked.
        If fieldValueStyle = "CheckBox" Then
            rbtnCheckBox.Checked = True
        ElseIf fieldValueStyle = "DropDownList" Then
            rbtnDropDownList.Checked = True
        End If
    End Sub

    Friend Overrides Sub SaveBindings(ByVal deviceSize As DeviceSizeEnum)
        Dim quantityFVEnum As String = "InternalUse:GenerateSpecificItems"
        Dim fieldValueStyle As String = GetAttribute("FieldValueStyle")
        Dim selectedDisplayStyle As String = GetSelectedDisplayStyle()
        ' Passthroughs and enumerations are changed only when the style differs from the stored
        ' one, so saving with the same style leaves them as they are.
        If fieldValueStyle <> selectedDisplayStyle Then
            SetAttribute("FieldValueStyle", selectedDisplayStyle)

            If selectedDisplayStyle = "CheckBox" Then
                ' Switching to check boxes removes each passthrough that the DropDownList branch
                ' sets, plus the SpecifiedItems attribute.
                RemovePassthrough("InternalUse:ApplyStaticList")
                RemovePassthrough("CssClass")
                RemovePassthrough(quantityFVEnum)
                RemovePassthrough("InternalUse:ApplyInitializeFormula")
                RemovePassthrough("InternalUse:InitializeFormula")
                RemoveAttribute("SpecifiedItems")
            ElseIf selectedDisplayStyle = "DropDownList" Then

                Dim arrList As ArrayList
                ' add Show all block
                ' add Show Included
                Dim optionList As New List(Of DictionaryEntry)
                ' Each entry pairs a stored key with a text token, and the list is copied into an
                ' ArrayList for CreateOrUpdateFVEnumerations.
                optionList.Add(New DictionaryEntry("--ANY--", "{Txt:ShowAll}"))
                optionList.Add(New DictionaryEntry("--Included--", "{Txt:ShowIncluded}"))
                arrList = New ArrayList()
                arrList.AddRange(optionList.ToArray)

                SetPassthrough("InternalUse:ApplyStaticList", "True", True)
                'Set CssClass to Filter_Input for ShowAll and ShowIncluded Options
                SetPassthrough("CssClass", "Filter_Input", True)
                SetPassthrough("InternalUse:ApplyInitializeFormula", "False", True)
                ' The double quotes make the formula the string literal "--Included--", which
                ' matches the second enumeration key.
                SetPassthrough("InternalUse:InitializeFormula", Chr(34) & "--Included--" & Chr(34), True)

                ComponentDef.CreateOrUpdateFVEnumerations(CurrentCompositorName, arrList)

                SetPassthrough(quantityFVEnum, "True", True)

            End If
        End If
        ' Runs on every save, whether or not the style changed.
        MyBase.SaveBindings(deviceSize)
    End Sub


    ''' <summary>
    ''' When neither button is checked, the empty result gets saved as FieldValueStyle if the stored
    ''' value was different.
    ''' </summary>
    Private Function GetSelectedDisplayStyle() As String
        Select Case True
            Case rbtnCheckBox.Checked
                Return "CheckBox"
            Case rbtnDropDownList.Checked
                Return "DropDownList"
            Case Else
                Return ""
        End Select
    End Function

End Class
End Namespace
