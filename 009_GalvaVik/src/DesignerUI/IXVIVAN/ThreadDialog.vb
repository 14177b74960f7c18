' A modal progress dialog that runs a select step's search or update on a worker thread while the
' main form waits. ProcessSearch builds the list of files, and ProcessUpdate groups the selected
' grid rows by file. Each then starts a worker, passes it the step, the dialog and the work list
' in one object array, and blocks in ShowDialog. The worker calls back to the UI only through
' MainForm.Instance.Invoke with the delegate properties, and it ends by invoking CloseDialog,
' which lets ShowDialog return. The shared _Abort flag, set by the Stop button, is checked once
' per file.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.IXVIVAN
Public Class ThreadDialog

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' OR-ing this class style into CreateParams disables the window's close button. The dialog can
    ''' then only be closed by the worker invoking CloseDialog, so ShowDialog returns only once the
    ''' work has ended.
    ''' </summary>
    Const CP_NOCLOSE_BUTTON As Integer = &H200
    Protected Overrides ReadOnly Property CreateParams() As Windows.Forms.CreateParams
        Get
            Dim myCp As Windows.Forms.CreateParams = MyBase.CreateParams
            myCp.ClassStyle = myCp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return myCp
        End Get
    End Property

    ''' <summary>
    ''' These properties build delegates for Control.Invoke, which runs them on the thread that owns
    ''' MainForm's handle. The dialog's controls must not be touched directly from the worker
    ''' thread.
    ''' </summary>
    Friend ReadOnly Property CloseDialog() As DelegateWithNoParam
        Get
            Return New DelegateWithNoParam(AddressOf Me.Close)
        End Get
    End Property

    Friend ReadOnly Property ShowFinishMessage() As DelegateWithNoParam
        Get
            Return New DelegateWithNoParam(AddressOf ShowFinishMessageMethod)
        End Get
    End Property

    Friend ReadOnly Property EnableStopButton() As DelegateWithNoParam
        Get
            Return New DelegateWithNoParam(AddressOf EnableStopButtonMethod)
        End Get
    End Property

    Private Sub ShowFinishMessageMethod()
        MainForm.Instance.objOutputArea.AppendText("The changes have been logged to " + BatchMeisterWizard.IXVIVANLogFilename + "." + vbCrLf + "For better readability, please open the file in Microsoft Excel." + vbCrLf)
        MainForm.Instance.objOutputAreaDockingManager.ShowContent(MainForm.Instance.objOutputAreaContent)
        MainForm.Instance.objOutputArea.Focus()
    End Sub

    Private Sub EnableStopButtonMethod()
        btnStop.Enabled = True
    End Sub

    ''' <summary>
    ''' Sets the message and advances the progress bar one step on every call. The bar's Maximum is
    ''' the number of work items, so with one call per item the bar reaches full at the end.
    ''' </summary>
    Private Sub UpdateStatusMessageMethod(ByVal msg As String, ByVal updateProgressBar As Boolean)
        lbMessage.Text = msg
        pbStatus.PerformStep()
    End Sub

    Friend ReadOnly Property UpdateStatus() As UpdateStatusDelegate
        Get
            Return New UpdateStatusDelegate(AddressOf Me.UpdateStatusMessageMethod)
        End Get
    End Property

    Public Delegate Sub DelegateWithNoParam()
    Public Delegate Sub UpdateStatusDelegate(ByVal msg As String, ByVal updateProgressBar As Boolean)

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        _Abort = True
    End Sub

    ''' <summary>
    ''' Shared by all dialogs. Each worker resets it to False at its start, and it stays True after
    ''' Stop until the next run begins.
    ''' </summary>
    Friend Shared _Abort As Boolean

    Friend Shared Sub ProcessSearch(ByVal selectStep As GenericSelectStep)
        Dim result As List(Of IO.FileInfo) = GetFilesToProcess(selectStep)
        Dim thread As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf ProcessSearchInThread))
        Dim dialog As New ThreadDialog
        ' One progress step per file found. Stop still ends the loop early, leaving the bar short
        ' of full.
        dialog.pbStatus.Maximum = result.Count

        'repackage parameters into a single variable and pass in the new thread
        thread.Start(New Object() {selectStep, dialog, result})
        dialog.ShowDialog()
        dialog.Dispose()
    End Sub

    Private Shared Sub ProcessSearchInThread(ByVal args As Object)
        ' Reset here, inside the worker, rather than by the caller, so a Stop left over from an
        ' earlier run does not end this one.
        _Abort = False
        'in theory thread.start() will return immediately after it started a new thread.  but, there seems to be a bug in .net where if the new thread completes 
        'too quicky (in our case 1ms?), then Dialog.ShowDialog() will return before we got a chance to call Dialog.ShowDialog().  The result is that the main 
        'form will be frozen.  sleep() seems to solve this problem.
        Threading.Thread.Sleep(500)
        Dim selectStep As GenericSelectStep = CType(CType(args, Object())(0), GenericSelectStep)
        Dim dialog As ThreadDialog = CType(CType(args, Object())(1), ThreadDialog)
        Dim result As List(Of IO.FileInfo) = CType(CType(args, Object())(2), List(Of IO.FileInfo))

        ' Stop is enabled only from the worker, once it is running and about to enter the loop.
        MainForm.Instance.Invoke(dialog.EnableStopButton)
        For Each file As IO.FileInfo In result
            Try
                If _Abort Then
                    Exit For
                End If
                MainForm.Instance.Invoke(dialog.UpdateStatus, "Scanning " + file.FullName, True)

                Dim cbf As Cdf.ComponentDefinition = Cdf.ComponentDefinition.FromFile(file.FullName)
                Dim finalFileName As String = IO.Path.GetFileNameWithoutExtension(file.Name)
                ' The scan filter is matched against the name the built file would have. For
                ' example, Orders.xml whose Type is Page is tested as Orders.aspx, while types not
                ' listed keep the bare name Orders.
                Dim testFileName As String = finalFileName
                Select Case cbf.GetSelfAttribute("Type", Nothing)
                    Case "Page"
                        testFileName += ".aspx"
                    Case "Master"
                        testFileName += ".master"
                    Case "Header", "Footer", "Pagination", "UserControl"
                        testFileName += ".ascx"
                End Select

                ' With EndsWith, a filter with no dot cannot refer to an extension, so the bare
                ' name is tested instead. For example, the filter "ers" matches Orders, whereas
                ' "s.aspx" is tested against Orders.aspx.
                If selectStep.PageNameFilter.SearchStyle = TextboxFilterControl.IXVIVANSearchStyle.EndsWith Then
                    'the user intend to find the aspx file.  and text filter can search for this extension.
                    If selectStep.PageNameFilter.SearchText.Contains(".") Then
                        If GenericSelectStep.Match(selectStep.PageNameFilter, testFileName) Then
                            selectStep.SearchFile(cbf)
                        End If
                    Else
                        'there is no file extension in the filter.  we'll test for cbf name only.
                        If GenericSelectStep.Match(selectStep.PageNameFilter, finalFileName) Then
                            selectStep.SearchFile(cbf)
                        End If
                    End If
                Else
                    If GenericSelectStep.Match(selectStep.PageNameFilter, testFileName) Then
                        selectStep.SearchFile(cbf)
                    End If
                End If
            Catch ex As Exception
                'do nothing
            End Try
        Next

        MainForm.Instance.Invoke(dialog.CloseDialog)
    End Sub

    Friend Shared Sub ProcessUpdate(ByVal selectStep As GenericSelectStep, ByVal selectedRow As List(Of Windows.Forms.DataGridViewRow))

        'each element in the dictionary is a list of selected rows from the same CBF file.
        Dim cbfMap As New SortedDictionary(Of String, List(Of Windows.Forms.DataGridViewRow))
        For Each row As Windows.Forms.DataGridViewRow In selectedRow
            Dim key As String = CType(row.Tag, BMWpayload).CbfFile
            If Not cbfMap.ContainsKey(key) Then
                cbfMap.Add(key, New List(Of Windows.Forms.DataGridViewRow))
            End If
            cbfMap(key).Add(row)
        Next

        Dim thread As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf ProcessUpdateInThread))
        Dim dialog As New ThreadDialog
        dialog.pbStatus.Maximum = cbfMap.Count

        'repackage parameters into a single variable and pass in the new thread
        thread.Start(New Object() {selectStep, dialog, cbfMap})
        dialog.ShowDialog()
        dialog.Dispose()
    End Sub

    Private Shared Sub ProcessUpdateInThread(ByVal args As Object)
        _Abort = False
        ' Waits for the same reason as the delay in ProcessSearchInThread.
        Threading.Thread.Sleep(500)
        Dim selectStep As GenericSelectStep = CType(CType(args, Object())(0), GenericSelectStep)
        Dim dialog As ThreadDialog = CType(CType(args, Object())(1), ThreadDialog)
        Dim cbfMap As SortedDictionary(Of String, List(Of Windows.Forms.DataGridViewRow)) = CType(CType(args, Object())(2), SortedDictionary(Of String, List(Of Windows.Forms.DataGridViewRow)))

        MainForm.Instance.Invoke(dialog.EnableStopButton)
        For Each kvp As KeyValuePair(Of String, List(Of Windows.Forms.DataGridViewRow)) In cbfMap
            ' Abort is checked only between files, so a file already being updated is always
            ' finished and written.
            If _Abort Then
                Exit For
            End If
            MainForm.Instance.Invoke(dialog.UpdateStatus, "Updating " & kvp.Key, True)

            ' Every selected change for this file is applied to the one in-memory definition, and
            ' the file is written only once all of them are done. An exception here ends the
            ' worker, because this loop has no Try block.
            Dim cbf As New Cdf.ComponentDefinition(kvp.Key)
            For Each row As Windows.Forms.DataGridViewRow In kvp.Value
                selectStep.PocessUpdateForSelectedItem(cbf, CType(row.Tag, BMWpayload))
            Next
            cbf.PrintToFile(kvp.Key)


            For Each row As Windows.Forms.DataGridViewRow In kvp.Value
                Dim logLine As String = ""
                ' The loop starts at index 1, so the first column's cell is left out. Each
                ' remaining value is followed by a tab, which puts one row per line and one cell
                ' per column when the log is opened as a table.
                For i As Integer = 1 To row.DataGridView.Columns.Count - 1
                    logLine += row.Cells(i).Value.ToString() + vbTab
                Next
                BatchMeisterWizard.LogMessage(logLine, False)
            Next
        Next

        ' A blank log line follows the batch's entries.
        BatchMeisterWizard.LogMessage("", False)

        ' Invoke waits for each call to finish, so the dialog is already closed before the finish
        ' message is written to the output area.
        MainForm.Instance.Invoke(dialog.CloseDialog)
        MainForm.Instance.Invoke(dialog.ShowFinishMessage)
    End Sub

    Friend Shared Function GetFilesToProcess(ByVal selectStep As GenericSelectStep) As List(Of IO.FileInfo)
        Dim ApplicationDir As New IO.DirectoryInfo(SharedUtils.GetApplicationDirectory())
        Dim dirs As IO.DirectoryInfo() = ApplicationDir.GetDirectories()
        Dim result As New List(Of IO.FileInfo)

        For Each dir As IO.DirectoryInfo In dirs
            ' Only the immediate subfolders of the application directory whose names pass the
            ' folder filter are searched, and Data Access Layer is always excluded. Files lying
            ' directly in the application directory are never included.
            If GenericSelectStep.Match(selectStep.FolderFilter, dir.Name) AndAlso dir.Name <> "Data Access Layer" Then
                result.AddRange(GetFilesToProcess(selectStep, dir.FullName))
            End If
        Next
        Return result
    End Function

    Friend Shared Function GetFilesToProcess(ByVal selectStep As GenericSelectStep, ByVal dir As String) As List(Of IO.FileInfo)
        Dim dirInfo As New IO.DirectoryInfo(dir)
        ' Only .xml files directly inside the folder are returned; subfolders are not searched.
        Dim files As IO.FileInfo() = dirInfo.GetFiles("*.xml")
        Dim list As New List(Of IO.FileInfo)

        For Each file As IO.FileInfo In files
            list.Add(file)
        Next

        Return list
    End Function
End Class
End Namespace
