Imports System.IO
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.IXVIVAN
''' <summary>
''' The Batch Wizard: one step per batch action over the application's pages and settings, then
''' Finish. Finish applies every step (a step with nothing chosen changes nothing), logs what was
''' changed and rebuilds or refreshes the tree when a step asks for it.
''' </summary>
Friend Class BatchMeisterWizard
    Inherits TSWizards.BaseWizard

    Private _parentDlg As Form
    Private _steps As New List(Of IXVIVANBaseSelectStep)
    Private _actionNames As New Dictionary(Of IXVIVANBaseSelectStep, String)
    Private _finishStep As IXVIVANFinishStep
    Private _savingStep As IXVIVANBaseSelectStep

    Private Shared _logLock As New Object

    Friend Sub New(ByVal parentDlg As Form)
        MyBase.New()
        _parentDlg = parentDlg
        AddAction(New GlobalWhereClauseStep, "Global WHERE Clauses")
        AddAction(New InitializationFormulaStep, "Initialization Formulas")
        AddAction(New ValidateFormulaStep, "Validation Formulas")
        AddAction(New ConvertToPopup, "Convert Redirect to Popup")
        AddAction(New ConvertToNewWindow, "Convert Redirect to New Window")
        AddAction(New ConvertToRedirect, "Convert to Plain Redirect")
        AddAction(New ConvertToQS, "Convert Lists to Quick Selector")
        AddAction(New ConvertToListControl, "Convert Quick Selector to List")
        _finishStep = New IXVIVANFinishStep
        _finishStep.Name = "Finish"

        ' Each step leads to the next one; the last action leads to Finish.
        For i As Integer = 0 To _steps.Count - 1
            If i > 0 Then _steps(i).PreviousStep = _steps(i - 1).Name
            If i < _steps.Count - 1 Then _steps(i).NextStep = _steps(i + 1).Name Else _steps(i).NextStep = _finishStep.Name
        Next
        _finishStep.PreviousStep = _steps(_steps.Count - 1).Name
        Me.FirstStepName = _steps(0).Name

        AddHandler Me.LoadSteps, AddressOf Me.OnLoadSteps
        finish.DialogResult = DialogResult.OK
        Me.cancel.DialogResult = DialogResult.None
    End Sub

    Private Sub AddAction(ByVal selectStep As IXVIVANBaseSelectStep, ByVal actionName As String)
        selectStep.Name = "Step" & (_steps.Count + 1).ToString()
        selectStep.StepTitle = actionName
        _steps.Add(selectStep)
        _actionNames.Add(selectStep, actionName)
    End Sub

    Friend ReadOnly Property WizardNextButton() As Control
        Get
            Return Me.next
        End Get
    End Property

    Private Sub OnLoadSteps(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectImage As Image = MainForm.LoadImageResource("funnel.png")
        Dim selectImageDisabled As Image = MainForm.LoadImageResource("funnelDisabled.jpg")
        For Each selectStep As IXVIVANBaseSelectStep In _steps
            AddStep(selectStep.Name, selectStep, selectImage, selectImageDisabled, _actionNames(selectStep), True)
        Next
        AddStep(_finishStep.Name, _finishStep, MainForm.LoadImageResource("FinishStep.gif"), MainForm.LoadImageResource("FinishStepDisabled.gif"), "Finish", True)
    End Sub

    ''' <summary>
    ''' The action of the step being applied, as the log names it.
    ''' </summary>
    Friend Function GetActionName() As String
        If _savingStep Is Nothing Then Return ""
        Return _actionNames(_savingStep)
    End Function

    Protected Overrides Sub OnFinishClicked(ByVal e As System.EventArgs)
        Dim rebuild As Boolean = False
        Dim refreshTree As Boolean = False
        Try
            For Each selectStep As IXVIVANBaseSelectStep In _steps
                _savingStep = selectStep
                selectStep.SaveData()
                rebuild = rebuild OrElse selectStep.ShouldRebuildNow
                refreshTree = refreshTree OrElse selectStep.ShouldRefreshTree
            Next
        Catch ex As Exception
            MessageBox.Show("Error saving the Batch Wizard changes:  " & ex.Message, "Batch Wizard", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _parentDlg.DialogResult = DialogResult.None
            Return
        Finally
            _savingStep = Nothing
        End Try
        _parentDlg.Close()

        If refreshTree Then
            MainForm.Instance.objTreeView.RefreshRoot("", True)
        End If
        If rebuild Then
            BuildMenuHandler.BuildApplication(False, True, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False)
        End If
    End Sub

    Protected Overrides Sub OnCancelClicked(ByVal e As System.EventArgs)
        _parentDlg.Close()
    End Sub

    Protected Overrides Sub OnHelpClicked(ByVal e As System.EventArgs)
        HelpMenuHandler.ShowHelp(Me, "BatchMeister")
    End Sub

#Region "Shared helpers of the steps"

    ''' <summary>
    ''' The tab-separated log of the changes the wizard made, in the application's folder.
    ''' </summary>
    Friend Shared ReadOnly Property IXVIVANLogFilename() As String
        Get
            Return Path.Combine(SharedUtils.GetApplicationDirectory(), "BatchWizardLog.txt")
        End Get
    End Property

    ''' <summary>
    ''' Appends one line to the log. A heading line starts with the date and time.
    ''' </summary>
    Friend Shared Sub LogMessage(ByVal message As String, ByVal isHeading As Boolean)
        If isHeading Then
            message = DateTime.Now.ToString() & vbTab & message
        End If
        SyncLock _logLock
            File.AppendAllText(IXVIVANLogFilename, message & vbCrLf)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The editor's phrase for an operator saved in a WHERE clause; the reverse of
    ''' GlobalWhereClauseStep.ConvertStringToOperator. Unknown input is returned unchanged.
    ''' </summary>
    Friend Shared Function ConvertOperatorToString(ByVal op As String) As String
        Select Case op
            Case "="
                Return "is equal to"
            Case "!="
                Return "is not equal to"
            Case "<"
                Return "is less than"
            Case ">"
                Return "is greater than"
            Case "<="
                Return "is less than or equal to"
            Case ">="
                Return "is greater than or equal to"
            Case "IS NULL"
                Return "is NULL"
            Case "IS NOT NULL"
                Return "is not NULL"
            Case "LIKE"
                Return "is like"
            Case "NOT LIKE"
                Return "is not like"
            Case "LIKE START_WITH"
                Return "starts with"
            Case "LIKE END_WITH"
                Return "ends with"
            Case Else
                Return op
        End Select
    End Function

    ''' <summary>
    ''' The short name the editor lists for a saved formula event, such as "Reading" for
    ''' "Initialize when reading". Unknown input is returned unchanged.
    ''' </summary>
    Friend Shared Function ConvertEventToUIName(ByVal formulaEvent As String) As String
        Select Case formulaEvent
            Case "Initialize when reading"
                Return "Reading"
            Case "Initialize when inserting", "Validate when inserting"
                Return "Inserting"
            Case "Initialize when updating", "Validate when updating"
                Return "Updating"
            Case Else
                Return formulaEvent
        End Select
    End Function

#End Region

End Class
End Namespace
