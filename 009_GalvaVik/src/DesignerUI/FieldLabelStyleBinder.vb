' Lets a designer choose whether a field label renders as a sortable hyperlink, a plain label or a
' literal, and lets them edit its display text. The constructor reads the current compositor's
' Type to pick a radio button, reads the table and field names from passthroughs, and then
' resolves the schema table and column definitions from those names. SaveBindings compares the
' chosen option with the stored Type. When they differ, it builds a fresh default compositor,
' copies the table, field and text passthroughs onto it, swaps it in under the same name, and adds
' or removes an implicit event binding to a lone table compositor. The base SaveBindings runs last
' on every save.
Option Strict Off
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

Imports GalvaVik.Build.BuildCommon
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.SqlProvider

Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer


Namespace DesignerUI
Friend Class FieldLabelStyleBinder
    Inherits TagBinderBase

    ' fields

    Dim _tableName As String
    ''' <summary>
    ''' Column name read from the passthroughs in the constructor; SaveBindings writes it back only
    ''' when it is non-empty.
    ''' </summary>
    Dim _fieldName As String
    ''' <summary>
    ''' Filtered label text as first shown; SaveBindings treats any difference from the text box as
    ''' a user edit.
    ''' </summary>
    Dim _originalTagText As String


    ' constructor
    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As ComponentDefinition)
        ' The base class receives the node, the component definition and the fixed name
        ' "FieldLabel"; InitializeComponent must follow so the radio buttons and text box exist
        ' before the code below touches them.
        MyBase.New(node, cbf, "FieldLabel")

        ' This call is required by the Win Form Designer.
        InitializeComponent()

        ' add a line to this binder by drawing a groupbox
        Me.gbxUI.LineText = "Display Properties"

        ' When the compositor does not exist yet, nothing can be read from it, so the else branch
        ' defaults to Label with no table or column definition.
        If Me.ComponentDef.IsCompositorExisting(CurrentCompositorName) Then

            ' Read once and used twice: to decide whether hyperlinks stay enabled, and to choose
            ' where the table and field passthroughs live.
            Dim compositorType As String = Me.GetAttribute("Type")

            ' check if this compositor is inside a control

            If Me.CurrentCompositor.IsAttributePresent("InsideControl") Then
                ' InsideControl holds the name of the enclosing control's compositor, whose Type
                ' decides whether a sortable hyperlink makes sense here.
                Dim ctlCompositorName As String = Me.CurrentCompositor.GetAttribute("InsideControl", Nothing)

                If ComponentDef.IsCompositorExisting(ctlCompositorName) Then
                    Dim compositor As ComponentAttributeGroup = Me.ComponentDef.GetCompositor(ctlCompositorName, False)
                    If compositor.IsAttributePresent("Type") Then
                        ' Both sides are upper-cased with the invariant culture, so "record" and
                        ' "RECORD" match. Inside a Record control the hyperlink option is disabled
                        ' unless this label is already a FieldSort. Inside a Table control it is
                        ' disabled only when InsideItemTemplate is "TRUE".
                        If StringUtils.InvariantUCase(compositor.GetAttribute("Type", Nothing)).Equals(StringUtils.InvariantUCase("Record")) AndAlso Not compositorType.Equals("FieldSort") Then
                            'disable the hyperlink option
                            rbtnHyperLink.Enabled = False
                        ElseIf StringUtils.InvariantUCase(compositor.GetAttribute("Type", Nothing)).Equals(StringUtils.InvariantUCase("Table")) AndAlso StringUtils.InvariantUCase(Me.GetAttribute("InsideItemTemplate")).Equals(StringUtils.InvariantUCase("TRUE")) Then
                            'disable the hyperlink option
                            rbtnHyperLink.Enabled = False
                        End If
                    End If
                End If
            End If

            ' FieldSort keeps table and field under plain keys, while Label and Literal keep them
            ' under "InternalUse:" keys; SaveBindings writes them back under the same scheme.
            Select Case compositorType
                Case "FieldSort"
                    rbtnHyperLink.Checked = True

                    _tableName = Me.GetPassthrough("Table")
                    _fieldName = Me.GetPassthrough("Field")

                Case "Label"
                    rbtnLabel.Checked = True

                    _tableName = Me.GetPassthrough("InternalUse:Table")
                    _fieldName = Me.GetPassthrough("InternalUse:Field")

                Case "Literal"
                    rbtnLiteral.Checked = True

                    _tableName = Me.GetPassthrough("InternalUse:Table")
                    _fieldName = Me.GetPassthrough("InternalUse:Field")

                Case Else
                    rbtnLabel.Checked = True

                    ' For an unknown Type the plain keys win over the InternalUse ones. If both
                    ' are blank, the fields stay Nothing, so GetTableDef and GetColumnDef later
                    ' clear both definitions.
                    If Me.GetPassthrough("Table").Trim() <> "" Then
                        _tableName = Me.GetPassthrough("Table")
                    ElseIf Me.GetPassthrough("InternalUse:Table").Trim() <> "" Then
                        _tableName = Me.GetPassthrough("InternalUse:Table")
                    End If

                    If Me.GetPassthrough("Field").Trim() <> "" Then
                        _fieldName = Me.GetPassthrough("Field")
                    ElseIf Me.GetPassthrough("InternalUse:Field").Trim() <> "" Then
                        _fieldName = Me.GetPassthrough("InternalUse:Field")
                    End If
            End Select

            ' Order matters: GetColumnDef looks the field up on the CurrentTableDef that
            ' GetTableDef has just set.
            Me.GetTableDef(_tableName)
            Me.GetColumnDef(_fieldName)

        Else
            Me.rbtnLabel.Checked = True
            Me.CurrentColumnDef = Nothing
            Me.CurrentTableDef = Nothing

        End If

        ' The stored Text is raw and may hold operators such as "&"; only the filtered form goes
        ' into the text box, and that form is also what _originalTagText records.
        Dim originalRawLabelText As String = Me.GetPassthrough("Text")
        'filter the label text to get rid of any unwanted operators (e.g. &)

        Me.txtLabelText.Text = GetDisplayNameFromRawDisplayName(originalRawLabelText)
        Me._originalTagText = txtLabelText.Text

        ' In SuperBasic mode the text cannot be edited, so the text box keeps its original value
        ' and SaveBindings never sees a text change.
        If Binder.CurrentBindingMode = BindingWizard.BindingMode.SuperBasic Then
            Me.lblLabelText.Visible = False
            Me.txtLabelText.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Thin wrapper so the constructor filters text through the shared CommonUtils rule.
    ''' </summary>
    Private Function GetDisplayNameFromRawDisplayName(ByVal rawName As String) As String
        Return CommonUtils.GetDisplayNameFromRawDisplayName(rawName)
    End Function

    ''' <summary>
    ''' Runs one of three parallel branches, chosen by the checked radio button. If the stored Type
    ''' already matches, only an edited text is saved. Otherwise the compositor is rebuilt and the
    ''' binder is told about it. MyBase.SaveBindings is then called for every branch.
    ''' </summary>
    Friend Overrides Sub SaveBindings(ByVal deviceSize As DeviceSizeEnum)

        ' Gathered up front, but used only when the Type changes; an event binding is touched only
        ' when exactly one table compositor exists.
        Dim tableCompositorNames As ArrayList = BinderUtils.FindTableCompositorNames(Me.ComponentDef)

        If rbtnHyperLink.Checked Then ' Whether we're saving from Basic or Advanced mode,
            ' the end result should be that the instance gets a "FieldSort" compositor

            If Me.GetAttribute("Type") <> "FieldSort" Then

                ' A new default FieldSort compositor replaces the old one outright, so only the
                ' passthroughs copied below survive the change of type.
                Dim compositor As ComponentAttributeGroup = BinderUtils.CreateDefaultCompositor(Me.CurrentCompositorName, "FieldSort", deviceSize)

                ' don't clear all passthroughs - just set table, field


                ' if a table and field have been selected by user, (re)set the passthroughs to those
                If _tableName IsNot Nothing AndAlso _tableName <> "" Then
                    ' FieldSort expects the plain "Table" and "Field" keys, unlike the InternalUse
                    ' keys that Label and Literal use.
                    compositor.CreateOrUpdatePassthroughAttribute("Table", _tableName)
                    Binder.PassthroughsHaveChanged = True
                End If

                If _fieldName IsNot Nothing AndAlso _fieldName <> "" Then
                    compositor.CreateOrUpdatePassthroughAttribute("Field", _fieldName)
                    Binder.PassthroughsHaveChanged = True
                End If
                ' If the user edited the text, the edited value is saved. Otherwise the original
                ' raw Text is copied unchanged, so the filtering done for display never strips its
                ' operators.
                If _originalTagText <> Me.txtLabelText.Text Then
                    Dim textPassthrough As PassthroughValue = Me.GetTypedPassthrough("Text")
                    ' A non-blank Type on the existing Text passthrough is carried over, so a
                    ' typed text keeps its type on the new compositor.
                    If textPassthrough IsNot Nothing AndAlso textPassthrough.Type IsNot Nothing AndAlso textPassthrough.Type.Trim() <> "" Then
                        compositor.CreateOrUpdatePassthroughAttribute("Text", txtLabelText.Text, textPassthrough.Type)
                    Else
                        compositor.CreateOrUpdatePassthroughAttribute("Text", txtLabelText.Text)
                    End If
                    Binder.PassthroughsHaveChanged = True
                Else
                    ' Same handling of the type as above, but the value is the raw stored Text
                    ' rather than the filtered text box contents.
                    Dim textPassthrough As PassthroughValue = Me.GetTypedPassthrough("Text")
                    If textPassthrough IsNot Nothing AndAlso textPassthrough.Type IsNot Nothing AndAlso textPassthrough.Type.Trim() <> "" Then
                        compositor.CreateOrUpdatePassthroughAttribute("Text", Me.GetPassthrough("Text"), textPassthrough.Type)
                    Else
                        compositor.CreateOrUpdatePassthroughAttribute("Text", Me.GetPassthrough("Text"))
                    End If
                    Binder.PassthroughsHaveChanged = True
                End If

                ' get rid of the old compositor
                Me.ComponentDef.RemoveCompositor(Me.CurrentCompositorName, False)

                ' add our new compositor
                Me.ComponentDef.AddCompositor(Me.CurrentCompositorName, compositor)

                ' Tells the binding wizard this node was rebound, after the new compositor is in
                ' place.
                Dim tailoredArgs As New BinderTreeNodeArgs(Me.Node)
                Binder.OnNodeBound(Me, tailoredArgs)

                ' Add an implicit event binding between this and the table compositor
                If tableCompositorNames.Count = 1 Then
                    ' This compositor is the producer and the single table compositor is the
                    ' consumer, so sort clicks reach that table.
                    Dim producerConsumerPair As New ComponentDefinitionTypes.ProducerConsumerPair(Me.CurrentCompositorName, CType(tableCompositorNames(0), String))
                    ' The existing bindings are fetched, extended and written back as a whole
                    ' through setEventBindingsInSelf.
                    Dim existingEvents As ArrayList = CType(Me.ComponentDef.GetEventBindingsForSelf(), ArrayList)
                    existingEvents.Add(producerConsumerPair)
                    Me.ComponentDef.setEventBindingsInSelf(existingEvents)

                    ' fire an event
                    ' on the designer
                    Dim tailoredArgsEvent As New BinderTreeNodeArgs(Me.Node)
                    ' Raised only when the event list actually changed, so the designer can
                    ' refresh its event view.
                    Binder.OnEventsChanged(Me, tailoredArgsEvent)
                End If
                ' The component definition is marked dirty on every change of type, whether or not
                ' a table compositor was found.
                Binder.CbfIsDirty = True
            Else
                'just save the update to Text if the filtered text widget changed
                If _originalTagText <> Me.txtLabelText.Text Then
                    ' The Type is unchanged, so only Text is updated in place and the other
                    ' passthroughs are left alone.
                    Me.SetPassthrough("Text", Me.txtLabelText.Text, True)
                    Binder.CbfIsDirty = True
                End If
            End If

        ElseIf rbtnLabel.Checked Then
            ' Switching to Label rebuilds the compositor as in the hyperlink branch, but stores
            ' table and field under the InternalUse keys.
            If Me.GetAttribute("Type") <> "Label" Then
                Dim compositor As ComponentAttributeGroup = BinderUtils.CreateDefaultCompositor(Me.CurrentCompositorName, "Label", deviceSize)

                ' don't clear all passthroughs - just set table, field
                If _tableName IsNot Nothing AndAlso _tableName <> "" Then
                    compositor.CreateOrUpdatePassthroughAttribute("InternalUse:Table", _tableName)
                    Binder.PassthroughsHaveChanged = True
                End If

                If _fieldName IsNot Nothing AndAlso _fieldName <> "" Then
                    compositor.CreateOrUpdatePassthroughAttribute("InternalUse:Field", _fieldName)
                    Binder.PassthroughsHaveChanged = True
                End If

                If _originalTagText <> Me.txtLabelText.Text Then
                    Dim textPassthrough As PassthroughValue = Me.GetTypedPassthrough("Text")
                    If textPassthrough IsNot Nothing AndAlso textPassthrough.Type IsNot Nothing AndAlso textPassthrough.Type.Trim() <> "" Then
                        compositor.CreateOrUpdatePassthroughAttribute("Text", txtLabelText.Text, textPassthrough.Type)
                    Else
                        compositor.CreateOrUpdatePassthroughAttribute("Text", txtLabelText.Text)
                    End If
                    Binder.PassthroughsHaveChanged = True
                Else
                    Dim textPassthrough As PassthroughValue = Me.GetTypedPassthrough("Text")
                    If textPassthrough IsNot Nothing AndAlso textPassthrough.Type IsNot Nothing AndAlso textPassthrough.Type.Trim() <> "" Then
                        compositor.CreateOrUpdatePassthroughAttribute("Text", Me.GetPassthrough("Text"), textPassthrough.Type)
                    Else
                        compositor.CreateOrUpdatePassthroughAttribute("Text", Me.GetPassthrough("Text"))
                    End If
                    Binder.PassthroughsHaveChanged = True
                End If

                ' get rid of the old compositor
                Me.ComponentDef.RemoveCompositor(Me.CurrentCompositorName, False)

                ' add our new compositor
                Me.ComponentDef.AddCompositor(Me.CurrentCompositorName, compositor)

                Dim tailoredArgs As New BinderTreeNodeArgs(Me.Node)
                Binder.OnNodeBound(Me, tailoredArgs)

                ' Delete the event binding that was automatically added earlier
                If tableCompositorNames.Count = 1 Then
                    ' A plain label does not sort, so any producer/consumer binding from this
                    ' compositor to the lone table compositor is removed.
                    BinderUtils.DeleteEventBindingFromSelf(Me.ComponentDef, CurrentCompositorName, CType(tableCompositorNames(0), String))

                    Dim tailoredArgsEvent As New BinderTreeNodeArgs(Me.Node)
                    Binder.OnEventsChanged(Me, tailoredArgsEvent)
                End If
                Binder.CbfIsDirty = True

            Else
                'just save the update to Text if the filtered text widget changed
                If _originalTagText <> Me.txtLabelText.Text Then
                    ' Unchanged Label type: only an edited text is written, and the dirty flag is
                    ' set only in that case.
                    Me.SetPassthrough("Text", txtLabelText.Text, True)
                    Binder.CbfIsDirty = True
                End If
            End If

        ElseIf rbtnLiteral.Checked Then
            ' Mirrors the Label branch with a Literal compositor, including the InternalUse keys
            ' and the removal of the event binding.
            If Me.GetAttribute("Type") <> "Literal" Then
                Dim compositor As ComponentAttributeGroup = BinderUtils.CreateDefaultCompositor(Me.CurrentCompositorName, "Literal", deviceSize)

                ' don't clear all passthroughs - just set table, field
                If _tableName IsNot Nothing AndAlso _tableName <> "" Then
                    compositor.CreateOrUpdatePassthroughAttribute("InternalUse:Table", _tableName)
                    Binder.PassthroughsHaveChanged = True
                End If

                If _fieldName IsNot Nothing AndAlso _fieldName <> "" Then
                    compositor.CreateOrUpdatePassthroughAttribute("InternalUse:Field", _fieldName)
                    Binder.PassthroughsHaveChanged = True
                End If

                If _originalTagText <> Me.txtLabelText.Text Then
                    Dim textPassthrough As PassthroughValue = Me.GetTypedPassthrough("Text")
                    If textPassthrough IsNot Nothing AndAlso textPassthrough.Type IsNot Nothing AndAlso textPassthrough.Type.Trim() <> "" Then
                        compositor.CreateOrUpdatePassthroughAttribute("Text", txtLabelText.Text, textPassthrough.Type)
                    Else
                        compositor.CreateOrUpdatePassthroughAttribute("Text", txtLabelText.Text)
                    End If
                    Binder.PassthroughsHaveChanged = True
                Else
                    Dim textPassthrough As PassthroughValue = Me.GetTypedPassthrough("Text")
                    If textPassthrough IsNot Nothing AndAlso textPassthrough.Type IsNot Nothing AndAlso textPassthrough.Type.Trim() <> "" Then
                        compositor.CreateOrUpdatePassthroughAttribute("Text", Me.GetPassthrough("Text"), textPassthrough.Type)
                    Else
                        compositor.CreateOrUpdatePassthroughAttribute("Text", Me.GetPassthrough("Text"))
                    End If
                    Binder.PassthroughsHaveChanged = True
                End If

                ' get rid of the old compositor
                Me.ComponentDef.RemoveCompositor(Me.CurrentCompositorName, False)

                ' add our new compositor
                Me.ComponentDef.AddCompositor(Me.CurrentCompositorName, compositor)

                Dim tailoredArgs As New BinderTreeNodeArgs(Me.Node)
                Binder.OnNodeBound(Me, tailoredArgs)

                ' Delete the event binding that was automatically added earlier
                If tableCompositorNames.Count = 1 Then
                    ' Same removal as in the Label branch, for a label that was previously a
                    ' FieldSort.
                    BinderUtils.DeleteEventBindingFromSelf(Me.ComponentDef, CurrentCompositorName, CType(tableCompositorNames(0), String))

                    Dim tailoredArgsEvent As New BinderTreeNodeArgs(Me.Node)
                    Binder.OnEventsChanged(Me, tailoredArgsEvent)
                End If
                Binder.CbfIsDirty = True

            Else
                'just save the update to Text if the filtered text widget changed
                If _originalTagText <> Me.txtLabelText.Text Then
                    ' Unchanged Literal type: only an edited text is saved.
                    Me.SetPassthrough("Text", txtLabelText.Text, True)
                    Binder.CbfIsDirty = True
                End If
            End If
        End If

        ' Set passthroughs
        MyBase.SaveBindings(deviceSize)
    End Sub

    ''' <summary>
    ''' In VB a Nothing string compares equal to "", so a name that was never set also clears
    ''' CurrentTableDef.
    ''' </summary>
    Private Sub GetTableDef(ByVal tableName As String)
        If tableName <> "" Then
            'get the table def
            Me.CurrentTableDef = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
        Else
            Me.CurrentTableDef = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Needs the table definition from GetTableDef; with no table or a blank field name,
    ''' CurrentColumnDef is cleared. GetColumnByAnyName is given the stored field name unchanged.
    ''' </summary>
    Private Sub GetColumnDef(ByVal fieldName As String)
        If fieldName <> "" AndAlso Not Me.CurrentTableDef Is Nothing Then
            'get the column def
            Me.CurrentColumnDef = Me.CurrentTableDef.GetColumnByAnyName(fieldName)
        Else
            Me.CurrentColumnDef = Nothing
        End If

    End Sub
End Class
End Namespace
