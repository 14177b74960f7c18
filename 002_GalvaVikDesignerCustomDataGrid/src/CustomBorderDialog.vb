' Collects a border width for each of the four sides of a cell and hands it back as one
' space-separated string in top, right, bottom, left order. Reinitialize splits an incoming string
' into the four combo boxes, and BorderWidth joins them back in the same order. OK checks every
' side before closing with an OK result. The help button and F1 open a help page through Browse,
' which falls back to the registry's .htm open command when the shell launch fails.
Imports Microsoft.Win32
Imports System.IO

Public Class CustomBorderDialog
    ''' <summary>
    ''' Shared cache of the browser command line, filled by the first GetDefaultBrowserCommand call
    ''' and reused by every dialog instance after that.
    ''' </summary>
    Private Shared _defaultBrowserCommand As [String] = Nothing
    Private _rightMouseDownHitInfo As System.Windows.Forms.DataGridView.HitTestInfo
    Dim _refURL As String
    Dim _helpURL As String

    Dim _grid As Grid
    Dim _attributesGroups As New ArrayList
    Dim _attributeNamesWithVariantVals As New ArrayList
    ''' <summary>
    ''' Any side containing one of these strings is rejected by OKBtn_Click.
    ''' </summary>
    Public _invalidStrings As String() = {";", ":", "=", """", "'", ">", "<"}

    Public Sub New()
        InitializeComponent()
        ' All four side combo boxes get the same setup, so typing suggests and completes from each
        ' box's own list items.
        leftCB.FlatStyle = Windows.Forms.FlatStyle.Standard
        leftCB.AutoCompleteSource = AutoCompleteSource.ListItems
        leftCB.AutoCompleteMode = AutoCompleteMode.SuggestAppend

        rightCB.FlatStyle = Windows.Forms.FlatStyle.Standard
        rightCB.AutoCompleteSource = AutoCompleteSource.ListItems
        rightCB.AutoCompleteMode = AutoCompleteMode.SuggestAppend

        topCB.FlatStyle = Windows.Forms.FlatStyle.Standard
        topCB.AutoCompleteSource = AutoCompleteSource.ListItems
        topCB.AutoCompleteMode = AutoCompleteMode.SuggestAppend

        bottomCB.FlatStyle = Windows.Forms.FlatStyle.Standard
        bottomCB.AutoCompleteSource = AutoCompleteSource.ListItems
        bottomCB.AutoCompleteMode = AutoCompleteMode.SuggestAppend
    End Sub

    ' This function updates the dialog width for the cell passed in
    Public Sub Reinitialize(ByVal borderWidth As String)

        ' Runs of spaces are collapsed first so Split yields one element per value, e.g. "1px  2px
        ' 3px" becomes top 1px, right 2px, bottom 3px, with left left unchanged.
        While (borderWidth.Contains("  "))
            borderWidth = borderWidth.Replace("  ", " ")
        End While

        Dim values As String() = borderWidth.Split(" "c)
        If values.Length > 0 Then
            topCB.Text = values(0)
        End If
        If values.Length > 1 Then
            rightCB.Text = values(1)
        End If
        If values.Length > 2 Then
            bottomCB.Text = values(2)
        End If
        If values.Length > 3 Then
            leftCB.Text = values(3)
        End If
    End Sub

    ''' <summary>
    ''' Spaces inside each side are removed and the sides are joined with single spaces in the order
    ''' Reinitialize reads them, e.g. "1 px" on top gives "1px ...".
    ''' </summary>
    Public ReadOnly Property BorderWidth() As String
        Get
            Dim t As String = topCB.Text.Replace(" ", "")
            Dim r As String = rightCB.Text.Replace(" ", "")
            Dim b As String = bottomCB.Text.Replace(" ", "")
            Dim l As String = leftCB.Text.Replace(" ", "")
            Return t + " " + r + " " + b + " " + l
        End Get
    End Property


    Public Property HelpURL() As String
        Get
            Return _helpURL
        End Get
        Set(ByVal Value As String)
            _helpURL = Value
        End Set
    End Property

    Private Sub OKBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKBtn.Click
        ' The top side is only trimmed, while the others lose every space.
        Dim lStr As String = leftCB.Text.Replace(" ", "")
        Dim rStr As String = rightCB.Text.Replace(" ", "")
        Dim tStr As String = topCB.Text.Trim
        Dim bStr As String = bottomCB.Text.Replace(" ", "")
        ' On a failed check the method returns without setting DialogResult, so the dialog stays
        ' open for correction.
        If (lStr = "" OrElse rStr = "" OrElse tStr = "" OrElse bStr = "") Then
            MessageBox.Show("Please enter a border width for all sides.", "Error", MessageBoxButtons.OK)
            Return
        End If
        For Each invalidStr As String In _invalidStrings
            If lStr.Contains(invalidStr) OrElse
                rStr.Contains(invalidStr) OrElse
                bStr.Contains(invalidStr) OrElse
                tStr.Contains(invalidStr) Then
                MessageBox.Show("You have entered invalid width.", "Error", MessageBoxButtons.OK)
                Return
            End If
        Next
        ' Setting DialogResult to OK is what tells the caller to read BorderWidth.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub helpBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles helpBtn.Click
        ' The wait cursor covers the browser launch, and the previous cursor is restored
        ' afterwards even if Browse only shows an error box.
        Dim savedCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
        'make the cursor an hour glass
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' The help page address includes the version string from SharedUtils, so each build points
        ' to its own help pages.
        Dim CUSTOM_BORDER_WIDTH As String = "http://www.galvavik.com/Designer/" & SharedUtils.GetVersionMajorMinorBuild() & "/WebHelp/Part_I/Customizing_Page_Contents_with_the_Cell_Editor.htm"
        Browse(CUSTOM_BORDER_WIDTH)

        'set the cursor back
        System.Windows.Forms.Cursor.Current = savedCursor
    End Sub

    ''' <summary>
    ''' Reads the .htm class name under HKLM Software\Classes, defaulting to "htmlfile", then that
    ''' class's shell\open\command default value. Any missing key leaves the built-in fallback
    ''' executable, and any exception resets to it.
    ''' </summary>
    Private Shared Function GetDefaultBrowserCommand() As [String]
        Dim softwareKey As RegistryKey

        If Not IsNothing(_defaultBrowserCommand) Then
            Return _defaultBrowserCommand
        End If

        ' Main Registry key
        Dim regKey As RegistryKey

        ' Get the HiveLocalMachine
        regKey = Registry.LocalMachine

        ' Determine CLASSNAME for .HTM
        Dim cn As String
        Dim cmd As String
        Try
            cmd = "IExplore.exe"

            softwareKey = regKey.OpenSubKey("Software\Classes\.htm")
            If Not IsNothing(softwareKey) Then
                cn = CStr(softwareKey.GetValue("", "htmlfile"))

                ' Get the COMMAND line used to OPEN the file
                softwareKey = regKey.OpenSubKey("Software\Classes\" + cn)
                If Not IsNothing(softwareKey) Then
                    softwareKey = softwareKey.OpenSubKey("shell\open\command")

                    If Not IsNothing(softwareKey) Then
                        cmd = CStr(softwareKey.GetValue("", "IExplore.exe"))
                    End If
                End If
            End If
        Catch e As Exception
            cmd = "IExplore.exe"
        End Try
        ' Quotes are stripped so Browse can find ".exe " and test the path with File.Exists, e.g.
        ' "\"C:\b\x.exe\" %1" becomes "C:\b\x.exe %1".
        cmd = cmd.Replace("""", "")

        _defaultBrowserCommand = cmd
        Return _defaultBrowserCommand
    End Function

    Private Shared Sub Browse(ByVal url As [String])
        Try
            ' The shell opens the URL with whatever handles it. The registry command is only used
            ' when this throws.
            System.Diagnostics.Process.Start(url)

        Catch e As Exception
            Try
                Dim exeNameWithArgs As [String] = GetDefaultBrowserCommand()
                Dim args As [String]
                Dim exeName As [String]
                Dim fi As FileInfo = Nothing
                Dim workingDir As [String] = ""
                Dim i As Integer

                ' The text before and including ".exe" is the program, and the rest is its
                ' arguments. For "C:\b\x.exe -n %1" this gives exeName "C:\b\x.exe" and args " -n
                ' %1", with the leading space kept. Without ".exe " the whole string is the
                ' program.
                i = exeNameWithArgs.ToLower().IndexOf(".exe ")
                If i = -1 Then
                    args = ""
                    exeName = exeNameWithArgs
                Else
                    args = exeNameWithArgs.Substring(i + 4)
                    exeName = exeNameWithArgs.Substring(0, i + 4)
                End If

                ' Use the directory where the exe exists as the working directory of the process.
                If System.IO.File.Exists(exeName) Then
                    'get the directory name, of the exe file
                    fi = New FileInfo(exeName)
                    ' The working directory is only set when the program path exists as a file.
                    ' Otherwise it stays empty.
                    workingDir = fi.DirectoryName
                End If

                'now replace the %1 param with the url to open
                If args.IndexOf("%1") <> -1 Then
                    'the url parameter is present, replace it with the url to open
                    args = args.Replace("%1", url)
                Else
                    'the url parameter is not present, append the url at the end of the args, with a space.
                    args = args + " " + url
                End If

                'create a process and start the browser with the url as an arg
                Dim myProcess As New System.Diagnostics.Process
                ' UseShellExecute is off because the executable is started directly with its own
                ' argument string rather than through the shell.
                myProcess.StartInfo.RedirectStandardOutput = False
                myProcess.StartInfo.UseShellExecute = False
                myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                myProcess.StartInfo.WorkingDirectory = workingDir
                myProcess.StartInfo.FileName = exeName
                myProcess.StartInfo.Arguments = args

                myProcess.Start()
                myProcess.Dispose()
            Catch ex As Exception
                ' Both the shell failure and the direct-launch failure are shown, so the user sees
                ' why each attempt failed.
                MessageBox.Show("Error navigating to " + url + ".  Please try navigating to this URL by hand using your web browser.  The errors were: " & vbCrLf & vbCrLf + e.Message + vbCrLf + vbCrLf + ex.Message, "Browser Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Try
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 only opens help when Shift, Ctrl and Alt are all up. PerformClick reuses the button's
        ' cursor and browse logic.
        If e.KeyData = Keys.F1 Then
            If (e.Shift = False) AndAlso (e.Control = False) AndAlso (e.Alt = False) Then
                helpBtn.PerformClick()
            End If
        End If
        ' An unmodified letter key moves focus to the matching side's combo box.
        If (e.Alt = False) AndAlso (e.Control = False) AndAlso (e.Shift = False) Then
                Select Case e.KeyCode
                    Case Keys.T
                        topCB.Focus()
                    Case Keys.B
                        bottomCB.Focus()
                    Case Keys.Left
                        leftCB.Focus()
                    Case Keys.R
                        rightCB.Focus()
                End Select
        End If
    End Sub

    Private Sub CB_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles topCB.LostFocus, rightCB.LostFocus, bottomCB.LostFocus, leftCB.LostFocus
        Dim cb As ComboBox = CType(sender, ComboBox)
        ' On leaving a side, its text is replaced with what Utils.AppendUnitForInteger returns for
        ' it with the unit "px".
        cb.Text = Utils.AppendUnitForInteger(cb.Text, "px")
    End Sub
End Class
