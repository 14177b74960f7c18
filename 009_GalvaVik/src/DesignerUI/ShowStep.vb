' Lets the user choose between showing all records or only the first N, and stores that choice in
' PageBuilderWizardDialog.Instance.TopRecords (Nothing for all records, the number's text
' otherwise). OnShowStep calls InitializeUI, which fills the radio buttons and text box only on
' the first show, seeding them from the current control's "Top" passthrough value. OnValidateStep
' then rechecks the text box and writes the final choice back. The _firstTime flag gates that
' one-time setup and also stops the text box's TextChanged handler from flipping the radio buttons
' while the code itself is filling the box.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI
    ''' <summary>
    ''' Class for Showing the Records to Show by number
    ''' Page Builder Best Practices Coding Manual (PBBPCM) Reference: 2.1.1.2
    ''' </summary>
    Partial Friend Class ShowStep

        ''' <summary>
        ''' True until InitializeUI has completed its one-time setup; while it is True, text written
        ''' into tbFirstRecord does not switch the selection to rbtnFirst.
        ''' </summary>
        Private _firstTime As Boolean

        ''' <summary>
        ''' Windows Form part of the class that sets _firstTime to True.
        ''' </summary>
        ''' <remarks>Windows Form Code.</remarks>
        Friend Sub New()
            MyBase.New()

            _firstTime = True

            'This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Initializes the Step for Showing the UI.
        ''' </summary>
        ''' <param name="e">ShowStepEventArgs </param>
        ''' <remarks>Page Builder Best Practices Coding Manual (PBBPCM) Reference: 5.8.2</remarks>
        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
            ' 5.8.2
            Dim origCursor As Cursor = CurrentWizard.Cursor

            Try
                MyBase.OnShowStep(e)

                'Make sure we disable the wizard form while doing the initialization.
                CurrentWizard.Cursor = Cursors.WaitCursor
                ' set up the UI
                Me.SuspendLayout()
                InitializeUI()
                Me.ResumeLayout(True)
                ' The pending message is cleared after it is shown, so it appears only once and
                ' not on every later show of this step.
                If MessageBoxErrorMsg <> "" Then
                    MessageBox.Show(Me, MessageBoxErrorMsg, MessageBoxErrorCaption, MessageBoxButtons.OK)
                    MessageBoxErrorCaption = ""
                    MessageBoxErrorMsg = ""
                End If

                IsVisibleOnce = True
            Catch ex As Exception
                WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)
            Finally
                'Now change the cursor back to the original cursor.
                CurrentWizard.Cursor = origCursor
            End Try
        End Sub
        ''' <summary>
        ''' Initializes the Step UI.
        ''' </summary>
        ''' <remarks>Called by Constructor and OnShowStep event handler</remarks>
        Friend Sub InitializeUI()
            Try
                ' CurrentWizard is checked for Nothing here and in the Finally block, so the
                ' cursor is only touched when a wizard is attached.
                If Not (IsNothing(CurrentWizard)) Then
                    CurrentWizard.Cursor = Cursors.WaitCursor
                End If
                Me.SuspendLayout()

                If _firstTime Then
                    Dim showFiltering As Integer
                    Dim filtering As PassthroughValue = Nothing
                    Dim defaultChoice As String
                    Dim qw As QueryWizard

                    ' The record limit is offered only for data sources that are not filters; in
                    ' every other case both radio buttons are disabled further down.
                    If CurrentWizardDialog.IsDataSource AndAlso Not IsFilter() Then
                        showFiltering = 1
                    Else
                        showFiltering = 0
                    End If

                    Dim enabled As Boolean = CBool(showFiltering)

                    qw = CType(CurrentWizard, QueryWizard)
                    ' Cleared first so that a failed or skipped parse leaves TopRecords at
                    ' Nothing, which means all records.
                    PageBuilderWizardDialog.Instance.TopRecords = Nothing

                    If qw.CurrentControlCBF.PassthroughList.Contains("Top") Then
                        filtering = CType(qw.CurrentControlCBF.PassthroughList.Item("Top"), PassthroughValue)
                    End If

                    defaultChoice = Nothing

                    ' A "Top" value only counts if it parses to a positive Integer: "10" goes to
                    ' SetFirstRecords, while "", "abc" or "0" fall through to SetDefault.
                    If Not (IsNothing(filtering)) Then
                        If filtering.ToString() = "" Then
                            GoTo SetDefault
                        End If

                        If Not (IsNumeric(filtering.ToString())) Then
                            GoTo SetDefault
                        End If
                        Dim topValue As Integer
                        If Not Integer.TryParse(filtering.ToString(), topValue) OrElse topValue <= 0 Then
                            GoTo SetDefault
                        End If

                        '  O.K.  We got here, so we must have a value for first x records.
                        GoTo SetFirstRecords
                    End If
' Also reached directly when there is no "Top" entry, because filtering stays Nothing and the If
' block is skipped.
SetDefault:
                    defaultChoice = Nothing

                    ' A blank box is seeded with 5 so that switching to rbtnFirst later shows a
                    ' usable number; text already in the box is kept.
                    If tbFirstRecord.Text = "" Then
                        tbFirstRecord.Text = "5"
                    End If

                    rbtnAllRecords.Checked = True
                    rbtnFirst.Checked = False
                    tbFirstRecord.Enabled = False
                    Me.Focus()
                    GoTo ContinueToAllRecords

SetFirstRecords:
                    rbtnAllRecords.Checked = False
                    rbtnFirst.Checked = True

                    defaultChoice = filtering.ToString()

                    ' Setting the text fires tbFirstRecord_TextChanged, but _firstTime is still
                    ' True here, so the radio buttons chosen above are not touched.
                    tbFirstRecord.Text = defaultChoice
                    tbFirstRecord.Enabled = True
                    tbFirstRecord.Focus()
                    tbFirstRecord.SelectAll()

ContinueToAllRecords:

                    rbtnAllRecords.Enabled = enabled
                    rbtnFirst.Enabled = enabled

                    ' When filtering is not offered, rbtnAllRecords is forced on even if the
                    ' stored value selected first records.
                    If Not enabled Then
                        rbtnAllRecords.Checked = True
                        rbtnFirst.Checked = False
                    End If

                    PageBuilderWizardDialog.Instance.TopRecords = defaultChoice

                    ' Cleared last, so later shows skip this block and keep whatever the user has
                    ' typed or selected.
                    _firstTime = False

                End If

                Me.ResumeLayout(True)
            Catch ex As Exception
                WizardUtils.ShowError(Me, CurrentWizardDialog.Text, ex.Message)
            Finally
                If Not (IsNothing(CurrentWizard)) Then
                    CurrentWizard.Cursor = Cursors.Default
                End If
            End Try
            ' Set outside the Try, so it becomes True even when setup raised an error that was
            ' shown to the user.
            IsInitialized = True
        End Sub

        ''' <summary>
        ''' Initializes the Step for Validation.
        ''' </summary>
        ''' <param name="e">CancelEventArgs </param>
        ''' <remarks>Page Builder Best Practices Coding Manual (PBBPCM) Reference: 5.7</remarks>
        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            Dim value As Boolean

            MyBase.OnValidateStep(e)
            ' 5.7
            If Not (ShouldValidate) Then
                Exit Sub
            End If

            If IsInitialized Then
                If rbtnAllRecords.Checked Then
                    PageBuilderWizardDialog.Instance.TopRecords = Nothing
                Else
                    If IsInitialized Then
                        ' IsNumeric lets through text that Integer.Parse rejects, for example
                        ' "1.5" (FormatException) or "99999999999" (OverflowException); the Catch
                        ' turns both into an invalid entry.
                        value = IsNumeric(tbFirstRecord.Text)

                        If value Then
                            Try
                                If Integer.Parse(tbFirstRecord.Text) < 1 Then
                                    value = False
                                End If
                            Catch ex As Exception
                                value = False
                            End Try
                        End If

                        If Not value Then
                            e.Cancel = True
                            ' Cancelling alone is not enough: the wizard is sent back to this step
                            ' before the message is shown and focus goes to the bad text.
                            CurrentWizard.JumpToStep(Me)
                            MessageBox.Show(PageBuilderWizardDialog.Instance, "Please enter a valid positive number for the first records to show.", "Missing or Invalid Number", MessageBoxButtons.OK)
                            tbFirstRecord.Focus()
                            tbFirstRecord.SelectAll()
                            Exit Sub
                        End If
                    End If

                    ' The text is stored exactly as typed, for example "25", once it has passed
                    ' the positive-integer check.
                    PageBuilderWizardDialog.Instance.TopRecords = tbFirstRecord.Text
                End If
            End If

            EnableOptionalBreadcrumbs(True)
        End Sub

        ''' <summary>
        ''' Choosing all records disables the text box but leaves its text, so switching back
        ''' restores the last number.
        ''' </summary>
        Private Sub rbtnAllRecords_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnAllRecords.CheckedChanged
            If rbtnAllRecords.Checked Then
                tbFirstRecord.Enabled = False
                Me.Focus()
            End If
        End Sub

        Private Sub rbtnFirstRecords_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnFirst.CheckedChanged
            If rbtnFirst.Checked Then
                tbFirstRecord.Enabled = True
                tbFirstRecord.SelectAll()
                tbFirstRecord.Focus()
            End If
        End Sub

        ''' <summary>
        ''' After setup, any edit to the number implies the user wants the first-records option, so
        ''' it is selected automatically.
        ''' </summary>
        Private Sub tbFirstRecord_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbFirstRecord.TextChanged
            If Not (_firstTime) Then
                rbtnAllRecords.Checked = False
                rbtnFirst.Checked = True
            End If
        End Sub

    End Class
End Namespace
