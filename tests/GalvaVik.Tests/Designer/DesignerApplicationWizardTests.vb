Imports GalvaVik.DesignerUI.Main
Imports MySql.Data.MySqlClient

' D4, D8: the Application Wizard on an open application (a copy of the fixture's), from the main window's menus.
<Collection("WinForms")>
Public Class DesignerApplicationWizardTests

    Private Shared Function Copy(name As String) As String
        Return DesignerFixture.CopyApplication(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(DesignerFixture.ApplicationFolder())), name, DesignerFixture.AppName))
    End Function

    <Fact>
    Public Sub ApplicationWizardEditsTheOpenApplicationAndFinishKeepsIt()
        Dim folder As String = Copy("designer-edit")
        Dim result As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.EditAndFinish(folder))
        Dim report As String = String.Join(Environment.NewLine, result)
        Assert.True(result(0) = "open, EditAppliction, closed, open", report)
        Assert.Contains(result, Function(node) node.StartsWith("Presentation Layer (Pages)/Orders/Show-Orders-Table."))
        Assert.Contains("Database=" & New MySqlConnectionStringBuilder(DesignerFixture.Database()).Database, File.ReadAllText(Path.Combine(folder, "Web.config")))
        Assert.All(result.Where(Function(line) line.Contains(": ")), Sub(box) Assert.StartsWith("Trial Edition build limit reached", box))
    End Sub


    <Fact>
    Public Sub NewPageAddsThePagesOfATable()
        Dim folder As String = Copy("designer-page")
        Dim result As String() = DesignerInstall.Run(Function(session As ApplicationWizardSession) session.AddTablePages(folder, DesignerFixture.Database()))
        Dim report As String = String.Join(Environment.NewLine, result)
        Assert.True(File.Exists(Path.Combine(folder, "App_Code", "Data Access Layer", "OrderNotes.xml")), report)
        Assert.True(result.Any(Function(node) node.StartsWith("Presentation Layer (Pages)/OrderNotes/Show-OrderNotes-Table.")), report)
        ' The only boxes: the edition's table and build limits, which the test begins past.
        Assert.All(result.Where(Function(line) line.Contains(": ")), Sub(box) Assert.Contains("This edition of GalvaVik Designer is limited to 0", box))
        Assert.Contains(result, Function(node) node.StartsWith("Presentation Layer (Pages)/Orders/Show-Orders-Table."))
    End Sub

End Class

''' <summary>The Application Wizard driven on the open application.</summary>
Public Class ApplicationWizardSession
    Inherits DesignerSession

    ''' <summary>Tools > Application Wizard, Next through its steps, Finish: the steps seen, whether the application stays open.</summary>
    Public Function EditAndFinish(folder As String) As String()
        Start()
        Dim steps As New List(Of String) From {If(OpenApplication(folder), "open", "not open")}
        DriveWizard(Sub() MainForm.Instance.miTools_ApplicationWizard.PerformClick(),
            Function(wizard, name, visit)
                If visit = 1 Then Log("step " & name)
                If Not steps.Contains(wizard.Mode.ToString()) Then steps.Add(wizard.Mode.ToString())
                If name <> "Step7" Then Return "next"
                ChooseLanguage(wizard)
                Return "finish"
            End Function)
        steps.Add(If(MainForm.Instance.AppWizDialog Is Nothing OrElse Not MainForm.Instance.AppWizDialog.Visible, "closed", "not closed"))
        steps.Add(If(WaitFor(Function() GalvaVik.Designer.ApplicationFunctions.GetApplicationName() = Path.GetFileName(folder), 30), "open", "not open"))
        DesignerWindow.Pump(3)
        Return {String.Join(", ", steps)}.Concat(_log).Concat(Messages).Concat(ExplorerNodes()).ToArray()
    End Function

    ''' <summary>File > New > Page: OrderNotes of the database checked on the tables step, Finish.</summary>
    Public Function AddTablePages(folder As String, database As String) As String()
        Start()
        Log("open " & OpenApplication(folder))
        ' Finish checks once per opened application that an unlicensed designer works on the sample databases
        ' (TableSelectionThread, LicenseFeatures.IsFreeUsingSampleDB): the test begins past that check, as the
        ' designer is once it has made it.
        GalvaVik.Designer.SharedUtils.MustVerifyFUSD = False
        Dim db As String = New MySqlConnectionStringBuilder(database).Database
        DriveWizard(Sub() MainForm.Instance.miFile_New_Page.PerformClick(),
            Function(wizard, name, visit)
                Log("step " & name & " " & visit)
                If name <> "Step3" Then Return "finish"
                If visit > 1 Then
                    PastTableLimit(wizard)
                    Return Nothing
                End If
                CheckTables(wizard, db, "OrderNotes")
                Return "next"
            End Function)
        WaitFor(Function() Not MainForm.Instance.AppWizDialog.AppWiz.IsFinishRunning, 60)
        DesignerWindow.Pump(3)
        ' The edition refuses the build after Finish, which would refresh Application Explorer: opened again, the
        ' application shows what Finish wrote.
        GalvaVik.DesignerUI.FileMenuHandler.CloseApplication(False)
        Log("reopen " & OpenApplication(folder))
        Return _log.Concat(Messages).Concat(ExplorerNodes()).ToArray()
    End Function

End Class
