Imports System.Diagnostics
Imports System.Reflection
Imports System.Xml.Linq
Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' Build, run and deploy from the Build and Tools menus, in the install domain behind the licence.
<Collection("WinForms")>
Public Class BuildRunDeployTests

    Public Class Designer
        Inherits MarshalByRefObject

        Private _form As MainForm

        Private Sub Open()
            GalvaVik.Designer.AppInfoSettings.ReplaceWith(GalvaVik.Designer.AppInfoSettings.CreateApplicationSettings(New GalvaVik.Designer.AppwizardOptions()))
            _form = New MainForm(New String() {})
            GetType(MainForm).GetField("_initialActivation", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(_form, False)
            _form.Show()
            ContextManager.SetNoOpenApplication()
            Application.DoEvents()
        End Sub

        ' Clicks a menu item; while its modal window is open, hands it (activated, as a window manager would) to
        ' answer, which closes it and returns what the test reads.
        Private Function ClickWithModal(item As Func(Of MainForm, MenuItem), answer As Func(Of Form, String)) As String
            Dim result As String = Nothing
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim modal As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot _form AndAlso f.Modal)
                                       If modal Is Nothing Then Return
                                       timer.Stop()
                                       DesignerSession.Activate(modal)
                                       Application.DoEvents()
                                       result = answer(modal)
                                   End Sub
            timer.Start()
            Open()
            item(_form).PerformClick()
            timer.Dispose()
            _form.Dispose()
            Return result
        End Function

        ' Build > Re-register ASP.NET with IIS: the caption and text of the message it shows.
        Public Function ReRegisterAspNet() As String
            Return ClickWithModal(Function(f) f.miBuild_AspNetReg, Function(modal)
                                                                       Dim text As String = CStr(modal.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(modal))
                                                                       modal.Close()
                                                                       Return modal.Text & ": " & text
                                                                   End Function)
        End Function

        ' Tools > Deployment Wizard: the intro's Next shows the type step, with its preselected type ready to go on.
        Public Function DeploymentTypeStep() As String
            Return ClickWithModal(Function(f) f.miDeploy_DeploymentWizard, Function(modal)
                                                                       Dim wizard As DeploymentWizard = CType(modal, DeploymentWizardDialog).CurrentWizard
                                                                       CType(wizard.WizardNextButton, Button).PerformClick()
                                                                       Dim shown As String = wizard.GetCurrentStep().Name & " " & wizard.DeploymentType.ToString() & " next:" & wizard.NextEnabled.ToString()
                                                                       modal.Close()
                                                                       Return shown
                                                                   End Function)
        End Function
    End Class

    ' What a call on the designer in its own install domain returns.
    Private Shared Function InDesigner(work As Func(Of Designer, String)) As String
        Return DesignerInstall.Run(work)
    End Function

    ' With no IIS here the designer says so and opens no registration dialog.
    <Fact>
    Public Sub ReRegisterAspNetSaysIisIsNotInstalled()
        Assert.Equal("Registration not available: IIS is not installed on this machine.", InDesigner(Function(d) d.ReRegisterAspNet()))
    End Sub

    ' The type step's preselected Deployment folder sets up the wizard's next steps.
    <Fact>
    Public Sub DeploymentWizardTypeStepGoesOnWithTheDeploymentFolder()
        Assert.Equal("Step0 CreateDeploymentFolder next:True", InDesigner(Function(d) d.DeploymentTypeStep()))
    End Sub

    ' Tools > Deployment Wizard to a deployment folder on a copy of the fixture, through its steps (the
    ' prerequisites, Visual Studio 2008 and its Web Deployment Projects add-in, found): Finish is refused without the
    ' deployment features and nothing is deployed; past that check Finish closes the wizard with OK and the deployment
    ' runs (DeploymentFolder.CreateDeploymentFolder): AddWebDeploymentProject writes the web deployment project from
    ' the install's template (the web site's folder in, the deployment folder out), then the build refuses at the
    ' edition's build limit; past it the build with the deployment installer builds that project, and the deployment
    ' folder holds the built application, which the install's development server serves as it does the application:
    ' its Customers table page lists the rows, and its Add page saves a customer.
    <Fact>
    Public Sub DeploymentWizardPastTheLicenceDeploysToAFolder()
        Dim folder As String = ToDeploy("i42deploy")
        Dim name As String = "Row" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim result As String() = DesignerInstall.Run(Function(session As DeploySession) session.DeployAndServe(folder, "Customers/Show-Customers-Table.aspx", "Customers/Add-Customers.aspx|" & name & "|Tromso"))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Dim refused As Integer = Array.FindIndex(result, Function(line) line.StartsWith("refused:"))
        Dim limit As Integer = Array.FindIndex(result, Function(line) line.StartsWith("Trial Edition build limit reached: "))
        Assert.True(refused > 0 AndAlso result(refused).Contains("The create deployment folder feature is not available"), shown)
        Assert.True(limit > refused, shown)
        Dim deployed As String = result(result.Length - 4)
        Assert.StartsWith("folder " & folder & "_Deploy", deployed)
        Dim deployFolder As String = Path.Combine(deployed.Substring("folder ".Length), "deploy")
        Dim project As XElement = XDocument.Load(Path.Combine(deployFolder, "deploy.wdproj")).Root.Elements().First()
        Assert.Equal(folder, project.Elements().First(Function(e) e.Name.LocalName = "SourceWebPhysicalPath").Value)
        Assert.Equal(deployFolder, project.Elements().First(Function(e) e.Name.LocalName = "OutputPath").Value)
        Assert.Contains("build Finished. ", result)
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(DesignerFixture.Database())
            cn.Open()
            Dim command As New MySql.Data.MySqlClient.MySqlCommand("SELECT City FROM Customers WHERE Name = @name", cn)
            command.Parameters.AddWithValue("@name", name)
            Dim city As Object = command.ExecuteScalar()
            command.CommandText = "DELETE FROM Customers WHERE Name = @name"
            command.ExecuteNonQuery()
            Assert.True(result(result.Length - 3).Contains("<td>Ann</td><td>Oslo</td>") AndAlso result(result.Length - 3).Contains("<td>Bob</td><td>Bergen</td>"), shown)
            Assert.True("Tromso".Equals(city) AndAlso result(result.Length - 1).StartsWith("/Customers/Show-Customers-Table.aspx"), shown)
        End Using
    End Sub

    ' A copy of the fixture in the temporary folder's subfolder, with no deployment folder beside it from earlier runs.
    Private Shared Function ToDeploy(name As String) As String
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(Path.GetTempPath(), name, DesignerFixture.AppName))
        For Each earlier As String In Directory.GetDirectories(Path.GetDirectoryName(folder), DesignerFixture.AppName & "_Deploy*")
            Directory.Delete(earlier, True)
        Next
        Return folder
    End Function

    ' The wizard's Windows Installer choice, past Finish's licence check and the build limit as above: the
    ' deployment folder gets the solution and the setup project of the install's templates, and the build with the
    ' deployment installer builds the setup project (the Visual Studio stand-in, in Windows Installer's place) into the
    ' installer file the wizard names (CommonUtils.GetMSIFileName), which carries the deployed site (App_Code with it).
    <Fact>
    Public Sub DeploymentWizardPastTheLicenceBuildsTheMsiInstaller()
        Dim folder As String = ToDeploy("i37msi")
        Dim result As String() = DesignerInstall.Run(Function(session As DeploySession) session.DeployToFolder(folder, msi:=True))
        Dim installer As String = Path.Combine(result.Last().Substring("folder ".Length), "setup", DesignerFixture.AppName & ".msi")
        Assert.True(result.Contains("build Finished. ") AndAlso File.Exists(installer), String.Join(Environment.NewLine, result))
        Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(installer)
            Assert.Contains("Customers/Show-Customers-Table.aspx", archive.Entries.Select(Function(e) e.FullName))
            Assert.Contains("App_Code/Customers/Show-Customers-Table.Controls.cs", archive.Entries.Select(Function(e) e.FullName))
        End Using
    End Sub

    ' The wizard's FTP choice, to an FTP server on this machine (Debian's python3-pyftpdlib, run for this test):
    ' past Finish's licence check and the build limit, the publishing connects and uploads the deployment folder into
    ' the server's folder the address names.
    <Fact>
    Public Sub DeploymentWizardPastTheLicencePublishesByFtp()
        Dim folder As String = ToDeploy("i37ftp")
        Dim root As String = Path.Combine(Path.GetDirectoryName(folder), "server")
        If Directory.Exists(root) Then Directory.Delete(root, True)
        Directory.CreateDirectory(root)
        Dim server As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.37.21 -p 21 -w -u galvavik -P galvavik -d """ & root & """") With {.UseShellExecute = False, .RedirectStandardError = True})
        Try
            server.BeginErrorReadLine()
            Assert.True(DesignerSession.WaitFor(Function()
                                                    Try
                                                        Using client As New Net.Sockets.TcpClient("127.0.37.21", 21)
                                                            Return True
                                                        End Using
                                                    Catch ex As Net.Sockets.SocketException
                                                        Return server.HasExited
                                                    End Try
                                                End Function, 20) AndAlso Not server.HasExited, "no FTP server")
            Dim result As String() = DesignerInstall.Run(Function(session As DeploySession) session.DeployToFolder(folder, ftp:={"ftp://127.0.37.21/site", "galvavik", "galvavik"}))
            Dim shown As String = String.Join(Environment.NewLine, result)
            Assert.True(result.Contains("connected True"), shown)
            Assert.True(File.Exists(Path.Combine(root, "site", "deploy", "Customers", "Show-Customers-Table.aspx")), shown)
        Finally
            server.Kill()
        End Try
    End Sub

    ' Build > Regenerate Stored Procedures on a copy of the fixture whose connection entry is SQL Server's (no server
    ' here): past the build limit and the stored-procedure feature, which this edition refuses, the SQL Server branch
    ' names each table's procedures after the table, and the connection check reports the server unreachable, which
    ' ends the regeneration.
    <Fact>
    Public Sub RegenerateStoredProceduresOnSqlServerNamesEachTablesProcedures()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(Path.GetTempPath(), "i42sp", DesignerFixture.AppName))
        Dim config As String = Path.Combine(folder, "Web.config")
        File.WriteAllText(config, System.Text.RegularExpressions.Regex.Replace(File.ReadAllText(config), "providerName=""[^""]*"" connectionString=""[^""]*""",
            "providerName=""System.Data.SqlClient"" connectionString=""Data Source=localhost,1;Initial Catalog=GalvaVikApp;User ID=galvavik;Password=galvavik;Connect Timeout=2"""))
        Dim result As String() = DesignerInstall.Run(Function(session As StoredProceduresSession) session.SqlServer(folder))
        Dim shown As String = String.Join(Environment.NewLine, result)
        Assert.True(result.Take(3).SequenceEqual({"Customers MS_SQL_SERVER pGalvaVikAppCustomers", "Orders MS_SQL_SERVER pGalvaVikAppOrders", "Products MS_SQL_SERVER pGalvaVikAppProducts"}), shown)
        Assert.True(result(3).StartsWith("False: Unable to connect to GalvaVikApp database on localhost,1 server."), shown)
    End Sub

End Class

''' <summary>Opens the application and deploys it through the deployment wizard.</summary>
Public Class DeploySession
    Inherits DesignerSession

    ''' <summary>
    ''' Tools > Deployment Wizard through its steps to Finish, which the licence refuses; then
    ''' again, and past the check at Finish (the steps' validation and saving, then OK as Finish gives), the deployment,
    ''' and past its build limit the build; the steps shown, the refusal, the message boxes, the build's end and errors
    ''' and the deployment folder the wizard saved. With an FTP address (ftp://host/folder, user and password) the
    ''' deployment is published there (the type step's FTP choice and the FTP step's values, as a user gives them), and
    ''' past the build the publishing goes on (PublishToCloud.Connect, then the deployment through its progress dialog,
    ''' which closes when done); with msi the type step's Windows Installer choice.
    ''' </summary>
    Public Function DeployToFolder(folder As String, Optional msi As Boolean = False, Optional ftp As String() = Nothing) As String()
        Start()
        OpenApplication(folder)
        Dim opened As Integer = Messages.Length
        ' The licence's refusal is a dialog of its own, closed as its user would.
        Dim closer As Timer = ClosingRefusals(Sub(text) Log("refused: " & text))
        For Each pastLicence As Boolean In {False, True}
            Drive(Sub() MainForm.Instance.miDeploy_DeploymentWizard.PerformClick(),
                  Function() If(DeploymentWizardDialog.Instance IsNot Nothing AndAlso DeploymentWizardDialog.Instance.Visible, DeploymentWizardDialog.Instance, Nothing),
                  Sub(dlg)
                      Dim wizard As DeploymentWizard = dlg.CurrentWizard
                      If wizard.Parent Is Nothing Then
                          ' No window manager activates the dialog here; its Activated handler shows the wizard.
                          Activate(dlg)
                          Return
                      End If
                      Dim current As TSWizards.BaseStep = wizard.GetCurrentStep()
                      If TypeOf current Is DeploymentTypeStep Then
                          If msi Then CType(current, DeploymentTypeStep).rbtnMSI.Checked = True
                          If ftp IsNot Nothing Then CType(current, DeploymentTypeStep).rbtnCloud.Checked = True
                      ElseIf TypeOf current Is CloudStep Then
                          CType(current, CloudStep).txtServerPath.Text = ftp(0)
                          CType(current, CloudStep).txtUserName.Text = ftp(1)
                          CType(current, CloudStep).txtPassword.Text = ftp(2)
                      End If
                      Log("step " & current.Name & " next:" & wizard.NextEnabled & " finish:" & wizard.FinishEnabled)
                      If Not wizard.FinishEnabled Then
                          CType(wizard.WizardNextButton, Button).PerformClick()
                      ElseIf Not pastLicence Then
                          CType(wizard.Controls.Find("finish", True)(0), Button).PerformClick()
                      ElseIf CBool(GetType(DeploymentWizard).GetMethod("ValidateSteps", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, Nothing)) Then
                          GetType(DeploymentWizard).GetMethod("SaveSettings", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(wizard, Nothing)
                          dlg.DialogResult = DialogResult.OK
                      End If
                  End Sub,
                  Sub(dlg) dlg.Close(), 120)
            _log.AddRange(Messages.Skip(opened))
            opened = Messages.Length
        Next
        closer.Dispose()
        ' Past the build limit: the build BuildApplication starts for CreateDeploymentFolder (its arguments, the
        ' deployment installer's build with it) in its status dialog.
        Dim dialog As GalvaVik.Designer.BuildStatusDialog = Build(New GalvaVik.Designer.BuildStatusDialog(True, False, True, False, Nothing, GalvaVik.Designer.DesignerSettings.Current.UsePreCompilation, Nothing, False))
        Log("build " & dialog.lblProgressMessage.Text & " " & String.Join(" | ", dialog._errors.Cast(Of String)()))
        _log.AddRange(Messages.Skip(opened))
        opened = Messages.Length
        If ftp IsNot Nothing Then
            Dim deployment As New GalvaVik.Designer.ApplicationDeployment()
            Dim agent As Object = Activator.CreateInstance(GetType(GalvaVik.Designer.ApplicationDeployment).GetNestedType("PublishToCloud", BindingFlags.NonPublic), True)
            GetType(GalvaVik.Designer.ApplicationDeployment).GetField("deploymentAgent", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(deployment, agent)
            Log("connected " & CStr(agent.GetType().GetMethod("Connect", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(agent, Nothing)))
            ' The progress dialog's "close when complete", as its user ticks it.
            GalvaVik.Designer.DesignerSettings.Current.BuildDialogAutoClose = True
            Drive(Sub() GetType(GalvaVik.Designer.ApplicationDeployment).GetMethod("DeployStarted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(deployment, Nothing),
                  Function() Application.OpenForms.OfType(Of GalvaVik.DesignerUI.Dialogs.ProgressDialog)().FirstOrDefault(),
                  Sub(progress)
                  End Sub,
                  Sub(progress) progress.Close(), 120)
            _log.AddRange(Messages.Skip(opened))
        End If
        Dim deployed As String = CStr(GalvaVik.Designer.AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder", Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large))
        Log("folder " & deployed)
        Return _log.ToArray()
    End Function

    ''' <summary>DeployToFolder, then on the development server started on the deployed site (the deployment folder's
    ''' deploy folder): what it answers for the page, then the page read and the page the post ends on for each form
    ''' (BuildSession.Saved).</summary>
    Public Function DeployAndServe(folder As String, page As String, ParamArray forms As String()) As String()
        Dim deployed As String() = DeployToFolder(folder)
        Dim served As New List(Of String)
        OnWebServer(Sub()
                        served.Add(BuildSession.Served("http://localhost:" & MainForm.Instance.PortNumber & "/" & page))
                        served.AddRange(forms.SelectMany(AddressOf BuildSession.Saved))
                    End Sub, Path.Combine(deployed.Last().Substring("folder ".Length), "deploy"))
        Return deployed.Concat(served).ToArray()
    End Function

End Class
''' <summary>Build > Regenerate Stored Procedures past its checks, on an application whose connection is SQL Server's.</summary>
Public Class StoredProceduresSession
    Inherits DesignerSession

    ''' <summary>
    ''' What the regeneration uses past the build limit and the stored-procedure feature: each table's server type and
    ''' the base name of its procedures (the SQL Server branch names each file and procedure so), then the connection
    ''' check's answer, which aborts the regeneration here with no server.
    ''' </summary>
    Public Function SqlServer(folder As String) As String()
        Start()
        OpenApplication(folder)
        For Each t As GalvaVik.Designer.SchemaManagement.XmlTableDefinition In GalvaVik.Designer.ApplicationFunctions.GetLinkedTables(True, True).OrderBy(Function(d) d.TableName)
            Log(t.TableName & " " & t.Connection.TypeOfServer.ToString() & " " & GalvaVik.Designer.NamingPolicy.GetStoredProcedureBasename(t))
        Next
        For Each connection As BaseClasses.Configuration.DatabaseConnection In New GalvaVik.Designer.DatabaseConnectionList().GetArrayList()
            Dim failure As String = ""
            Log(GalvaVik.Designer.SchemaLookup.VerifyConnection(connection, failure, True, False) & ": " & failure)
        Next
        Return _log.Concat(Messages).ToArray()
    End Function

End Class
