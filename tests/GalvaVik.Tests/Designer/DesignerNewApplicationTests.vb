' D3: File > New > Application through the wizard's steps to Finish writes the application (DesignerFixture makes it),
' and File > Open of its folder reads it through to the edition's page limit: without a licence (0 pages) the limit
' refuses the open, and the designer is left with no application, ready for the next open.
<Collection("WinForms")>
Public Class DesignerNewApplicationTests

    <Fact>
    Public Sub NewApplicationWritesTheApplicationAndOpenReadsIt()
        Dim folder As String = DesignerFixture.ApplicationFolder()
        Assert.True(File.Exists(Path.Combine(folder, "AppInfo.xml")))
        Assert.Contains("theme=""Riesling""", File.ReadAllText(Path.Combine(folder, "Web.config")))
        Dim result As String() = DesignerInstall.Run(Function(session As OpenSession) session.Open(folder))
        Assert.Collection(result, Sub(outcome) Assert.Equal("not open, stage 0, no application", outcome),
                          Sub(box) Assert.StartsWith("Open Application: Failed to open application. This edition of GalvaVik Designer is limited to 0 pages;", box))
    End Sub

End Class

''' <summary>File > Open of the folder.</summary>
Public Class OpenSession
    Inherits DesignerSession

    ''' <summary>How the open went ("open"/"not open", its stage, the application left open), then the message boxes shown.</summary>
    Public Function Open(folder As String) As String()
        Start()
        Dim opened As Boolean = OpenApplication(folder)
        Dim name As String = GalvaVik.Designer.ApplicationFunctions.GetApplicationName()
        Dim outcome As String = If(opened, "open", "not open") & ", stage " & GalvaVik.DesignerUI.FileMenuHandler._OpenApplicationStage &
            ", " & If(String.IsNullOrEmpty(name), "no application", name)
        Return {outcome}.Concat(Messages).ToArray()
    End Function

End Class
