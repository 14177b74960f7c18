' Provides a modal editor for the HTML attributes of one or more selected grid elements, shown as
' name/value rows in a DataGridView. Callers run Reset, then LoadAttributes once per selected
' element, show the dialog, and on OK pass each element's array through UpdateAttributes. Loading
' merges names across elements and blanks any value that differs or is missing somewhere. It
' remembers those names so that an untouched blank keeps each element's own value. OK validates
' names and ids, asking the owning Grid whether a new id is free, and the link and help buttons
' open URLs in a browser, using the registry when the shell cannot open them.
Imports Win32 = Microsoft.Win32
Imports System.Windows.Forms

Public Class HTMLAttributeDialog

#Region "Private instance variables"
#End Region

    ''' <summary>
    ''' Set by a right click in the grid and read by the delete menu item, so the row removed is the
    ''' one under the pointer when the menu opened, not the current cell.
    ''' </summary>
    Dim _rightMouseDownHitInfo As DataGridView.HitTestInfo

    Private _refURL As String
    Private _helpURL As String

    ''' <summary>
    ''' Receives the GetUniqueName command in OKBtn_Click when the id is changed, so it must be set
    ''' before the user can confirm a new id.
    ''' </summary>
    Private _grid As Grid

    ''' <summary>
    ''' One entry per LoadAttributes call, each the array passed for one selected element (possibly
    ''' Nothing). Item 0 is treated as the current element when checking the id.
    ''' </summary>
    Private _attributesGroups As New ArrayList
    ''' <summary>
    ''' Names whose values are not shared by every loaded element. Their cells are shown blank, and
    ''' a blank left in place tells UpdateAttributes to keep each element's own value instead of
    ''' removing it.
    ''' </summary>
    Private _attributeNamesWithVariantVals As New ArrayList

    Public Sub New()
        ' This call is required by the Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property ReferenceURL() As String
        Get
            Return _refURL
        End Get
        Set(ByVal value As String)
            _refURL = value
        End Set
    End Property

    Public Property HelpURL() As String
        Get
            Return _helpURL
        End Get
        Set(ByVal value As String)
            _helpURL = value
        End Set
    End Property

    Public Property Grid() As Grid
        Get
            Return _grid
        End Get
        Set(ByVal value As Grid)
            _grid = value
        End Set
    End Property


    ''' <summary>
    ''' Must run before loading a new selection, because LoadAttributes accumulates into the rows
    ''' and both lists. The manual start position lets the caller's Location take effect when the
    ''' form is shown.
    ''' </summary>
    Public Sub Reset()
        Me.StartPosition = FormStartPosition.Manual
        Me.DataGridView1.Rows.Clear()

        _attributesGroups.Clear()
        _attributeNamesWithVariantVals.Clear()
    End Sub

    ''' <summary>
    ''' Call once per selected element. A row is added only for a name not already present (exact,
    ''' case-sensitive match), so the first element's value is shown. Nothing is still recorded as a
    ''' group, and later checks treat it as empty.
    ''' </summary>
    Public Sub LoadAttributes(ByVal attributes() As AttributeType, ByVal spanIsReadonly As Boolean)
        _attributesGroups.Add(attributes)

        If attributes IsNot Nothing Then
            For Each attr As AttributeType In attributes
                Dim found As Boolean = False
                For Each row As DataGridViewRow In Me.DataGridView1.Rows
                    If row.IsNewRow Then Continue For
                    Dim key As String = row.Cells(0).Value.ToString
                    If key = attr.Name Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    Me.DataGridView1.Rows.Add(New String() {attr.Name, attr.AttributeValue})
                    If spanIsReadonly Then
                        If (attr.Name.ToLower.Equals("rowspan") OrElse attr.Name.ToLower.Equals("colspan")) Then
                            ' The just-added row sits at RowCount - 2 when the grid keeps its
                            ' new-row placeholder last. Locking and greying rowspan/colspan stops
                            ' editing, and the right-click menu also skips read-only rows.
                            Me.DataGridView1.Rows(Me.DataGridView1.RowCount - 2).ReadOnly = True
                            Me.DataGridView1.Rows(Me.DataGridView1.RowCount - 2).DefaultCellStyle.ForeColor = Color.Gray
                        End If
                    End If
                End If
            Next

            ' Re-checks every row against every group loaded so far: variantVal records whether
            ' the current group has the name at all, foundInOtherGroup whether some group holds
            ' another value. Example: groups {class=a} and {class=b} give row class=a; group 1
            ' matches, group 2 differs, so "class" is marked variant and its cell blanked. A name
            ' missing from any one group is marked the same way.
            For Each row As DataGridViewRow In Me.DataGridView1.Rows
                If row.IsNewRow Then Continue For
                Dim name As String = row.Cells(0).Value.ToString
                Dim val As String = row.Cells(1).Value.ToString
                ' Names already marked are skipped, since their cells are blank and would
                ' otherwise be compared as "".
                If Not _attributeNamesWithVariantVals.Contains(name) Then
                    Dim foundInOtherGroup As Boolean = False
                    Dim variantVal As Boolean = False
                    For Each attributes In _attributesGroups
                        variantVal = False
                        ' A group loaded as Nothing counts as empty, so every name is missing from
                        ' it and becomes variant.
                        For Each attr As AttributeType In If(attributes, New AttributeType() {})
                            If attr.Name.ToLower = name Then
                                If attr.AttributeValue <> val Then
                                    foundInOtherGroup = True
                                End If
                                variantVal = True
                            End If
                        Next
                        If foundInOtherGroup OrElse variantVal = False Then
                            _attributeNamesWithVariantVals.Add(name)
                            row.Cells(1).Value = ""
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Matches the name cell exactly, case included, and returns Nothing when no row has it. The
    ''' new-row placeholder is never returned.
    ''' </summary>
    Public Function GetRowWithAttributeName(ByVal attrName As String) As DataGridViewRow
        For Each row As DataGridViewRow In DataGridView1.Rows
            If row.IsNewRow Then Continue For
            If row.Cells(0).Value.ToString = attrName Then
                Return row
            End If
        Next

        Return Nothing
    End Function

    Public Sub setDeleteMIImage(ByVal deleteMIImage As Image)
        Me.deleteMI.Image = deleteMIImage
    End Sub

    ''' <summary>
    ''' Applied to each element's array after OK. The copy is edited and a new array returned. Row
    ''' names are trimmed and lowercased, values trimmed.
    ''' </summary>
    Public Function UpdateAttributes(ByVal attributes() As AttributeType) As AttributeType()
        'Clone the given array so that the original is not modified
        attributes = AttributeType.Clone(attributes)

        For Each row As DataGridViewRow In DataGridView1.Rows
            If row.IsNewRow Then Continue For
            Dim attrNameCell As DataGridViewTextBoxCell = row.Cells(0)
            Dim attrValueCell As DataGridViewTextBoxCell = row.Cells(1)

            Dim name As String = ""
            Dim value As String = ""

            If attrNameCell.Value IsNot Nothing AndAlso attrNameCell.Value.ToString <> "" Then
                name = attrNameCell.Value.ToString.Trim.ToLower
            End If

            If attrValueCell.Value IsNot Nothing AndAlso attrValueCell.Value.ToString <> "" Then
                value = attrValueCell.Value.ToString.Trim
            End If

            If name <> "" Then
                If value = "" Then
                    ' A blank value normally deletes the attribute, but for a variant name it
                    ' means unchanged, so class stays "a" on one element and "b" on the other.
                    If Not _attributeNamesWithVariantVals.Contains(name) Then
                        AttributeType.RemoveAttribute(attributes, name)
                    End If
                Else
                    AttributeType.AddOrUpdateAttribute(attributes, name, value)
                End If
            End If
        Next

        'Make sure no attribute is removed accidently.  The approach above may mistakenly remove some attributes that are not modified
        'So in the following list, we compile a list of attributes that are not removed
        Dim attrs As New ArrayList

        ' Keeps an attribute only if its Name equals some row's trimmed, lowercased name, so
        ' attributes whose rows were deleted are dropped. The result follows the order of the
        ' cloned array. A name on two rows would be added twice, which OKBtn_Click rejects.
        For Each attr As AttributeType In attributes
            For Each row As DataGridViewRow In DataGridView1.Rows
                If row.IsNewRow Then Continue For
                Dim attrNameCell As DataGridViewTextBoxCell = row.Cells(0)

                Dim name As String = ""
                Dim value As String = ""

                If attrNameCell.Value IsNot Nothing AndAlso attrNameCell.Value.ToString <> "" Then
                    name = attrNameCell.Value.ToString.Trim.ToLower
                End If

                'If attr is found in DataGridView, then add it
                If name = attr.Name Then
                    attrs.Add(attr)
                End If
            Next
        Next

        Return DirectCast(attrs.ToArray(GetType(AttributeType)), AttributeType())
    End Function

    ''' <summary>
    ''' Validates every row and sets DialogResult to OK only when all pass. Any failure shows a
    ''' message and returns with the dialog still open. Rows with neither name nor value are
    ''' ignored.
    ''' </summary>
    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        'Check uniqueness of attribute name
        Dim attributesNames As New Hashtable
        For Each row As DataGridViewRow In Me.DataGridView1.Rows
            If row.IsNewRow Then Continue For
            Dim attrNameCell As DataGridViewTextBoxCell = row.Cells(0)
            Dim attrValueCell As DataGridViewTextBoxCell = row.Cells(1)

            Dim name As String = ""
            Dim value As String = ""

            If attrNameCell.Value IsNot Nothing AndAlso attrNameCell.Value.ToString <> "" Then
                name = attrNameCell.Value.ToString.Trim.ToLower
            End If

            If attrValueCell.Value IsNot Nothing AndAlso attrValueCell.Value.ToString <> "" Then
                value = attrValueCell.Value.ToString.Trim
            End If


            ' When ids differ across the selection, a row with a blank value skips the id checks,
            ' so leaving the id blank keeps each element's own id.
            If Not _attributeNamesWithVariantVals.Contains("id") OrElse value <> "" Then
                ' With more than one element loaded, a non-blank id would give them all the same
                ' value.
                If _attributesGroups.Count > 1 AndAlso name = "id" Then
                    MessageBox.Show("You cannot specify same id on multiple rows or cells.  Please remove the id and try again.", "Invalid attribute", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If

                If name = "id" Then
                    If value = "" Then
                        MessageBox.Show("You cannot use empty string as an id.  Please remove the id and try again.", "Invalid attribute", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    Else
                        Dim curGroupAttrs As AttributeType() = DirectCast(_attributesGroups.Item(0), AttributeType())
                        Dim curId As String = ""
                        If AttributeType.HasAttribute(curGroupAttrs, "id") Then
                            curId = AttributeType.GetAttributeValue(curGroupAttrs, "id")
                        End If

                        ' Only a changed id is checked. The grid answers GetUniqueName, and a
                        ' reply different from the typed value means the id is already used.
                        ' Keeping the current id passes without asking.
                        If curId <> value Then
                            Dim gCmd As New DataGridCommand(CommandType.GetUniqueName, New Object() {value, False})
                            _grid.RaiseSendCommand(gCmd)

                            If gCmd.ReturnObj.ToString <> value Then
                                MessageBox.Show("This id has already been used on the page.  Please choose another one.", "Invalid attribute", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return
                            End If
                        End If
                    End If
                End If
            End If

            'Check empty string is not allowed as attribute name
            If name = "" AndAlso value <> "" Then
                MessageBox.Show("Attribute name cannot not be empty.  Please specify a name for each attribute.", "Invalid attribute name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            'Check duplicate attribute name 
            If name <> "" AndAlso attributesNames.ContainsKey(name.ToLower) Then
                MessageBox.Show("Each attribute must have a unique name.", "Invalid attribute name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            ElseIf name <> "" Then
                attributesNames.Add(name, "")
            End If

        Next

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub DataGridView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseDown
        ' Only right clicks are handled. The delete item is enabled just for existing, editable
        ' rows, matching the checks deleteMI_Click repeats.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            _rightMouseDownHitInfo = Me.DataGridView1.HitTest(e.X, e.Y)

            If _rightMouseDownHitInfo.RowIndex >= 0 AndAlso Not Me.DataGridView1.Rows(_rightMouseDownHitInfo.RowIndex).IsNewRow AndAlso Not Me.DataGridView1.Rows(_rightMouseDownHitInfo.RowIndex).ReadOnly Then
                Me.deleteMI.Enabled = True
            Else
                Me.deleteMI.Enabled = False
            End If
        End If
    End Sub

    Private Sub deleteMI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles deleteMI.Click
        ' Rechecks the saved hit because rows may have changed since the right click. Clearing it
        ' afterwards stops a second click from deleting whatever row moved into that index.
        If _rightMouseDownHitInfo Is Nothing OrElse _rightMouseDownHitInfo.RowIndex < 0 OrElse _rightMouseDownHitInfo.RowIndex >= Me.DataGridView1.RowCount Then Return
        If Me.DataGridView1.Rows(_rightMouseDownHitInfo.RowIndex).IsNewRow OrElse Me.DataGridView1.Rows(_rightMouseDownHitInfo.RowIndex).ReadOnly Then Return
        Me.DataGridView1.Rows.RemoveAt(_rightMouseDownHitInfo.RowIndex)
        _rightMouseDownHitInfo = Nothing
        Me.deleteMI.Enabled = False
    End Sub

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, so Escape acts like Cancel.
    ''' </summary>
    Private Sub HTMLAttributeDialog_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' The grid gets its own Escape handler because it receives the keys while it has focus.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Blocks Delete-key removal of rowspan and colspan rows, whether or not they are read-only.
    ''' </summary>
    Private Sub DataGridView1_UserDeletingRow(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DataGridView1.UserDeletingRow
        If Not e.Row.IsNewRow AndAlso e.Row.Cells(0).Value <> "" Then
            If e.Row.Cells(0).Value.ToString.ToLower.Equals("rowspan") OrElse e.Row.Cells(0).Value.ToString.ToLower.Equals("colspan") Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Browse catches its own errors, so the previous cursor is restored afterwards.
    ''' </summary>
    Private Sub attrListLL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles attrListLL.Click
        Dim csr As Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Browse(Me._refURL)
        System.Windows.Forms.Cursor.Current = csr
    End Sub

  Private Sub helpBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles helpBtn.Click
    Dim csr As Cursor = System.Windows.Forms.Cursor.Current
    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
    Browse(Me._helpURL)
    System.Windows.Forms.Cursor.Current = csr
  End Sub

  ''' <summary>
  ''' Cache shared by all dialogs. Once filled, in either branch below, the registry is not read
  ''' again for the rest of the process.
  ''' </summary>
  Private Shared _defaultBrowserCommand As String = Nothing

  ''' <summary>
  ''' Follows the .htm class in HKLM to its shell\open\command default value. Missing keys or any
  ''' exception fall back to IExplore.exe. All quote characters are removed so Browse can find the
  ''' ".exe " boundary in a path with spaces.
  ''' </summary>
  Private Shared Function GetDefaultBrowserCommand() As String
    If Not IsNothing(_defaultBrowserCommand) Then Return _defaultBrowserCommand

    ' HKEY_LOCAL_MACHINE\SOFTWARE\Classes\.htm
    ' HKEY_LOCAL_MACHINE\SOFTWARE\Classes\htmlfile\shell\open\command
    Dim localMachine As Win32.RegistryKey = Win32.Registry.LocalMachine


    Try
      Dim browserCommand As String = "IExplore.exe"

      Dim htmKey As Win32.RegistryKey = localMachine.OpenSubKey("Software\Classes\.htm")
      If Not IsNothing(htmKey) Then
        ' The default value of .htm names the file type, with "htmlfile" used when it is absent.
        Dim htmlFileType As System.String = CStr(htmKey.GetValue("", "htmlfile"))

        Dim fileTypeKey As Win32.RegistryKey = localMachine.OpenSubKey("Software\Classes\" & htmlFileType)
        If Not IsNothing(fileTypeKey) Then
          Dim commandKey As Win32.RegistryKey = fileTypeKey.OpenSubKey("shell\open\command")

          If Not IsNothing(commandKey) Then
            browserCommand = CStr(commandKey.GetValue("", "IExplore.exe"))
            commandKey.Close()
          End If
          fileTypeKey.Close()
        End If

        htmKey.Close()
      End If

      'Remove the surrounding quotes
      browserCommand = browserCommand.Replace("""", "")
      _defaultBrowserCommand = browserCommand

    Catch ex As System.Exception
      'In case any error occurs, set the default browser to IE
      Dim browserCommand As String = "IExplore.exe"
      'Remove the surrounding quotes
      browserCommand = browserCommand.Replace("""", "")
      _defaultBrowserCommand = browserCommand
    End Try

    Return _defaultBrowserCommand
  End Function

  ''' <summary>
  ''' Tries the shell first; only when that throws is the registry command started directly. If both
  ''' fail, both error messages are shown together.
  ''' </summary>
  Private Shared Sub Browse(ByVal url As String)
    Try
      Process.Start(url)
      Return

    Catch ex As Exception
      Try

        Dim browserCommand As String = GetDefaultBrowserCommand()
        ' Splits at the first ".exe ". For C:\Apps\viewer.exe -new %1, the file name becomes
        ' C:\Apps\viewer.exe and the parameter " -new %1". Without a match the whole command is
        ' the file name and the parameter starts empty.
        Dim i As Integer = browserCommand.ToLower.IndexOf(".exe ")
        Dim parameter As String = ""
        If i <> -1 Then
          parameter = browserCommand.Substring(i + 4)
          browserCommand = browserCommand.Substring(0, i + 4)
        End If

        Dim workingDirectory As String = ""
        Dim fileInfo As System.IO.FileInfo
        ' The working directory is the executable's folder when that path exists. A bare name such
        ' as IExplore.exe leaves it empty.
        If System.IO.File.Exists(browserCommand) Then
          fileInfo = New System.IO.FileInfo(browserCommand)
          workingDirectory = fileInfo.DirectoryName
        End If


        ' %1 is the command's URL placeholder. Without it, the URL is appended after a space.
        If parameter.IndexOf("%1") <> -1 Then
          parameter = parameter.Replace("%1", url)
        Else
          parameter &= " " & url
        End If

        Dim p As New Process
        p.StartInfo.RedirectStandardOutput = False
        ' Starts the executable directly with the built arguments instead of through the shell.
        ' Dispose releases only this Process object, not the started browser.
        p.StartInfo.UseShellExecute = False
        p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        p.StartInfo.WorkingDirectory = workingDirectory
        p.StartInfo.FileName = browserCommand
        p.StartInfo.Arguments = parameter
        p.Start()
        p.Dispose()
        Return

      Catch ex2 As Exception
        MessageBox.Show("Error navigating to " & url & ".  Please try navigating to this URL by hand using your web browser.  The errors were: " & vbNewLine & vbNewLine & ex.Message & vbNewLine & vbNewLine & ex2.Message, "Browser Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try

    End Try
  End Sub

End Class
