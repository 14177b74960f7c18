Imports System.Reflection
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main
Imports MySql.Data.MySqlClient

' The application fixture: an application the designer made itself, once per test run.
'
' Contract for designer tests that need an application:
' - DesignerFixture.ApplicationFolder() gives the folder of the application (under designer-app in the test output
'   folder). The first call makes it: it creates the MariaDB database <database of GALVAVIK_TEST_MYSQL>_app with
'   the tables Customers, Products, Orders (foreign keys to Customers and Products) and OrderNotes (no keys), then
'   runs File > New > Application from the main window behind the licence, in the install domain (DesignerInstall),
'   through the wizard's steps to Finish: page style Riesling, a MySQL connection, the tables Customers, Products and
'   Orders with the pages the style gives them, name GalvaVikApp. Later calls return the same folder. Tests must not
'   change it; copy it (CopyApplication) to change an application.
' - DesignerFixture.Open(Of T)(domain) makes a T (a class of the test that inherits DesignerSession) in a new install
'   domain, starts the main window there and opens the fixture's application (or the folder given) through
'   File > Open's path (FileMenuHandler.OpenApplication); the T's own methods then run in that domain, with
'   MainForm.Instance open on the application. Unload the domain when done (DesignerInstall.Unload(domain), which closes the main window first).
' - DesignerSession (in the install domain) offers Start, OpenApplication(folder), WaitFor(condition) (DesignerWindow.Pump pumps),
'   and a watch on dialogs: every message box shown is closed and its caption and text kept in Messages; Answer(text)
'   queues the button (DialogResult) to give the next message box whose text holds that text.
'   Drive(start, find, act, cancel) runs a menu handler that shows a modal dialog and acts in the dialog from a timer;
'   DriveWizard does so for the Application Wizard step by step, with CheckTables (tables step), PastTableLimit and
'   ChooseLanguage (languages step) for what a user does there; Log keeps notes for a test's report.
' - DesignerFixture.SecondApplicationFolder() gives a second application made the same way (once per run) on the tables
'   Roles and Users (UserID, UserName, RoleID: a foreign key to Roles, UserPassword), Notes (no key) and the view UserNames of the database
'   <database of GALVAVIK_TEST_MYSQL>_roles.
' - DesignerFixture.LoansApplicationFolder() gives a third one on the tables Members and Loans (two foreign keys to
'   Members, and Days; three loans of 10, 5 and 20 days, all borrowed by member 1 with member 2 as guarantor) and Shifts (a key of two columns, MemberID and ShiftNo) of the database <database of GALVAVIK_TEST_MYSQL>_loans.
' - DesignerFixture.KeywordsApplicationFolder() gives one on the tables Lessons (a column class) and event (a column return) of
'   the database <database of GALVAVIK_TEST_MYSQL>_keywords.
' - DesignerFixture.WebApiApplicationFolder() gives an application made as the first (once per run) with the type step's
'   RESTful API node checked (an application on .NET 4.5; the application step's RESTful box follows that node).
' - DesignerFixture.Database gives the connection string of the fixture's database (the tables above; OrderNotes
'   left out of the application, for tests that add a table).
Friend Module DesignerFixture

    Friend Const AppName As String = "GalvaVikApp"

    Private _folder As String
    Private _failure As String
    Private ReadOnly _made As New HashSet(Of String)

    ''' <summary>The connection string of the fixture's own database (the test database's name + "_app").</summary>
    Friend Function Database() As String
        Dim main As New MySqlConnectionStringBuilder(BaseClassesDatabaseTests.ConnectionString)
        main.Database &= "_app"
        Return main.ConnectionString
    End Function

    ''' <summary>The database (made anew) with the tables the statements make.</summary>
    Private Sub MakeTables(database As String, ParamArray statements As String())
        Dim builder As New MySqlConnectionStringBuilder(database)
        Dim name As String = builder.Database
        builder.Database = ""
        BaseClassesDatabaseTests.ExecuteOn(builder.ConnectionString, {"DROP DATABASE IF EXISTS `" & name & "`", "CREATE DATABASE `" & name & "`", "USE `" & name & "`"}.Concat(statements).ToArray())
    End Sub

    Private Sub MakeTables()
        MakeTables(Database(),
            "CREATE TABLE Customers (CustomerID int NOT NULL AUTO_INCREMENT PRIMARY KEY, Name varchar(50) NOT NULL, City varchar(50))",
            "CREATE TABLE Products (ProductID int NOT NULL AUTO_INCREMENT PRIMARY KEY, Name varchar(50) NOT NULL, Price decimal(10,2))",
            "CREATE TABLE Orders (OrderID int NOT NULL AUTO_INCREMENT PRIMARY KEY, CustomerID int NOT NULL, ProductID int NOT NULL, Quantity int, OrderDate datetime, " &
                "FOREIGN KEY (CustomerID) REFERENCES Customers(CustomerID), FOREIGN KEY (ProductID) REFERENCES Products(ProductID))",
            "CREATE TABLE OrderNotes (OrderID int, Note varchar(200))",
            "INSERT INTO Customers (Name, City) VALUES ('Ann', 'Oslo'), ('Bob', 'Bergen')",
            "INSERT INTO Products (Name, Price) VALUES ('Pen', 2.50), ('Pad', 4.00)",
            "INSERT INTO Orders (CustomerID, ProductID, Quantity, OrderDate) VALUES (1, 1, 3, '2026-01-01'), (2, 2, 1, '2026-01-02')")
    End Sub

    ''' <summary>The folder of the application the designer made (made on the first call of the run).</summary>
    Friend Function ApplicationFolder() As String
        SyncLock GetType(DesignerFixture)
            If _folder Is Nothing AndAlso _failure Is Nothing Then
                Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "designer-app", AppName)
                If Directory.Exists(Path.GetDirectoryName(folder)) Then Directory.Delete(Path.GetDirectoryName(folder), True)
                Directory.CreateDirectory(Path.GetDirectoryName(folder))
                MakeTables()
                _failure = MakeApplication(folder, Database(), Nothing, "Customers", "Products", "Orders")
                If _failure Is Nothing Then _folder = folder
            End If
            If _folder Is Nothing Then Throw New InvalidOperationException("The designer made no application: " & _failure)
            Return _folder
        End SyncLock
    End Function

    ''' <summary>Where New Application chooses the RESTful API: the type step's node.</summary>
    Private Const TypeStep As String = "type step"

    ''' <summary>New Application in the folder on the database's tables (with the RESTful API where restful names the step): Nothing
    ''' when it wrote the application, else its log.</summary>
    Private Function MakeApplication(folder As String, database As String, restful As String, ParamArray tables As String()) As String
        Dim log As String() = NewApplication(folder, database, restful, Nothing, tables)
        Return If(File.Exists(Path.Combine(folder, "AppInfo.xml")), Nothing, String.Join(Environment.NewLine, log))
    End Function

    ''' <summary>The log of New Application in the folder on the database's tables (with the RESTful API where restful names
    ''' the step, and the type step's SharePoint version checked where one is given: "SharePoint 2007" or "SharePoint 2010").</summary>
    Friend Function NewApplication(folder As String, database As String, restful As String, sharePoint As String, ParamArray tables As String()) As String()
        Dim domain As AppDomain = Nothing
        Dim maker As NewApplicationSession = DesignerInstall.Create(Of NewApplicationSession)(domain)
        maker.TypeRestful = restful = TypeStep
        maker.SharePoint = sharePoint
        Try
            Return maker.Make(folder, database, tables)
        Finally
            DesignerInstall.Unload(domain)
        End Try
    End Function

    ''' <summary>A second application made as the first (GalvaVikApp under designer-second-app, once per run), on the tables
    ''' Roles and Users (UserID, UserName, RoleID: a foreign key to Roles, UserPassword), Notes (no key) and the view UserNames of the database <fixture's database>_roles;
    ''' tests copy it to change it.</summary>
    Friend Function SecondApplicationFolder() As String
        Return MadeApplication("designer-second-app", "_roles", Nothing, {"Roles", "Users", "Notes", "UserNames"},
            "CREATE TABLE Roles (RoleID int NOT NULL AUTO_INCREMENT PRIMARY KEY, Name varchar(50) NOT NULL)",
            "CREATE TABLE Users (UserID int NOT NULL AUTO_INCREMENT PRIMARY KEY, UserName varchar(50) NOT NULL, RoleID int NOT NULL, UserPassword varchar(50), FOREIGN KEY (RoleID) REFERENCES Roles(RoleID))",
            "INSERT INTO Roles (Name) VALUES ('Admin'), ('Guest')",
            "INSERT INTO Users (UserName, RoleID, UserPassword) VALUES ('Ann', 1, 'ann-pw'), ('Bob', 2, 'bob-pw')",
            "CREATE TABLE Notes (Note varchar(50))",
            "INSERT INTO Notes (Note) VALUES ('First note')",
            "CREATE VIEW UserNames AS SELECT UserName FROM Users")
    End Function

    ''' <summary>A third application made as the first (GalvaVikApp under designer-loans-app, once per run), on the tables
    ''' Members and Loans (two foreign keys to Members: two join paths between them) and Shifts (a two-column key) of the database
    ''' <fixture's database>_loans; tests copy it to change it.</summary>
    Friend Function LoansApplicationFolder() As String
        Return MadeApplication("designer-loans-app", "_loans", Nothing, {"Members", "Loans", "Shifts"},
            "CREATE TABLE Members (MemberID int NOT NULL AUTO_INCREMENT PRIMARY KEY, MemberName varchar(50) NOT NULL)",
            "CREATE TABLE Loans (LoanID int NOT NULL AUTO_INCREMENT PRIMARY KEY, BorrowerID int NOT NULL, GuarantorID int NOT NULL, Days int, " &
                "FOREIGN KEY (BorrowerID) REFERENCES Members(MemberID), FOREIGN KEY (GuarantorID) REFERENCES Members(MemberID))",
            "INSERT INTO Members (MemberName) VALUES ('Ann'), ('Bob')",
            "INSERT INTO Loans (BorrowerID, GuarantorID, Days) VALUES (1, 2, 10), (1, 2, 5), (1, 2, 20)",
            "CREATE TABLE Shifts (MemberID int NOT NULL, ShiftNo int NOT NULL, Hours int, PRIMARY KEY (MemberID, ShiftNo))",
            "INSERT INTO Shifts (MemberID, ShiftNo, Hours) VALUES (1, 1, 8), (1, 2, 6), (2, 1, 7)")
    End Function

    ''' <summary>An application made as the first (GalvaVikApp under designer-keywords-app, once per run) on the tables Lessons
    ''' (a column named class) and event (a column named return), named with C# keywords, of the database
    ''' <fixture's database>_keywords; tests copy it to change it.</summary>
    Friend Function KeywordsApplicationFolder() As String
        Return MadeApplication("designer-keywords-app", "_keywords", Nothing, {"Lessons", "event"},
            "CREATE TABLE Lessons (LessonID int NOT NULL AUTO_INCREMENT PRIMARY KEY, `class` varchar(50), Title varchar(50))",
            "CREATE TABLE `event` (EventID int NOT NULL AUTO_INCREMENT PRIMARY KEY, `return` int)",
            "INSERT INTO Lessons (`class`, Title) VALUES ('Math', 'Sums')",
            "INSERT INTO `event` (`return`) VALUES (7)")
    End Function

    ''' <summary>An application made as the first (GalvaVikApp under designer-webapi-app, once per run) with the type step's
    ''' RESTful API node checked (so on .NET 4.5); tests copy it to change it.</summary>
    Friend Function WebApiApplicationFolder() As String
        ApplicationFolder()
        Return MadeApplication("designer-webapi-app", "", TypeStep, {"Customers", "Products", "Orders"})
    End Function

    ''' <summary>The application (made once per run, with the RESTful API where restful names the step) in the folder of that name in
    ''' the test output folder, on the tables of the database <fixture's database><suffix>, which the statements (if any)
    ''' make anew.</summary>
    Private Function MadeApplication(name As String, suffix As String, restful As String, tables As String(), ParamArray statements As String()) As String
        SyncLock GetType(DesignerFixture)
            Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name, AppName)
            If Not _made.Contains(name) Then
                If Directory.Exists(Path.GetDirectoryName(folder)) Then Directory.Delete(Path.GetDirectoryName(folder), True)
                Directory.CreateDirectory(Path.GetDirectoryName(folder))
                Dim db As New MySqlConnectionStringBuilder(Database())
                db.Database &= suffix
                If statements.Length > 0 Then MakeTables(db.ConnectionString, statements)
                Dim failure As String = MakeApplication(folder, db.ConnectionString, restful, tables)
                If failure IsNot Nothing Then Throw New InvalidOperationException("The designer made no application: " & failure)
                _made.Add(name)
            End If
            Return folder
        End SyncLock
    End Function

    ''' <summary>A T in a new install domain, with the main window open on the application (the fixture's by default).</summary>
    Friend Function Open(Of T As DesignerSession)(ByRef domain As AppDomain, Optional folder As String = Nothing) As T
        If folder Is Nothing Then folder = ApplicationFolder()
        Dim session As T = DesignerInstall.Create(Of T)(domain)
        session.Start()
        session.OpenApplication(folder)
        Return session
    End Function

    ''' <summary>What the body returns from a T opened on the application (Open), whose domain is unloaded afterwards.</summary>
    Friend Function Run(Of T As DesignerSession, TResult)(body As Func(Of T, TResult), Optional folder As String = Nothing) As TResult
        Dim domain As AppDomain = Nothing
        Try
            Return body(Open(Of T)(domain, folder))
        Finally
            If domain IsNot Nothing Then DesignerInstall.Unload(domain)
        End Try
    End Function

    ''' <summary>A copy of the fixture's application (or the one in source) in a folder of its own, for a test that changes it.</summary>
    Friend Function CopyApplication(target As String, Optional source As String = Nothing) As String
        If source Is Nothing Then source = ApplicationFolder()
        If Directory.Exists(target) Then Directory.Delete(target, True)
        For Each d As String In Directory.GetDirectories(source, "*", SearchOption.AllDirectories)
            Directory.CreateDirectory(d.Replace(source, target))
        Next
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            File.Copy(f, f.Replace(source, target))
        Next
        Return target
    End Function

End Module

''' <summary>The main window in the install domain, and a watch on the dialogs it shows.</summary>
Public Class DesignerSession
    Inherits MarshalByRefObject

    Private ReadOnly _messages As New List(Of String)
    Protected ReadOnly _log As New List(Of String)
    Private ReadOnly _answers As New List(Of KeyValuePair(Of String, DialogResult))
    Private _watch As Timer

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    ''' <summary>Work done on the development server (on the open application, or on the folder given), started for it
    ''' and stopped after it; the server the open started for its page preview is ended first (a second start would
    ''' leave it running).</summary>
    Protected Sub OnWebServer(work As Action, Optional folder As String = Nothing)
        GalvaVik.Designer.WebServerUtils.WebServerStop()
        If folder Is Nothing Then
            GalvaVik.Designer.WebServerUtils.WebServerStart()
        Else
            GalvaVik.Designer.WebServerUtils.Framework20WebServerStart(folder)
        End If
        Try
            work()
        Finally
            GalvaVik.Designer.WebServerUtils.WebServerStop()
        End Try
    End Sub

    ''' <summary>Captions and texts of the message boxes shown so far ("caption: text").</summary>
    Public ReadOnly Property Messages As String()
        Get
            SyncLock _messages
                Return _messages.ToArray()
            End SyncLock
        End Get
    End Property

    ''' <summary>The next message box whose text holds the text is answered with the result (others are closed).</summary>
    Public Sub Answer(text As String, result As DialogResult)
        _answers.Add(New KeyValuePair(Of String, DialogResult)(text, result))
    End Sub

    ''' <summary>Pumps until the condition holds or the seconds pass; returns whether it holds.</summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), seconds As Double) As Boolean
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        While Not condition()
            If DateTime.Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function

    ''' <summary>The build in the status dialog (made with the arguments its menu item gives it), shown and waited for;
    ''' with cancel, Cancel is pressed once the build's first step has begun.</summary>
    Friend Shared Function Build(dialog As GalvaVik.Designer.BuildStatusDialog, Optional cancel As Boolean = False) As GalvaVik.Designer.BuildStatusDialog
        dialog.Show()
        WaitFor(Function()
                    If cancel AndAlso dialog.btnCancel.Enabled AndAlso dialog.lblProgressMessage.Text <> "Building the application..." Then dialog.btnCancel.PerformClick()
                    Return GalvaVik.DesignerUI.BuildMenuHandler.CancelableThread Is Nothing AndAlso dialog._allowClose
                End Function, 300)
        Return dialog
    End Function

    ''' <summary>Closes each licence refusal (its own dialog, FeatureMessage) as its user would and hands on its text;
    ''' the timer doing it is started, for the caller to stop.</summary>
    Friend Shared Function ClosingRefusals(refused As Action(Of String)) As Timer
        Dim closer As New Timer() With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each box As FeatureMessage In Application.OpenForms.OfType(Of FeatureMessage)().Where(Function(f) f.Visible).ToArray()
                                        refused(String.Join(" ", box.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()
        Return closer
    End Function

    ''' <summary>Raises the dialog's activation, as a window manager would on showing it (there is none under Xvfb).</summary>
    Friend Shared Sub Activate(dialog As Form)
        GetType(Form).GetMethod("OnActivated", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {EventArgs.Empty})
    End Sub

    ''' <summary>The text a message box shows (Mono's message box draws it from a field of its own).</summary>
    Private Shared Function BoxText(box As Form) As String
        Dim texts As New List(Of String)
        For Each f As FieldInfo In box.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance)
            If f.FieldType Is GetType(String) Then
                Dim value As String = CStr(f.GetValue(box))
                If Not String.IsNullOrEmpty(value) AndAlso value <> box.Text Then texts.Add(value)
            End If
        Next
        Return String.Join(" ", texts)
    End Function

    Private Sub Watch(sender As Object, e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If Not box.Visible Then Continue For
            Dim text As String
            If box.GetType().Name.Contains("MessageBox") Then
                text = BoxText(box)
            ElseIf box.GetType().Name.Contains("Exception") Then
                ' An exception no handler took, as the Windows Forms exception dialog shows it.
                text = String.Join(" ", box.Controls.Cast(Of Control)().Select(Function(c) c.Text))
            Else
                Continue For
            End If
            SyncLock _messages
                _messages.Add(box.Text & ": " & text)
            End SyncLock
            Dim result As DialogResult = DialogResult.Cancel
            Dim answer As KeyValuePair(Of String, DialogResult) = _answers.FirstOrDefault(Function(a) text.Contains(a.Key))
            If answer.Key IsNot Nothing Then
                _answers.Remove(answer)
                result = answer.Value
            End If
            ' A box shown from a worker thread runs on that thread.
            box.BeginInvoke(New MethodInvoker(Sub()
                                                  box.DialogResult = result
                                                  box.Close()
                                              End Sub))
        Next
    End Sub

    Protected Sub Log(text As String)
        SyncLock _log
            _log.Add(text)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs start, which shows a modal dialog, while a timer acts in it as a user would: while find gives the dialog
    ''' shown, act(dialog) runs on the dialog's thread, one act at a time. Past the seconds the dialog is cancelled.
    ''' </summary>
    Friend Sub Drive(Of TForm As Form)(start As Action, find As Func(Of TForm), act As Action(Of TForm), cancel As Action(Of TForm), Optional seconds As Double = 60)
        Dim busy As Boolean = False
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        Dim driver As New Timer() With {.Interval = 300}
        AddHandler driver.Tick,
            Sub()
                Dim dlg As TForm = find()
                If busy OrElse dlg Is Nothing OrElse Not dlg.Visible Then Return
                If DateTime.Now > deadline Then
                    Log("stopped on " & dlg.Text & " (" & String.Join(" | ", Messages) & ")")
                    driver.Stop()
                    cancel(dlg)
                    Return
                End If
                busy = True
                dlg.BeginInvoke(New MethodInvoker(
                    Sub()
                        Try
                            act(dlg)
                        Catch ex As Exception
                            Log("error in " & dlg.Text & ": " & ex.ToString())
                        Finally
                            busy = False
                        End Try
                    End Sub))
            End Sub
        driver.Start()
        Try
            start()
        Catch ex As Exception
            Log("dialog: " & ex.ToString())
        End Try
        driver.Stop()
    End Sub

    ''' <summary>
    ''' Drives a page builder wizard (the query or configuration wizard of a page's panel) that start shows (Drive): at
    ''' each step shown its name is kept with the lines act(wizard) returns for what the user does there, then Next is
    ''' pressed, or Finish where Next is disabled; the first line of an error the program's error dialog shows is kept,
    ''' the dialog closed, and the wizard closed after it. Returns the lines kept, then the log.
    ''' </summary>
    Friend Function DrivePageBuilderWizard(start As Action, act As Func(Of TSWizards.BaseWizard, IEnumerable(Of String))) As String()
        Dim seen As New List(Of String)
        Drive(Of Form)(start,
            Function() Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso (TypeOf f Is PageBuilderWizardDialog OrElse f.GetType().Name = "GlobalErrorDialog")),
            Sub(f)
                If TypeOf f Is PageBuilderWizardDialog Then
                    Dim wizard As TSWizards.BaseWizard = DesignerWindow.AllControls(f).OfType(Of TSWizards.BaseWizard)().First()
                    If seen.Any(Function(t) t.Contains("Exception")) Then
                        f.Close()
                        Return
                    End If
                    seen.Add(wizard.CurrentStep.Name)
                    seen.AddRange(act(wizard))
                    Dim nextButton As Button = CType(wizard.Controls.Find("next", True)(0), Button)
                    ' Pressed after this act, so that an error dialog it shows is found and closed.
                    f.BeginInvoke(New MethodInvoker(AddressOf CType(wizard.Controls.Find(If(nextButton.Enabled, "next", "finish"), True)(0), Button).PerformClick))
                    Return
                End If
                seen.Add(DesignerWindow.AllControls(f).Select(Function(c) c.Text).First(Function(t) t.Contains("Exception")).Split(CChar(vbLf))(0))
                f.Close()
            End Sub,
            Sub(f) f.Close(), 60)
        Return seen.Concat(_log).ToArray()
    End Function

    ''' <summary>
    ''' Drives the Application Wizard that start shows (Drive): each time a step shows, act(wizard, step name, visit)
    ''' does what the user does there and returns the button then pressed ("next", "finish", or Nothing).
    ''' </summary>
    Friend Sub DriveWizard(start As Action, act As Func(Of AppWizard, String, Integer, String), Optional seconds As Double = 60)
        Dim visits As New Dictionary(Of String, Integer)
        Drive(start,
            Function() If(MainForm.Instance.AppWizDialog IsNot Nothing AndAlso MainForm.Instance.AppWizDialog.AppWiz.CurrentStep IsNot Nothing, MainForm.Instance.AppWizDialog, Nothing),
            Sub(dlg)
                Dim wizard As AppWizard = dlg.AppWiz
                Dim name As String = dlg.CurrentStepName()
                Dim visit As Integer = If(visits.ContainsKey(name), visits(name), 0) + 1
                visits(name) = visit
                Select Case act(wizard, name, visit)
                    Case "next" : wizard.NextButton.PerformClick()
                    Case "finish" : CType(wizard.Controls.Find("finish", True)(0), Button).PerformClick()
                End Select
            End Sub,
            Sub(dlg) dlg.AppWiz.CancelClicked(), seconds)
    End Sub

    ''' <summary>
    ''' The tables step refuses Next on the licence's table limit (0 without a licence): the test begins past that
    ''' check, where the wizard goes on to the next step.
    ''' </summary>
    Friend Sub PastTableLimit(wizard As AppWizard)
        Log("past the table limit: " & Messages.LastOrDefault())
        wizard.SetCurrentStep(wizard.Step4, TSWizards.BaseWizard.StepDirection.Forwards)
    End Sub

    ''' <summary>On the languages step (Step7), adds the first language offered when none is selected.</summary>
    Friend Sub ChooseLanguage(wizard As AppWizard)
        Dim languages As LanguageSetupStep = wizard.Step7
        Log("languages " & languages.lbxLanguages.Items.Count & ", selected " & languages.lbxSelectedLanguages.Items.Count)
        If languages.lbxSelectedLanguages.Items.Count = 0 AndAlso languages.lbxLanguages.Items.Count > 0 Then
            languages.lbxLanguages.SelectedIndex = 0
            languages.btnAdd.PerformClick()
        End If
    End Sub

    ''' <summary>On the tables step (Step3), checks the named tables of the database (its name, or "server\database").</summary>
    Friend Sub CheckTables(wizard As AppWizard, database As String, ParamArray tables As String())
        For Each server As TreeNode In wizard.Step3.userDatabaseTableSelection.trvAvailableTables.Nodes
            server.Expand()
            For Each base As TreeNode In server.Nodes
                Log("database node " & base.Text)
                If base.Text <> database AndAlso base.FullPath <> database Then Continue For
                base.Expand()
                For Each kind As TreeNode In base.Nodes
                    kind.Expand()
                    For Each table As TreeNode In kind.Nodes
                        Log("table node " & table.Text)
                        If tables.Contains(table.Text) Then table.Checked = True
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>Creates MainForm as the program does past the licence (as DesignerStartTests) and shows it.</summary>
    Public Overridable Sub Start()
        ' The program's start, GalvaVik.exe's Main, runs in this domain as in the program's own, which has it as its entry
        ' assembly (BaseClasses asks for one to tell the designer from a web site), and is refused at the licence gate.
        Try
            AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalvaVik.exe"))
        Catch ex As System.ComponentModel.LicenseException
        End Try
        ' Before an application is open the settings are the defaults of the install's page style.
        GalvaVik.Designer.AppInfoSettings.ReplaceWith(GalvaVik.Designer.AppInfoSettings.CreateApplicationSettings())
        Dim form As New MainForm(New String() {})
        GetType(MainForm).GetField("_initialActivation", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, False)
        form.Show()
        BeginPastOpenLimit(form)
        ContextManager.SetNoOpenApplication()
        _watch = New Timer() With {.Interval = 100}
        AddHandler _watch.Tick, AddressOf Watch
        _watch.Start()
        DesignerWindow.Pump(2)
    End Sub

    ''' <summary>
    ''' The open's last check refuses an application with more tables or pages than the edition allows (none without a
    ''' licence). The test begins just past that check: on that refusal the open goes on as it does after the check
    ''' (IsOpenSuccessful, then FileMenuHandler.EndOpenApplication with success).
    ''' </summary>
    Private Shared Sub BeginPastOpenLimit(form As MainForm)
        GetType(MainForm).GetField("_EndOpenApplication", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, New MainForm.EndOpenApplicationDelegate(
            Sub(success, ex, enableMenus, openTab, clearWizard, usedDialog, newApp)
                Dim limits As New List(Of String) From {
                    GalvaVik.Designer.LicenseFeatures.LimitMessage(GalvaVik.Designer.LicenseFeatures.LimitType.Tables, MainForm.Instance.NumberOfTables),
                    GalvaVik.Designer.LicenseFeatures.LimitMessage(GalvaVik.Designer.LicenseFeatures.LimitType.Pages, MainForm.Instance.NumberOfPages)}
                If Not success AndAlso ex IsNot Nothing AndAlso limits.Contains(ex.Message) Then
                    MainForm.IsOpenSuccessful = True
                    success = True
                    ex = Nothing
                End If
                FileMenuHandler.EndOpenApplication(success, ex, enableMenus, openTab, clearWizard, usedDialog, newApp)
            End Sub))
    End Sub

    ''' <summary>File > Open of the folder (FileMenuHandler.OpenApplication); returns whether the application is open.</summary>
    Public Function OpenApplication(folder As String) As Boolean
        FileMenuHandler.OpenApplication(folder, False)
        ' The open has ended (or was refused) once its stage is back at "0".
        Return WaitFor(Function() FileMenuHandler._OpenApplicationStage = "0", 120) AndAlso
            GalvaVik.Designer.ApplicationFunctions.GetApplicationName() = Path.GetFileName(folder)
    End Function

    ''' <summary>Selects the page's node in its folder under Presentation Layer (Pages) in Application Explorer.</summary>
    Public Sub SelectPage(pageFolder As String, page As String)
        Dim trees As New List(Of TreeView)
        trees.AddRange(DesignerWindow.AllControls(MainForm.Instance.objTreeView).OfType(Of TreeView)())
        Dim pages As TreeNode = trees.SelectMany(Function(t) t.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = "Presentation Layer (Pages)")
        Dim node As TreeNode = pages.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = pageFolder).Nodes.Cast(Of TreeNode)().First(Function(n) Path.GetFileNameWithoutExtension(n.Text) = page)
        node.TreeView.SelectedNode = node
        DesignerWindow.Pump(1)
    End Sub

    ''' <summary>Names of the nodes of Application Explorer's trees, depth first ("parent/child").</summary>
    Public Function ExplorerNodes() As String()
        Dim names As New List(Of String)
        For Each tree As TreeView In DesignerWindow.AllControls(MainForm.Instance.objTreeView).OfType(Of TreeView)()
            names.AddRange(NodePaths(tree.Nodes, ""))
        Next
        Return names.ToArray()
    End Function

    ''' <summary>Names of the nodes and of all nodes under them, depth first, each after the prefix ("prefix" + "parent/child").</summary>
    Friend Shared Function NodePaths(nodes As TreeNodeCollection, prefix As String) As List(Of String)
        Dim names As New List(Of String)
        For Each n As TreeNode In nodes
            names.Add(prefix & n.Text)
            names.AddRange(NodePaths(n.Nodes, prefix & n.Text & "/"))
        Next
        Return names
    End Function

End Class

''' <summary>File > New > Application through the wizard's steps, as a user goes through them.</summary>
Public Class NewApplicationSession
    Inherits DesignerSession

    Private _tables As String()

    ''' <summary>Instead of making the application: the application step's RESTful box noted (enabled, checked) at each of
    ''' its shows, going back to the type step after the first to check its RESTful node, after the second to uncheck it,
    ''' and cancelling the wizard after the third.</summary>
    Public Property BoxWalk As Boolean

    ''' <summary>The SharePoint version the type step checks (its node's text), or Nothing.</summary>
    Public Property SharePoint As String
    ''' <summary>Whether the type step's RESTful API node is checked.</summary>
    Public Property TypeRestful As Boolean

    Public Function Make(folder As String, connectionString As String, ParamArray tables As String()) As String()
        _tables = tables
        Start()
        Dim db As New MySqlConnectionStringBuilder(connectionString)
        Dim finished As Boolean = False
        Dim shown As Integer = 0
        DriveWizard(AddressOf FileMenuHandler.NewApplication,
            Function(wizard, name, visit)
                If visit = 1 Then Log("step " & name)
                If BoxWalk AndAlso name = "Step6" Then
                    Log("RESTful box " & wizard.Step6.cbxRESTful.Enabled & " " & wizard.Step6.cbxRESTful.Checked)
                    If visit = 3 Then wizard.CancelClicked() Else CType(wizard.Controls.Find("back", True)(0), Button).PerformClick()
                    Return Nothing
                ElseIf BoxWalk AndAlso name = "Step5" AndAlso visit > 1 Then
                    wizard.Step5.Restapi.Checked = visit = 2
                    Return "next"
                End If
                If name = "Step3" AndAlso visit = 1 Then
                    ' Next with no table selected: the wizard's own message.
                ElseIf name = "Step3" AndAlso visit > 2 Then
                    PastTableLimit(wizard)
                    Return Nothing
                ElseIf visit = 1 OrElse name = "Step3" Then
                    DoStep(wizard, name, db, folder)
                End If
                If name <> "Step7" Then Return "next"
                finished = True
                shown = Messages.Length
                Return "finish"
            End Function)
        Log("wizard closed")
        Try
            ' Until the application is open, or the wizard has said why it is not.
            If finished Then WaitFor(Function() (File.Exists(Path.Combine(folder, "AppInfo.xml")) AndAlso
                           GalvaVik.Designer.ApplicationFunctions.GetApplicationName() = AppName) OrElse
                           Messages.Skip(shown).Any(Function(m) m.Contains("Failed to create the application.")), 60)
            DesignerWindow.Pump(5)
        Catch ex As Exception
            Log("after Finish: " & ex.ToString())
        End Try
        Log("forms: " & String.Join(", ", Application.OpenForms.Cast(Of Form)().Select(Function(f) f.GetType().Name & "[" & f.Text & "," & f.Visible & "]")))
        If Directory.Exists(folder) Then Log("files: " & String.Join(", ", Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Take(60)))
        For Each box As TextBoxBase In DesignerWindow.AllControls(MainForm.Instance).OfType(Of TextBoxBase)().Where(Function(b) b.Text.Length > 0)
            Log("text " & box.Name & ": " & Right(box.Text, 3000))
        Next
        For Each m As String In Messages
            Log("message " & m)
        Next
        Return _log.ToArray()
    End Function

    Private Const AppName As String = DesignerFixture.AppName

    Private Sub DoStep(wizard As AppWizard, name As String, db As MySqlConnectionStringBuilder, folder As String)
        Select Case name
            Case "Step2"
                Dim servers As DatabaseServerSelection = wizard.Step2.userDatabaseServerSelection1
                servers.rbtnMySql.Checked = True
                Dim info As ConnectionInfoMySQL = CType(servers.ConnectionInfoControl, ConnectionInfoMySQL)
                info.tbxServer.Text = db.Server
                info.tbxPort.Text = db.Port.ToString()
                info.tbxUserName.Text = db.UserID
                info.txtPassword.Text = db.Password
            Case "Step3"
                CheckTables(wizard, db.Database, _tables)
            Case "Step7"
                ChooseLanguage(wizard)
            Case "Step5"
                If TypeRestful Then wizard.Step5.Restapi.Checked = True
                If SharePoint IsNot Nothing Then
                    ' The user's click on the version's check box.
                    Dim version As TreeNode = If(SharePoint.EndsWith("2010"), wizard.Step5.MSsharept10, wizard.Step5.MSsharept07)
                    version.Checked = True
                    Log("type " & version.Text & " " & version.Checked & ", page style " & wizard.Step1.SelectedTheme)
                End If
            Case "Step6"
                wizard.Step6.txtAppName.Text = AppName
                wizard.Step6.txtAppDirectory.Text = folder
        End Select
    End Sub

End Class
