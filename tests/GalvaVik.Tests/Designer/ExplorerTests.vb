Imports GalvaVik.Designer

' D10: Application Explorer's context menu and the rules its handlers rest on, from the main window behind the licence
' in the install domain.
<Collection("WinForms")>
Public Class ExplorerTests

    Public Class Explorer
        Inherits MarshalByRefObject

        ' The URL Set as Start Page and Set As Default Master report takes the development server's port; before any
        ' server has given one, MainForm.PortNumber is Nothing and a free port is taken.
        Public Function PortBeforeAnyServer() As String
            Dim form As DesignerUI.Main.MainForm = DesignerWindow.Show()
            Try
                Return (form.PortNumber Is Nothing).ToString() & ":" & WebServerUtils.GetWebServerPortNumber(False)
            Finally
                form.Dispose()
            End Try
        End Function
    End Class

    <Fact>
    Public Sub PortBeforeAnyServerIsAFreePort()
        Dim domain As AppDomain = Nothing
        Dim explorer As Explorer = DesignerInstall.Create(Of Explorer)(domain)
        Try
            Dim parts As String() = explorer.PortBeforeAnyServer().Split(":"c)
            Assert.Equal("True", parts(0))
            Assert.True(Integer.Parse(parts(1)) > 0)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

End Class
