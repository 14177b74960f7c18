' Edits the Text passthrough of Literal, Html and Text tags, letting the designer choose between
' typed custom text and a resource picked from a drop-down. The constructor reads the existing
' typed passthrough. If its type names the Resource enum member, the constructor switches to
' resource mode and seeds the picker with that value. Otherwise it shows the text in the text box
' and seeds the picker with Nothing. The two radio-button click handlers keep exactly one input
' enabled, and SaveBindings writes back whichever mode is checked before calling the base save.
Imports System.ComponentModel

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Imports BaseClasses.Utils

Namespace DesignerUI

Friend Class TextLiteralHtmlBinder
    Inherits TagBinderBase

    Friend Const ENCODE_WHITESPACE_ATTRIBUTE As String = "HtmlEncodeWhiteSpace"
    Friend Const ALLOW_WRAPPING As String = "AllowWrapping"

    ''' <summary>
    ''' Set True for Literal and Html tags in text mode and False for Text tags; it stays False in
    ''' resource mode and for any other tag type.
    ''' </summary>
    Private _supportsWhiteSpaceEncoding As Boolean

    ''' <summary>
    ''' Holds the Text passthrough read in the constructor; Nothing when the tag has no Text value
    ''' yet, in which case the text box is left as designed.
    ''' </summary>
    Private _currentPassthroughValue As PassthroughValue


    '-----------------------------------------------------------------------
    '(1) GENERAL STUFF: CONSTRUCTORS

    Friend Sub New()
        ' This call is required by Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
    End Sub


    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition, ByVal componentType As String)
        MyBase.New(node, cbf, componentType)

        ' This call is required by Windows Form Designer.
        InitializeComponent()

        ' The passthrough's Type is held as a string, so it is compared against the Resource
        ' member's name rather than the enum value.
        Dim resourceValType As String = System.Enum.GetName(GetType(Cdf.Generated.PassThroughValueType), Cdf.Generated.PassThroughValueType.Resource)


        ' Tag types are compared in invariant lower case, so a TagType of "HTML" matches the Html
        ' case; a type outside the three cases leaves both radio buttons as designed and the
        ' picker uninitialised.
        Select Case StringUtils.InvariantLCase(node.TagType)
            Case StringUtils.InvariantLCase("Literal")
                _currentPassthroughValue = GetTypedPassthrough("Text")
                If _currentPassthroughValue IsNot Nothing AndAlso _currentPassthroughValue.Type = resourceValType Then
                    ' The click handler is called directly with Nothing arguments to reuse its
                    ' enable/disable logic; it reads neither argument.
                    rbtnUseResource_Click(Nothing, Nothing)
                    ResourcePickerDropDownList1.InitializeResourcePicker(_currentPassthroughValue)
                Else
                    rbtnUseText_Click(Nothing, Nothing)
                    If _currentPassthroughValue IsNot Nothing Then
                        txtTextBox.Text = _currentPassthroughValue.Value
                    End If
                    _supportsWhiteSpaceEncoding = True
                    ResourcePickerDropDownList1.InitializeResourcePicker(Nothing)
                End If

            Case StringUtils.InvariantLCase("Html")
                _currentPassthroughValue = GetTypedPassthrough("Text")
                If _currentPassthroughValue IsNot Nothing AndAlso _currentPassthroughValue.Type = resourceValType Then
                    rbtnUseResource_Click(Nothing, Nothing)
                    ResourcePickerDropDownList1.InitializeResourcePicker(_currentPassthroughValue)
                Else
                    rbtnUseText_Click(Nothing, Nothing)
                    If _currentPassthroughValue IsNot Nothing Then
                        txtTextBox.Text = _currentPassthroughValue.Value
                    End If
                    _supportsWhiteSpaceEncoding = True
                    ResourcePickerDropDownList1.InitializeResourcePicker(Nothing)
                End If

            Case StringUtils.InvariantLCase("Text")
                _currentPassthroughValue = GetTypedPassthrough("Text")
                If _currentPassthroughValue IsNot Nothing AndAlso _currentPassthroughValue.Type = resourceValType Then
                    rbtnUseResource_Click(Nothing, Nothing)
                    ResourcePickerDropDownList1.InitializeResourcePicker(_currentPassthroughValue)
                Else
                    rbtnUseText_Click(Nothing, Nothing)
                    If _currentPassthroughValue IsNot Nothing Then
                        txtTextBox.Text = _currentPassthroughValue.Value
                    End If
                    _supportsWhiteSpaceEncoding = False
                    ResourcePickerDropDownList1.InitializeResourcePicker(Nothing)
                End If
        End Select

    End Sub

    Friend Overrides Sub SaveBindings(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
        If rbtnUseText.Checked Then
            ' Built from the text box as a Text-typed value; it is stored only when the current
            ' compositor's Type, lowered, is one of the four listed.
            Dim currentValue As PassthroughValue = New PassthroughValue(txtTextBox.Text, Cdf.Generated.PassThroughValueType.Text)

            'set the value if ok
            Select Case CurrentCompositor.GetAttribute("Type", Nothing).ToLower
                Case "Literal".ToLower _
                  , "Html".ToLower _
                  , "Label".ToLower _
                  , "Text".ToLower

                    SetTypedPassthrough("Text", currentValue)

            End Select

        Else
            'use resources rather than custom text and save picked resources if any

            ' Save resource bindings
            Select Case CurrentCompositor.GetAttribute("Type", Nothing).ToLower
                ' In resource mode the picker writes its own passthrough under Text on this
                ' binder; Label is accepted here even though the constructor has no Label case.
                Case "Literal".ToLower
                    Me.ResourcePickerDropDownList1.SavePassthrough(Me, "Text")
                Case "Html".ToLower
                    Me.ResourcePickerDropDownList1.SavePassthrough(Me, "Text")
                Case "Text".ToLower
                    Me.ResourcePickerDropDownList1.SavePassthrough(Me, "Text")
                Case "Label".ToLower
                    Me.ResourcePickerDropDownList1.SavePassthrough(Me, "Text")
            End Select
        End If

        ' The base save runs last, after this binder's Text value has been set.
        MyBase.SaveBindings(deviceSize)
    End Sub

    ''' <summary>
    ''' Also called from the constructor; it checks its own button so SaveBindings later sees text
    ''' mode.
    ''' </summary>
    Private Sub rbtnUseText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnUseText.Click
        'choose custom text, take away resource picker
        rbtnUseText.Checked = True
        txtTextBox.Enabled = True

        ResourcePickerDropDownList1.Enabled = False

    End Sub

    ''' <summary>
    ''' Mirror of rbtnUseText_Click; checking this button makes SaveBindings take the resource
    ''' branch.
    ''' </summary>
    Private Sub rbtnUseResource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnUseResource.Click
        'choose resource, hide all custom text
        rbtnUseResource.Checked = True
        txtTextBox.Enabled = False

        ResourcePickerDropDownList1.Enabled = True

    End Sub
End Class
End Namespace
