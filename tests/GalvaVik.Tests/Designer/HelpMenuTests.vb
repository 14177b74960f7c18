Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' The Help and Tools menus: Help ▸ Activate, System Information, Online Help and the tutorial, and Tools opened, from
' the main window behind the licence (DesignerWindow) in the install domain.
<Collection("WinForms")>
Public Class HelpMenuTests

    Public Class HelpMenu
        Inherits MarshalByRefObject

        ' Help ▸ Activate: the country lists as loaded, then Next with no product key; the licence stand-in is never reached.
        Public Function ActivateWithNoKey() As String()
            Dim form As MainForm = DesignerWindow.Show()
            Dim parts As New List(Of String)
            Dim captions As List(Of String) = ModalDialogs.Drive(Of ActivationDialog)(
                Sub() form.miHelp_Activate.PerformClick(),
                Sub(d)
                    parts.Add("countries:" & ActivationDialog.Activate1Form.cbCountryCode.Items.Count & "," & ActivationDialog.Activate3Form.cbCountryCode.Items.Count)
                    ActivationDialog.Activate1Form.rbtnHaveKey.Checked = True
                    ActivationDialog.Activate1Form.tbxProductKeyCode.Text = ""
                    ActivationDialog.Activate1Form.btnNext.PerformClick()
                    parts.Add("open:" & d.Visible)
                    ActivationDialog.Activate1Form.btnCancel.PerformClick()
                End Sub)
            parts.AddRange(captions)
            form.Dispose()
            Return parts.ToArray()
        End Function

        ' The text read in the dialog the Help menu's item shows.
        Private Shared Function DialogText(Of T As Form)(item As Func(Of MainForm, MenuItem), read As Func(Of T, String)) As String
            Dim form As MainForm = DesignerWindow.Show()
            Dim text As String = Nothing
            ModalDialogs.Drive(Of T)(
                Sub() item(form).PerformClick(),
                Sub(d)
                    text = read(d)
                    d.Close()
                End Sub)
            form.Dispose()
            Return text
        End Function

        ' Help ▸ System Information: the text the dialog shows.
        Public Function SystemInformation() As String
            Return DialogText(Of SystemInfoDialog)(Function(f) f.miHelp_SystemInfo, Function(d) d.infoTB.Text)
        End Function

        ' Help ▸ Online Help ▸ Part 1, Help ▸ Formulas, Help ▸ Your Application Documentation ▸ Code Customization Tutorial
        ' and the Help button of Help ▸ Activate's dialog; returns the messages shown.
        Public Function OnlineHelpAndTutorial() As String()
            Dim form As MainForm = DesignerWindow.Show()
            Dim captions As List(Of String) = ModalDialogs.Drive(Of MainForm)(
                Sub()
                    form.miHelp_Part_1.PerformClick()
                    form.miHelp_Part_4Formula.PerformClick()
                    form.miCustomize_Tutorial.PerformClick()
                End Sub)
            captions.AddRange(ModalDialogs.Drive(Of ActivationDialog)(
                Sub() form.miHelp_Activate.PerformClick(),
                Sub(d)
                    ActivationDialog.Activate1Form.btnHelp.PerformClick()
                    ActivationDialog.Activate1Form.btnCancel.PerformClick()
                End Sub))
            form.Dispose()
            Return captions.ToArray()
        End Function

        ' Help ▸ About: the version the dialog shows.
        Public Function AboutVersion() As String
            Return DialogText(Of AboutDialog)(Function(f) f.miHelp_About, Function(d) d.VersionLabelControl.Text)
        End Function

        ' Tools opened with no application: the items that act on an application or its page.
        Public Function ToolsWithNoApplication() As String()
            Dim form As MainForm = DesignerWindow.Show()
            GetType(MenuItem).GetMethod("OnPopup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.miTools, {EventArgs.Empty})
            Dim enabled As String() = form.miTools.MenuItems.Cast(Of MenuItem)().Where(Function(i) i.Text <> "-" AndAlso i.Enabled).Select(Function(i) i.Text).ToArray()
            form.Dispose()
            Return enabled
        End Function
    End Class

    ' Tools opened with the application fixture open: the items that act on an application.
    Public Class ToolsSession
        Inherits DesignerSession

        Public Function ToolsEnabled() As String()
            Dim form As MainForm = MainForm.Instance
            GetType(MenuItem).GetMethod("OnPopup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form.miTools, {EventArgs.Empty})
            Return form.miTools.MenuItems.Cast(Of MenuItem)().Where(Function(i) i.Text <> "-" AndAlso i.Enabled).Select(Function(i) i.Text).ToArray()
        End Function
    End Class

    Private Shared Function Run(Of TResult)(body As Func(Of HelpMenu, TResult)) As TResult
        Return DesignerInstall.Run(body)
    End Function

    <Fact>
    Public Sub ActivateFillsTheCountryListsAndRefusesAnEmptyKey()
        Assert.Equal({"countries:6,6", "open:True", "Missing Input"}, Run(Function(m) m.ActivateWithNoKey()))
    End Sub

    <Fact>
    Public Sub SystemInformationShowsThisMachine()
        Dim text As String = Run(Function(m) m.SystemInformation())
        Assert.Contains("Machine name: " & Net.Dns.GetHostName(), text)
        Assert.Contains("User name: " & Environment.UserDomainName & "\" & Environment.UserName, text)
        ' The connectivity databases of the install folder open through the SQL CE stand-in.
        Assert.Contains("Microsoft SQL CE 3.5", text)
        Assert.Contains("Microsoft SQL CE 4.0", text)
    End Sub

    ' The registered browser (HKLM Software\Classes\htmlfile, as Windows records it) is a script that writes each address
    ' it is handed to the file GALVAVIK_TEST_BROWSED names: the addresses browsed while the work runs, sorted (each is
    ' written by a process of its own, in whichever order they run).
    Friend Shared Function BrowsedBy(work As Action) As String()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "browser")
        Directory.CreateDirectory(folder)
        Dim browser As String = Path.Combine(folder, "browser")
        File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$1"" >> ""$GALVAVIK_TEST_BROWSED""" & vbLf)
        Diagnostics.Process.Start("chmod", "+x """ & browser & """").WaitForExit()
        Dim browsed As String = Path.Combine(folder, "browsed.txt")
        File.Delete(browsed)
        Environment.SetEnvironmentVariable("GALVAVIK_TEST_BROWSED", browsed)
        Dim classes As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Classes")
        DesignerInstall.Root() ' the install records its browser first; this test's stands in for it, then gives it back
        Dim recorded As Object = classes.CreateSubKey("htmlfile\shell\open\command").GetValue("")
        Try
            ' Mono writes registry changes out a few seconds later; the designer's domain reads them from disk.
            For Each entry As String() In {New String() {".htm", "htmlfile"}, New String() {"htmlfile\shell\open\command", browser}}
                Using key As Microsoft.Win32.RegistryKey = classes.CreateSubKey(entry(0))
                    key.SetValue("", entry(1))
                    key.Flush()
                End Using
            Next
            work()
        Finally
            ' The browser the install records (DesignerInstall) opens .htm files again for the tests after this one.
            Using key As Microsoft.Win32.RegistryKey = classes.CreateSubKey("htmlfile\shell\open\command")
                key.SetValue("", If(recorded, ""))
                key.Flush()
            End Using
            classes.Close()
        End Try
        Dim addresses As String() = If(File.Exists(browsed), File.ReadAllLines(browsed), New String() {})
        Array.Sort(addresses)
        Return addresses
    End Function

    <Fact>
    Public Sub OnlineHelpAndTheTutorialHandTheBrowserAHelpAddress()
        Dim addresses As String() = BrowsedBy(Sub() Assert.Empty(Run(Function(m) m.OnlineHelpAndTutorial())))
        Assert.Equal(4, addresses.Length)
        Assert.Matches("^http://[^ ]+/WebHelp/Activate\.htm$", addresses(0))
        Assert.Matches("^http://[^ ]+/WebHelp/OnlineCodeCustomizationTutorial\.htm$", addresses(1))
        Assert.Matches("^http://[^ ]+/WebHelp/OnlineHelp_Part_1\.htm$", addresses(2))
        Assert.Matches("^http://[^ ]+/WebHelp/OnlineHelp_Part_4_Formula\.htm$", addresses(3))
    End Sub

    ' The version the designer states.
    <Fact>
    Public Sub AboutShowsTheDesignersVersion()
        Assert.Equal("Version 11.1.0.0", Run(Function(m) m.AboutVersion()))
    End Sub

    <Fact>
    Public Sub ToolsWithNoApplicationLeavesTheApplicationItemsDisabled()
        Assert.Empty(Run(Function(m) m.ToolsWithNoApplication()))
    End Sub

    <Fact>
    Public Sub ToolsWithTheApplicationOpenEnablesTheApplicationItems()
        Dim enabled As String() = DesignerFixture.Run(Function(s As ToolsSession) s.ToolsEnabled())
        Assert.Contains("Application &Wizard...", enabled)
        Assert.Contains("Configure &Application...", enabled)
        Assert.Contains("S&ynchronize Database Schema", enabled)
    End Sub

End Class
