Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports System.ComponentModel

Namespace DesignerUI
''' <summary>Builds a panel used for data entry in the Control Binding File Wizard</summary>
''' <remarks>This subclass has the ability to re-load itself when the "built-in" tag to which it is attached changes</remarks>
Friend Class ButtonStylesPanel
    Inherits TagBinderControlBase

    ''' <summary>
    ''' For the generic Button type these names are stored with a "Button-" prefix.
    ''' </summary>
    Private Const PASSTHROUGH_IMAGEURL As String = "ImageURL"
    Private Const PASSTHROUGH_TEXT As String = "Text"
    Private Const PASSTHROUGH_TOOLTIP As String = "ToolTip"

    'Used to store the Button Text Resource Picker passthrough (for later comparison)
    Private _buttonTextPassthroughValue As PassthroughValue
    'Used to store the Button Tooltip Resource Picker passthrough (for later comparison)
    Private _buttonTooltipPassthroughValue As PassthroughValue


#Region "Properties"
    'Used to store the Control Style of the button:  "ImageButton", "PushButton", "LinkButton" or "Button"
    Private _buttonType As String
    Friend Property ButtonType() As String
        Get
            Return _buttonType
        End Get
        Set(ByVal Value As String)
            ' Any value other than the four button names is ignored and the previous value is
            ' kept. The initial value is Nothing, which VB compares equal to "", so Load still
            ' treats the type as unset.
            Select Case Value
                Case "ImageButton", "PushButton", "LinkButton", "Button"
                    _buttonType = Value
            End Select
        End Set
    End Property

#End Region
    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'set automatic delay to .5 seconds
        Me.ttpImageURLInfoTip.AutomaticDelay = 500
        ' 5000 ms keeps the tip up for five seconds.
        Me.ttpImageURLInfoTip.AutoPopDelay = 5000
        ' This stays empty until Load fills it with the image tooltip text.
        Me.ttpImageURLInfoTip.InfoText = ""
        Me.ttpImageURLInfoTip.InitialDelay = 500

        Me.gbxDisplayProperties.LineText = "Display Properties"

    End Sub

    Private Sub ButtonStylesPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Site Is Nothing OrElse Not Site.DesignMode Then
            If Visible Then 'This is because "Load" fires before the tabs are correctly rendered in the wizard causing an error
                'if the user clicks somewhere within the wizard outside the actual grid
                InitializePrivateMembers()

                ' When no compositor exists, nothing is restored and ButtonType stays unset.
                If Not _componentDef.IsCompositorExisting(_currentCompositorName) Then Exit Sub

                'Determine the button type from the .Type attribute of the current compositor.

                If Me.ButtonType = "" Then
                    ' The Type attribute is read only while ButtonType is unset. Once a type has
                    ' been assigned, later loads keep it.
                    Dim cmpType As String = _componentDef.GetCompositorAttribute(_currentCompositorName, "Type")
                    Select Case cmpType
                        Case "Button" 'it is accepted that the standard is a "button"
                            'Make the current fields "fit" the current compositor, especially since this is the very
                            'first assignment of buttontype to this tag
                            Me.ButtonType = cmpType
                        ' For the specific button types the override note is hidden. It stays
                        ' visible only for the generic "Button" type.
                        Case "ImageButton", "LinkButton", "PushButton"
                            'Make the current fields "fit" the current compositor, especially since this is the very
                            'first assignment of buttontype to this tag
                            Me.ButtonType = cmpType

                            Me.lblOverrideExplanation.Visible = False
                        Case "FieldValue"
                            'A FieldValue tag may be displayed as a push button, an image button or a link button.
                            'The button type is taken from the control style of the field value binder.
                            Me.gbxDisplayProperties.Visible = False
                            Me.lblOverrideExplanation.Visible = False
                            If TypeOf _currentBindingControl Is FieldValueStyleBinder Then
                                Dim fv As FieldValueStyleBinder = CType(_currentBindingControl, FieldValueStyleBinder)
                                ' Select Case True takes the first matching style. If none
                                ' matches, ButtonType stays unset, so restoring and saving use
                                ' unprefixed names and the text branch.
                                Select Case True
                                    Case CBool(fv.ControlStyle = FieldValueStyleBinder.controlStyles.DSImageButton)
                                        Me.ButtonType = "ImageButton"
                                    Case CBool(fv.ControlStyle = FieldValueStyleBinder.controlStyles.DSLinkButton)
                                        Me.ButtonType = "LinkButton"
                                    Case CBool(fv.ControlStyle = FieldValueStyleBinder.controlStyles.DSPushButton)
                                        Me.ButtonType = "PushButton"
                                End Select
                            Else
                                Dim msg As String = "A type mismatch has been detected between the layout file and the " & _
                                "component binding file.  """ & _currentCompositorName & """ is defined in the layout as a " & _
                      _currentBindingControl.Node.TagType & ",  but is defined as a " & _
                      _currentCompositor.GetAttribute("Type", Nothing).ToUpper & " in the component binding file.  " & _
                      " This is probably due to a change in the layout file that was made after the " & _
                      "original tag was bound." & ControlChars.NewLine & ControlChars.NewLine & _
                      "Properties for this tag can no longer be safely edited.  Click ""OK"" to discard " & _
                      "all bindings for this tag, or click ""Cancel"" to exit the Properties dialog without saving."
                                ' Cancel is the default button, so pressing Enter exits without
                                ' discarding any bindings.
                                Dim res As DialogResult = _
                      MessageBox.Show(msg, "Type mismatch detected", _
                      MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)

                                ' After the bindings are discarded, the load carries on with
                                ' ButtonType still unset. ShowButtonOrImageFields then matches no
                                ' case and leaves the fields in their designer state.
                                If res = Windows.Forms.DialogResult.OK Then
                                    ' The selected node is captured before the compositor is
                                    ' removed, because it is the node reported to OnNodeUnBound.
                                    Dim nodeRef As BinderTreeNode = CType(_binder.treeBinderMain.SelectedNode, BinderTreeNode)
                                    _componentDef.RemoveCompositor(_currentCompositorName, False)
                                    Dim arg As New BinderTreeNodeArgs(nodeRef)
                                    _binder.OnNodeUnBound(Me, arg)
                                    _binder.CbfIsDirty = True
                                Else
                                    ' The flag is set before Close so that it is already in effect
                                    ' while the binder closes.
                                    _binder.treeBinderMain.SuppressAfterSelectProcessing = True
                                    _binder.Close()
                                    Exit Sub
                                End If
                            End If
                    End Select
                End If

                Me.ttpImageURLInfoTip.InfoText = ImageBinder.ImageTooltipText

                'Selectively show/hide fields based on ButtonType
                ShowButtonOrImageFields()

                'Display the current stored values from the layout/cbf file for the current ButtonType
                RestoreButtonParameters()
            End If
        End If
    End Sub

    Protected Overrides Sub InitializePrivateMembers()
        Dim cb As TagBinderBase
        'If we are embedded in a Panel, the binder is the parent of the panel
        If TypeOf Me.Parent Is System.Windows.Forms.Panel Then
            ' The panel must sit directly on a TagBinderBase or inside a Panel on one. Any other
            ' parent makes the cast throw an InvalidCastException.
            cb = CType(Me.Parent.Parent, TagBinderBase)
        Else
            cb = CType(Me.Parent, TagBinderBase)
        End If

        _binder = cb.Binder
        _componentDef = cb.ComponentDef
        _currentCompositor = cb.CurrentCompositor
        _currentCompositorName = cb.CurrentCompositorName
        ' The hosting binder itself is where passthroughs are read and written.
        _currentBindingControl = cb
    End Sub

    ''' <summary>Some fields like tooltips apply to all buttons, but others like text are only shown for buttons, not ImageButtons, etc.</summary>
    Private Sub ShowButtonOrImageFields()
        ' When ButtonType is unset, no case matches and the enabled states are left unchanged.
        Select Case ButtonType
            Case "ImageButton"
                'Enable the fields used only for ImageButtons
                Me.lblImageURLLabel.Enabled = True
                Me.txtImageURL.Enabled = True

                'Disable button text fields
                Me.lblButtonTextLabel.Enabled = False
                Me.ResourcePickerDropDownListButtonText.Enabled = False
            Case "LinkButton", "PushButton"
                'Disable the fields used only for ImageButtons
                Me.lblImageURLLabel.Enabled = False
                Me.txtImageURL.Enabled = False

                'Enable button text fields
                Me.lblButtonTextLabel.Enabled = True
                Me.ResourcePickerDropDownListButtonText.Enabled = True
            Case "Button"
                'This is a little tough, since Buttons could be LinkButtons, PushButtons, 
                'or ImageButtons.  Obtain the actual value from the built-in tag.
                Dim realCtlStyle As String = GetButtonTypeFromLayoutFile()
                Select Case realCtlStyle
                    Case "ImageButton"
                        'Only show image button fields
                        'Enable the fields used only for ImageButtons
                        Me.lblImageURLLabel.Enabled = True
                        Me.txtImageURL.Enabled = True

                        'Disable button text fields
                        Me.lblButtonTextLabel.Enabled = False
                        Me.ResourcePickerDropDownListButtonText.Enabled = False
                    Case "LinkButton", "PushButton"
                        'Only show link button fields
                        'Disable the fields used only for ImageButtons
                        Me.lblImageURLLabel.Enabled = False
                        Me.txtImageURL.Enabled = False

                        'Enable button text fields
                        Me.lblButtonTextLabel.Enabled = True
                        Me.ResourcePickerDropDownListButtonText.Enabled = True
                    Case Else
                        '(This includes the empty string case where the layout file has 
                        'not yet been specified.)  Show all fields.

                        'Enable the fields used only for ImageButtons
                        Me.lblImageURLLabel.Enabled = True
                        Me.txtImageURL.Enabled = True

                        'Enable button text fields
                        Me.lblButtonTextLabel.Enabled = True
                        Me.ResourcePickerDropDownListButtonText.Enabled = True
                End Select
        End Select
    End Sub
  
    ''' <summary>Obtains the actual type (LinkButton, ImageButton, PushButton) for tags
    ''' in the layout file whose .Type attribute is simply set to "Button".</summary>
    ''' <returns>Value of the Type attribute of the "Button" compositor of the layout, or the empty string
    ''' </returns>    
    Private Function GetButtonTypeFromLayoutFile() As String
        Dim layoutAttr As String = _currentBindingControl.GetAttribute("Layout")
        Dim layoutCmpr As ComponentAttributeGroup
        Dim [cType] As String = "Button"

        'Return no type if Layout has not yet been specified by the user
        If layoutAttr = "" Then Return ""

        ' The Layout attribute is a relative path, resolved against the binder's layout path and
        ' then mapped to its binding file.
        Dim fullFileName As String = _
           BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath( _
             _binder.FullLayoutPath, layoutAttr)
        fullFileName = FileManager.GetCBFFilePath(fullFileName, False)

        ' A missing or unresolved file returns "", which leaves every field enabled.
        If fullFileName Is Nothing OrElse fullFileName.Trim = "" OrElse Not IO.File.Exists(fullFileName) Then Return ""

        Dim layoutCDF As New ComponentDefinition(fullFileName)
        layoutCmpr = layoutCDF.GetCompositor([cType], False)

        'If the compositors exist, get the corresponding Attribute Group
        If layoutCDF.IsCompositorExisting([cType]) Then
            layoutCmpr = layoutCDF.GetCompositor([cType], False)
        End If

        ' GetCompositor may return Nothing, and a compositor may lack a Type attribute. Either
        ' case returns "".
        If layoutCmpr IsNot Nothing AndAlso layoutCmpr.IsAttributePresent("Type") Then
            Return layoutCmpr.GetAttribute("Type", Nothing)
        End If

        Return ""

    End Function

    ''' <summary>
    ''' The tooltip applies to every type. Image URL is restored for Button and ImageButton, and
    ''' text for Button and every other type. A missing passthrough initializes the picker empty.
    ''' </summary>
    Private Sub RestoreButtonParameters()
        'Pick up tooltip and initialize the Resource Picker with the object
        _buttonTooltipPassthroughValue = _currentBindingControl.GetTypedPassthrough( _
          Me.GetPropertyName(ButtonStylesPanel.PASSTHROUGH_TOOLTIP))
        If _buttonTooltipPassthroughValue Is Nothing Then
            Me.ResourcePickerDropDownListTooltipText.InitializeResourcePicker(Nothing)
        Else
            Me.ResourcePickerDropDownListTooltipText.InitializeResourcePicker(_buttonTooltipPassthroughValue)
        End If

        'Restore the properties of the selected button style
        Select Case Me.ButtonType
            Case "Button"
                ' A generic Button restores both image and text, because its actual style may be
                ' either.
                Me.txtImageURL.Text = _currentBindingControl.GetPassthrough(Me.GetPropertyName(ButtonStylesPanel.PASSTHROUGH_IMAGEURL))

                'Pick up the text and initialize the Resource Picker with the object
                _buttonTextPassthroughValue = _currentBindingControl.GetTypedPassthrough( _
                Me.GetPropertyName(ButtonStylesPanel.PASSTHROUGH_TEXT))
                If _buttonTextPassthroughValue Is Nothing Then
                    Me.ResourcePickerDropDownListButtonText.InitializeResourcePicker(Nothing)
                Else
                    Me.ResourcePickerDropDownListButtonText.InitializeResourcePicker(_buttonTextPassthroughValue)
                End If
            Case "ImageButton"
                Me.txtImageURL.Text = _currentBindingControl.GetPassthrough(Me.GetPropertyName(ButtonStylesPanel.PASSTHROUGH_IMAGEURL))
            Case Else
                'Pick up the text and initialize the Resource Picker with the object
                _buttonTextPassthroughValue = _currentBindingControl.GetTypedPassthrough( _
                Me.GetPropertyName(ButtonStylesPanel.PASSTHROUGH_TEXT))
                If _buttonTextPassthroughValue Is Nothing Then
                    Me.ResourcePickerDropDownListButtonText.InitializeResourcePicker(Nothing)
                Else
                    Me.ResourcePickerDropDownListButtonText.InitializeResourcePicker(_buttonTextPassthroughValue)
                End If
        End Select
    End Sub


    ''' <summary>The Passthrough name for Buttons is "Button-" followed by the button property.  For
    ''' other button types, there is no prefix.</summary>
    ''' <param name="propName">Button property passthrough name:  ImageURL, Text or ToolTip</param>
    ''' <returns>Full passthrough name for the current ButtonType</returns>
    Private Function GetPropertyName(ByVal propName As String) As String
        ' The prefix depends on ButtonType at the moment of the call, so ButtonType must be
        ' settled before values are restored or saved. For example, "ToolTip" becomes
        ' "Button-ToolTip" for a Button but stays "ToolTip" for a LinkButton or an unset type.
        If Me.ButtonType = "Button" Then
            Return "Button-" & propName
        End If
        Return propName
    End Function

    ''' <summary>Save the button parameters:  Image URL (for ImageButtons), Text (for Buttons and
    ''' LinkButtons), Tooltip (for all buttons).  The saving of the text is handled by the 
    ''' Resource Picker control.</summary>
    Friend Overrides Sub SaveBindings()
        ' This receives output from the URL check and is not used afterwards.
        Dim ignoreParam As String = ""

        ' Case Else covers LinkButton, PushButton and an unset type.
        Select Case Me.ButtonType
            Case "Button"
                'Set ImageUrl passthrough, only if txtImageURL.Text is a valid Image URL 
                If ImageBinder.ImageURLIsValid(Me.txtImageURL.Text, ignoreParam) Then
                    ' This line is only reached for a URL that passes the check. An entry that
                    ' fails leaves the stored ImageURL passthrough as it was, without clearing it.
                    _currentBindingControl.SetPassthroughIgnoreCase(Me.GetPropertyName(PASSTHROUGH_IMAGEURL), Me.txtImageURL.Text, True)
                End If

                'Save the Button Text.  Note that the Text passthrough is located in the "ResourcePickerDropDownList" panel.
                Me.ResourcePickerDropDownListButtonText.SavePassthrough(_currentBindingControl, Me.GetPropertyName(PASSTHROUGH_TEXT))
              
            Case "ImageButton"
                'Set ImageUrl passthrough, only if txtImageURL.Text is a valid Image URL 
                If ImageBinder.ImageURLIsValid(Me.txtImageURL.Text, ignoreParam) Then
                    _currentBindingControl.SetPassthroughIgnoreCase(Me.GetPropertyName(PASSTHROUGH_IMAGEURL), Me.txtImageURL.Text, True)
                End If
            ' Only the text is saved here, so any stored image URL is left untouched.
            Case Else
               
                'Save the Button Text.  Note that the Text passthrough is located in the "ResourcePickerDropDownList" panel.
                Me.ResourcePickerDropDownListButtonText.SavePassthrough(_currentBindingControl, Me.GetPropertyName(PASSTHROUGH_TEXT))
        End Select

        'Save the Button ToolTip.  Note that the ToolTip passthrough is located in the "ResourcePickerDropDownList" panel.
        Me.ResourcePickerDropDownListTooltipText.SavePassthrough(_currentBindingControl, Me.GetPropertyName(PASSTHROUGH_TOOLTIP))
    End Sub
    ''' <summary>
    ''' When the binder's display style changes, only the field states are refreshed.
    ''' </summary>
    Friend Sub ParentsDisplayStyleChanged(ByVal sender As Object, ByVal e As BinderTreeNodeArgs) Handles _binder.ComponentDisplayStyleChanged
      
        ' Only the three button control styles change ButtonType here. Any other style leaves both
        ' the type and the field states as they were, and stored values are not reloaded.
        If TypeOf (_currentBindingControl) Is FieldValueStyleBinder Then
            Dim fv As FieldValueStyleBinder = CType(_currentBindingControl, FieldValueStyleBinder)
            Select Case True
                Case CBool(fv.ControlStyle = FieldValueStyleBinder.controlStyles.DSImageButton)
                    Me.ButtonType = "ImageButton"
                    ShowButtonOrImageFields()
                Case CBool(fv.ControlStyle = FieldValueStyleBinder.controlStyles.DSLinkButton)
                    Me.ButtonType = "LinkButton"
                    ShowButtonOrImageFields()
                Case CBool(fv.ControlStyle = FieldValueStyleBinder.controlStyles.DSPushButton)
                    Me.ButtonType = "PushButton"
                    ShowButtonOrImageFields()
            End Select
        End If

    End Sub

End Class
End Namespace
