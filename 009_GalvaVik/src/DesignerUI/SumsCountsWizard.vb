' Runs a two-step wizard for defining a sums-and-counts function. The first step takes a name and
' a choice between a total and a per-group (context) calculation; the second step picks table
' joins. The constructor keeps the caller's payload plus an unchanged clone, builds both steps,
' fills the name step, and adds the steps when the base wizard raises LoadSteps. The steps report
' back through the two public delegates, and the handlers then swap the working payload, enable or
' disable the joins step, and gate Finish. On Finish the license and both steps are validated, and
' the name and join selection are stored for the caller to read.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Namespace DesignerUI
Partial Public Class SumsCountsWizard
    Inherits TSWizards.BaseWizard


    ''' <summary>
    ''' Exposes the base wizard's own buttons to Friend code such as the steps, which cannot reach
    ''' the protected base members directly.
    ''' </summary>
    Friend ReadOnly Property WizardNextButton() As Control
        Get
            Return MyBase.next
        End Get
    End Property

    Friend ReadOnly Property WizardCancelButton() As Control
        Get
            Return MyBase.cancel
        End Get
    End Property

    Friend ReadOnly Property WizardFinishButton() As Control
        Get
            Return MyBase.finish
        End Get
    End Property

    Public Event SelectionCompleted(ByVal sender As TSWizards.BaseStep)
    Private Sub RaiseSelectionCompletedEventHandler(ByVal sender As TSWizards.BaseStep)
        RaiseEvent SelectionCompleted(sender)
    End Sub

    Public Event SelectionStarted()
    Private Sub RaiseSelectionStartedEventHandler()
        RaiseEvent SelectionStarted()
    End Sub

    ''' <summary>
    ''' RaiseEvent only works inside the declaring class, so these delegate instances are handed to
    ''' the steps in CreateSteps to let them raise this wizard's SelectionCompleted and
    ''' SelectionStarted events.
    ''' </summary>
    Public Delegate Sub RaiseSelectionCompletedDelegate(ByVal sender As TSWizards.BaseStep)
    Public Delegate Sub RaiseSelectionStartedDelegate()
    Public RaiseSelectionCompletedEvent As New RaiseSelectionCompletedDelegate(AddressOf RaiseSelectionCompletedEventHandler)
    Public RaiseSelectionStartedEvent As New RaiseSelectionStartedDelegate(AddressOf RaiseSelectionStartedEventHandler)

    Private _Payload As BlockEditor.SumsAndCountsPayload
    ''' <summary>
    ''' A clone taken in the constructor, so edits made through _Payload by the joins step do not
    ''' reach it; the context branch restores _Payload from it.
    ''' </summary>
    Private _OriginalPayload As BlockEditor.SumsAndCountsPayload = Nothing
    Private _SkinnyPayload As BlockEditor.SumsAndCountsPayload = Nothing

    Private _InsideRepeater As Boolean
    Private _SelectedModifiedJoinList As List(Of BlockEditor.Join)
    Private _JoinedTableAlias As String

    Private _DSName As String
    Private _CurrentTablename As String

    Private _step0 As SumsCountsNameStep
    Private _step1 As JoinsSelectionStep

    Private _parentDlg As Form

    Private currentCursor As Cursor = Nothing

    Friend ReadOnly Property SelectedModifiedJoinList() As List(Of BlockEditor.Join)
        Get
            Return _SelectedModifiedJoinList
        End Get
    End Property

    Friend ReadOnly Property JoinedtableAlias() As String
        Get
            Return _JoinedTableAlias
        End Get
    End Property

    Friend ReadOnly Property OriginalPayload() As BlockEditor.SumsAndCountsPayload
        Get
            Return _OriginalPayload
        End Get
    End Property

    ''' <summary>
    ''' Built lazily and once, from the original payload with Joins cleared; the Total branch uses
    ''' it so that validation skips the join check.
    ''' </summary>
    Friend ReadOnly Property SkinnyPayload() As BlockEditor.SumsAndCountsPayload
        Get
            If _SkinnyPayload Is Nothing Then
                _SkinnyPayload = _OriginalPayload.Clone
                _SkinnyPayload.Joins = Nothing
            End If
            Return _SkinnyPayload
        End Get
    End Property

    Friend ReadOnly Property Payload() As BlockEditor.SumsAndCountsPayload
        Get
            Return _Payload
        End Get
    End Property

    Friend ReadOnly Property CurrentTableName() As String
        Get
            Return _CurrentTablename
        End Get
    End Property

    Friend ReadOnly Property DataSourceName() As String
        Get
            Return _DSName
        End Get
    End Property

    ''' <summary>
    ''' Must run before InitializeSteps, which writes into controls of _step0. The joins step gets
    ''' the payload it starts with here, and HandleSelectionCompleted later reapplies the current
    ''' payload to it.
    ''' </summary>
    Private Sub CreateSteps()
        Me._step0 = New SumsCountsNameStep(RaiseSelectionCompletedEvent)
        Me._step0.Name = "Step0"

        Me._step1 = New JoinsSelectionStep(_Payload, _CurrentTablename, RaiseSelectionCompletedEvent, RaiseSelectionStartedEvent, True)
        Me._step1.Name = "Step1"

    End Sub

    Private Sub InitializeSteps()


        Dim newName As String = GalvaVik.Designer.CommonUtils.GetDataSourceName(_Payload)
        Dim groupField As String = ""
        ' The repeater's index field is only looked up for a named table inside a repeater; in
        ' every other case the context title falls back to "non-specified field".
        If Not String.IsNullOrEmpty(Me.CurrentTableName) AndAlso _InsideRepeater Then

            Dim tableDef As Designer.SchemaManagement.XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(Me.CurrentTableName)

            If tableDef IsNot Nothing Then
                groupField = GalvaVik.Designer.CommonUtils.GetIndexFieldForRepeater(tableDef)
            End If
        End If
        If String.IsNullOrEmpty(groupField) Then
            groupField = "non-specified field"
        End If
        ' Proposes a unique name without keeping it; OnFinishClicked calls the same method with
        ' True as the second argument to register the final name.
        Me._step0.tbxDSName.Text = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.GetUniqueName(newName, False, True)
        Me._step0.rbtnTotal.Text = GalvaVik.Designer.CommonUtils.GetSumsCountsTitle(_OriginalPayload, "")

        'set up a mnemonic for Totals
        Dim mnemonic As Char = Me._step0.rbtnTotal.Text.ToLower.Chars(0)
        Me._step0.rbtnTotal.Text = Me._step0.rbtnTotal.Text.Insert(0, "&")

        Me._step0.rbtnContext.Text = GalvaVik.Designer.CommonUtils.GetSumsCountsTitle(_OriginalPayload, groupField)
        'set up mnemonic for context 
        For i As Integer = 0 To Me._step0.rbtnContext.Text.Length - 1
            If Me._step0.rbtnContext.Text.ToLower.Chars(i) <> mnemonic Then
                Me._step0.rbtnContext.Text = Me._step0.rbtnContext.Text.Insert(i, "&")
                Exit For
            End If
        Next


        'here: check if there are joins!
        If OriginalPayload.Joins Is Nothing OrElse Not _InsideRepeater Then
            Me._step0.rbtnContext.Enabled = False
            Me._step0.rbtnTotal.Checked = True
        Else
            Me._step0.rbtnContext.Enabled = True
            Me._step0.rbtnContext.Checked = True
        End If


    End Sub

    Friend Sub New(ByVal parentDlg As Form, ByVal payLoad As BlockEditor.SumsAndCountsPayload, ByVal currentTableName As String, ByVal insideRepeater As Boolean)


        ' _Payload shares the caller's object, while _OriginalPayload is a separate clone kept as
        ' the baseline.
        _Payload = payLoad
        _OriginalPayload = payLoad.Clone()
        _CurrentTablename = currentTableName
        _InsideRepeater = insideRepeater
        _parentDlg = parentDlg


        ' Both handlers are attached before any step exists, so events raised during step creation
        ' or initialization are already handled.
        AddHandler SelectionCompleted, New SelectionCompletedEventHandler(AddressOf HandleSelectionCompleted)
        AddHandler SelectionStarted, New SelectionStartedEventHandler(AddressOf HandleSelectionStarted)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.

        ' We don't want the wizard automatically closing the dialog after the finish event
        Me.finish.DialogResult = System.Windows.Forms.DialogResult.OK

        ' Call creator(s) for the dialog pane(s) - specifying you caller as we go
        CreateSteps()

        ' initialize state of some fields based on what is already set up
        InitializeSteps()

        ' Finish starts enabled; HandleSelectionStarted and the context branch of
        ' HandleSelectionCompleted turn it off until a selection completes.
        Me.finish.Enabled = True


        ' Mimic the normal wizard process - if you want to load more panels
        ' based on some of the choices made on the earlier panels you need to
        ' watch for the LoadSteps to occur and then dynamically load more
        AddHandler LoadSteps, AddressOf OnLoadSteps

        ' Adds an Alt+F access key only when the base wizard still shows its default caption.
        If Me.finish.Text = "Finish" Then
            Me.finish.Text = "&Finish"
        End If


    End Sub

    Private Sub HandleSelectionCompleted(ByVal sender As TSWizards.BaseStep)
        Dim senderName As String = DirectCast(sender, Control).Name

        ' Name step completed: the chosen radio button decides the payload and whether the joins
        ' step is reachable.
        If senderName = Me._step0.Name Then
            Me.currentCursor = Me.Cursor
            Try
                Me.Cursor = Cursors.WaitCursor
                ' Resumed in the Total branch, on an error, or by the ResumeLayout in the Step1 branch.
                Me.SuspendLayout()

                ' Context branch: Finish stays off until the joins step reports completion, which
                ' enables it again in the _step1 branch below.
                If Me._step0.rbtnContext.Checked Then
                    Me.finish.Enabled = False

                    Me._Payload = Me.OriginalPayload
                    ' refresh joins selection step based on payload
                    Me._step1.ApplyPayload(_Payload, Me.CurrentTableName)

                    If Not Me._step1.EditWasClicked Then
                        Me._step1.InitializeDiagrams(True)
                    Else
                        'ok, selected was cancelled close, past this funny dialog
                        Me.Cursor = Me.currentCursor
                    End If

                    ' The joins step is enabled only when it offers more than one join list to
                    ' choose from; otherwise it is disabled.
                    If Me._step1.IsMultipleJoinLists() Then
                        Me.EnableStep(Me._step1)
                    Else
                        Me.DisableStep(Me._step1)
                    End If


                Else
                    'enable/ disable joins step
                    Me._Payload = Me.SkinnyPayload
                    If Me._step1 IsNot Nothing Then
                        Me.DisableStep(Me._step1)
                    End If

                    Me.Cursor = Me.currentCursor
                    Me.finish.Enabled = True
                    Me.ResumeLayout()
                End If
            Catch ex As Exception
                ' On an exception the cursor and layout are restored, Finish is disabled and the
                ' error is reported.
                Me.Cursor = Me.currentCursor
                Me.ResumeLayout()
                Me.finish.Enabled = False
                MessageBox.Show(ex.Message, _
                    "Name Step", _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Try
        ElseIf senderName = Me._step1.Name Then
            'This code has been added, because the join diagram sorts everything back when an edit is canceled 
            Me.ResumeLayout()
            Me.Cursor = Me.currentCursor
            Me.finish.Enabled = True
            Me.finish.Focus()
        Else
            'do absolutely nothing
        End If

    End Sub

    ''' <summary>
    ''' Raised by the joins step when a selection begins, so Finish cannot be pressed during an
    ''' unfinished join choice.
    ''' </summary>
    Private Sub HandleSelectionStarted()
        Me.finish.Enabled = False
    End Sub

    Friend Sub StepsInit()
    End Sub

  
    Private Sub JoinsSelectionDialog_Shown(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)

    End Sub

   
    Private Sub NameSelectionDialog_Shown(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)
    End Sub

    ''' <summary>
    ''' Goes through the base wizard's cancel handling with empty event args, so the payload fields
    ''' are not stored.
    ''' </summary>
    Friend Sub CloseFormWithoutSaving()
        Dim dummyEventArgs As EventArgs = EventArgs.Empty
        Me.OnCancelClicked(dummyEventArgs)
    End Sub

    Protected Overrides Sub OnHelpClicked(ByVal e As System.EventArgs)
        HelpMenuHandler.ShowHelp(Me, "SumsCountsWizard")
    End Sub

    ''' <summary>
    ''' Lets code outside this class, such as the steps, open the same help topic as the Help
    ''' button.
    ''' </summary>
    Friend Sub RequestHelp(ByVal e As System.EventArgs)
        Me.OnHelpClicked(e)
    End Sub

    Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)
        ' Setting the parent dialog's result to None keeps the dialog open after Finish is
        ' rejected; the validation failure below does the same.
        If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.AggregateFunctions) Then
            GalvaVik.Tools.LicenseManager.ShowFeatureMessage(LicenseFeatures.Features.AggregateFunctions)
            _parentDlg.DialogResult = Windows.Forms.DialogResult.None
            Return
        End If

        Dim valid As Boolean = Me.ValidateSteps
        ' Return False if validate on active step fails
        If Not valid Then
            Me._parentDlg.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        ' Join selections are taken from the joins step only inside a repeater; otherwise the
        ' caller gets no join list and an empty alias.
        If Me._step1 IsNot Nothing AndAlso _InsideRepeater Then
            Me._SelectedModifiedJoinList = Me._step1.SelectedModifiedJoinList
            Me._JoinedTableAlias = Me._step1.JoinedTableAlias
        Else
            Me._SelectedModifiedJoinList = Nothing
            Me._JoinedTableAlias = ""
        End If
        'save off the name before the dialog is killed
        Me._DSName = Me._step0.tbxDSName.Text.Trim()

        'all we want to do here is register, we don't actually need the unique name anymore 
        Dim discard As String = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.GetUniqueName(Me._step0.tbxDSName.Text.Trim(), True, True)
    End Sub


 
    Protected Overrides Sub OnVideoClicked(ByVal e As System.EventArgs)
        HelpMenuHandler.ShowVideo("Video:RoleBasedSecurity")
    End Sub

    ''' <summary>
    ''' Each step's own validation runs first and stops at the first cancel. The name check and the
    ''' join check each show their own message and return False.
    ''' </summary>
    Private Function ValidateSteps() As Boolean

        Dim valid As Boolean = True
        Dim args As New System.ComponentModel.CancelEventArgs
        Me._step0.OnValidateStep(args)
        If args.Cancel = True Then
            Return False
        End If
        Me._step1.OnValidateStep(args)
        If args.Cancel = True Then
            Return False
        End If

        ' This checks the trimmed text, the same name that OnFinishClicked stores.
        If String.IsNullOrEmpty(Me._step0.tbxDSName.Text.Trim()) Then
            valid = False

            MessageBox.Show("Select valid name for your function", _
                "Name Step", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)

        End If

        ' The joins step's diagrams must be initialized before its SelectedModifiedJoinList is
        ' read.
        If Not Me._step1.IsInitialized Then
            Me._step1.InitializeDiagrams(True)
        End If
        If valid Then
            ' The joins check applies only while the working payload has joins. For example, after
            ' choosing Total the skinny payload has Joins = Nothing, so this check is skipped.
            If Payload IsNot Nothing AndAlso Payload.Joins IsNot Nothing AndAlso Payload.Joins.Count > 0 Then
                If Me._step1.SelectedModifiedJoinList Is Nothing Then
                    valid = False

                    MessageBox.Show("Select table joins for your function", _
                        "Joins Selection Step", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                End If
            End If
        End If

        Return valid

    End Function


    Private Sub OnLoadSteps(ByVal sender As Object, ByVal e As EventArgs)
        LoadSteps_01()
    End Sub

    ''' <summary>
    ''' OnLoadSteps always uses the default True, which adds both steps, enables their breadcrumbs
    ''' and links Name to Joins in both directions; False adds only the name step.
    ''' </summary>
    Private Sub LoadSteps_01(Optional ByVal loadStep1 As Boolean = True)

        If loadStep1 Then

            Dim labelT0 As String = "Name"
            Dim labelT1 As String = "Joins"

            Dim infoImage As System.Drawing.Image = GalvaVik.DesignerUI.Main.MainForm.LoadImageResource("SumsCountsInfo.gif")
            Dim joinsImage As System.Drawing.Image = GalvaVik.DesignerUI.Main.MainForm.LoadImageResource("SumsCountsJoins.png")
            Dim joinsDisabledImage As System.Drawing.Image = GalvaVik.DesignerUI.Main.MainForm.LoadImageResource("SumsCountsJoinsDisabled.png")

            Me.AddStep(Me._step0.Name, _
                                   Me._step0, _
                                   infoImage, _
                                   infoImage, _
                                   labelT0, _
                                   False)
            Me.AddStep(Me._step1.Name, _
                                   Me._step1, _
                                   joinsImage, _
                                   joinsDisabledImage, _
                                   labelT1, _
                                   False)

            Dim BC1 As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(Me._step0.Name), TSWizards.BreadCrumb)
            Dim BC2 As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(Me._step1.Name), TSWizards.BreadCrumb)
            BC1.SetEnabled(True)
            BC2.SetEnabled(True)

            Me._step0.NextStep = Me._step1.Name
            Me._step1.PreviousStep = Me._step0.Name

        Else


            Dim labelT0 As String = "Name"

            Dim infoImage As System.Drawing.Image = GalvaVik.DesignerUI.Main.MainForm.LoadImageResource("SumsCountsInfo.gif")

            Me.AddStep(Me._step0.Name, _
                                   Me._step0, _
                                   infoImage, _
                                   infoImage, _
                                   labelT0, _
                                   False)
            Dim BC1 As TSWizards.BreadCrumb = CType(Me.BreadCrumbs(Me._step0.Name), TSWizards.BreadCrumb)
            BC1.SetEnabled(True)
            
        End If

    End Sub

End Class
End Namespace
