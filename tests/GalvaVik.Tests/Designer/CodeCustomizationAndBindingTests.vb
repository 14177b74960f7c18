Imports System.Windows.Forms
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.Main

' D21 on a copy of the fixture's application (DesignerFixture): Tools > Code Customization on a built page.
<Collection("WinForms")>
Public Class CodeCustomizationAndBindingTests

    Public Class CustomizationSession
        Inherits BuildSession

        ' The page selected in Application Explorer.
        Public Sub SelectPage(pageFolder As String, page As String)
            Dim pages As TreeNode = DesignerWindow.AllControls(MainForm.Instance.objTreeView).OfType(Of TreeView)().SelectMany(Function(t) t.Nodes.Cast(Of TreeNode)()).First(Function(n) n.Text = "Presentation Layer (Pages)")
            Dim node As TreeNode = pages.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = pageFolder).Nodes.Cast(Of TreeNode)().First(Function(n) Path.GetFileNameWithoutExtension(n.Text) = page)
            node.TreeView.SelectedNode = node
            DesignerWindow.Pump(2)
        End Sub

        ' Tools > Code Customization Wizard on the page: returns the customization the wizard's tree selects, then Finish
        ' is pressed (refused without the CodeCustomization licence feature) and the wizard goes on past that check as
        ' Finish does; last the file it changed, then saved (File > Save).
        Public Function CustomizePage(pageFolder As String, page As String) As String()
            SelectPage(pageFolder, page)
            Dim seen As New List(Of String)
            ' The refusal is its own dialog, closed as its user would.
            Dim closer As New Timer() With {.Interval = 200}
            AddHandler closer.Tick,
                Sub()
                    For Each box As FeatureMessage In Application.OpenForms.OfType(Of FeatureMessage)().Where(Function(f) f.Visible).ToArray()
                        seen.Add(String.Join(" ", box.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                        box.Close()
                    Next
                End Sub
            closer.Start()
            ModalDialogs.Drive(Of CustomizationWizardDialog)(AddressOf MainForm.Instance.miCustomize_CodeCustomizationWizard.PerformClick,
                Sub(d)
                    Dim wizard As CustomizationWizard = d.CurrentWizard
                    wizard.Controls.Find("next", True).OfType(Of Button)().First().PerformClick()
                    seen.Add(wizard._customizationSelectionStep.tvCustomizationTree.SelectedNode.FullPath)
                    wizard.Controls.Find("next", True).OfType(Of Button)().First().PerformClick()
                    wizard.Controls.Find("finish", True).OfType(Of Button)().First().PerformClick()
                    Dim primary As String = ""
                    CustomizationWizard.PerformVariableSubstitutions(wizard._parameterSubsitutionStep.SubstitutionBindings, primary)
                    seen.Add(CStr(GetType(CustomizationWizard).GetMethod("InsertCustomizationsIntoSafeCode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(wizard, {primary})))
                    seen.Add(wizard.GetCustomizedFileName)
                End Sub,
                Sub(d) d.Close())
            closer.Stop()
            ' The code shown in the code tab is saved as its user saves it (File > Save).
            MainForm.Instance.miFile_Save.PerformClick()
            DesignerWindow.Pump(1)
            Return seen.ToArray()
        End Function
    End Class

    <Fact>
    Public Sub CodeCustomizationGoesIntoTheBuiltPageCode()
        Dim folder As String = DesignerFixture.CopyApplication(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tools-apps", "customization", DesignerFixture.AppName))
        DesignerInstall.Run(Function(tools As CustomizationSession)
                                Dim built As String() = tools.RebuildAll(folder, False)
                                Assert.True(built(0) = "Finished.", String.Join(Environment.NewLine, built))
                                Dim result As String() = tools.CustomizePage("Customers", "Show-Customers-Table")
                                Assert.True(result.Length = 4 AndAlso result(2) = "True", String.Join(Environment.NewLine, result.Concat(tools.Messages)))
                                Assert.Equal({"Page\Set Page Title", "True", Path.Combine(folder, "Customers", "Show-Customers-Table.aspx.cs")}, {result(0), result(2), result(3)})
                                Assert.Contains("CodeCustomization feature is not available", result(1))
                                Assert.Contains("public void SetPageTitle(string title)", File.ReadAllText(result(3)))
                                Return True
                            End Function)
    End Sub

End Class
