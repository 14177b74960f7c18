' The path of a local sites file is placed in an environment variable before any test runs. The
' tests then create, move and remove virtual directories and check both the managers' answers and
' the file's text. Every folder is a fresh GUID-named directory, and each existence check and
' removal names both the application and its physical folder.
Imports GalvaVik.Designer

' Virtual directories through VirtualDirectoryManager and IIS7ApplicationManager (001, 004), on the
' IIS stand-in's local sites file (GALVAVIK_IIS_CONFIG). The IIS 6 metabase is not there, so
' VirtualDirectoryManager falls back to IIS 7 as it does on a machine without the metabase.
Public Class DesignerLibraryIisTests

    ''' <summary>
    ''' One sites file serves all tests in the class for the whole run.
    ''' </summary>
    Private Shared ReadOnly SitesFile As String = Path.Combine(Path.GetTempPath(), "galvavik-iis-" & Guid.NewGuid().ToString("N") & ".xml")

    ''' <summary>
    ''' The shared constructor sets the variable before any test touches the managers, so every
    ''' manager call in these tests uses this file.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("GALVAVIK_IIS_CONFIG", SitesFile)
    End Sub

    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "galvavik-app-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    <Fact>
    Public Sub CreateQueryUpdateAndDeleteAVirtualDirectory()
        Dim first As String = NewFolder()
        Dim second As String = NewFolder()
        Dim manager As New VirtualDirectoryManager()
        Dim unspecified As VirtualDirectoryManager.Trinary = VirtualDirectoryManager.Trinary.Unspecified

        Assert.True(manager.CreateVirtualDirWithoutImpersonation(first, "Orders", True, Nothing, unspecified, unspecified, unspecified))
        Assert.True(IIS7ApplicationManager.VirtualDirectoryExists("Orders", first))
        ' The sites file stores the folder as a quoted physicalPath attribute.
        Assert.Contains("physicalPath=""" & first & """", File.ReadAllText(SitesFile))

        ' Creating it again at another folder moves the application there.
        Assert.True(IIS7ApplicationManager.CreateVirtualDir("Orders", second, False))
        Assert.False(IIS7ApplicationManager.VirtualDirectoryExists("Orders", first))
        ' A leading slash on the name finds the same application.
        Assert.True(IIS7ApplicationManager.VirtualDirectoryExists("/Orders", second))

        Assert.True(IIS7ApplicationManager.RemoveVirtualDir("Orders", second))
        Assert.False(IIS7ApplicationManager.VirtualDirectoryExists("Orders", second))
        ' Removal deletes the entry from the file, so no "/Orders" path remains.
        Assert.DoesNotContain("/Orders", File.ReadAllText(SitesFile))
    End Sub

    <Fact>
    Public Sub ADirectoryThatDoesNotExistIsNeitherFoundNorRemovedNorUpdated()
        Dim folder As String = NewFolder()
        Dim unspecified As VirtualDirectoryManager.Trinary = VirtualDirectoryManager.Trinary.Unspecified

        Assert.False(IIS7ApplicationManager.VirtualDirectoryExists("NoSuchApp", folder))
        Assert.False(IIS7ApplicationManager.RemoveVirtualDir("NoSuchApp", folder))
        ' Updating a directory that does not exist returns False.
        Assert.False(New VirtualDirectoryManager().Update("localhost", "1", folder, "NoSuchApp", True, Nothing, unspecified, unspecified, unspecified))
    End Sub

    <Fact>
    Public Sub AnApplicationAtAnotherFolderIsNotRemoved()
        Dim folder As String = NewFolder()
        Assert.True(IIS7ApplicationManager.CreateVirtualDir("Customers", folder, True))

        ' Removal checks the folder as well as the name, so the wrong folder returns False and the
        ' application stays.
        Assert.False(IIS7ApplicationManager.RemoveVirtualDir("Customers", NewFolder()))
        Assert.True(IIS7ApplicationManager.VirtualDirectoryExists("Customers", folder))
        ' The created entry carries an applicationPool attribute in the sites file.
        Assert.Contains("applicationPool=", File.ReadAllText(SitesFile))
        Assert.True(IIS7ApplicationManager.RemoveVirtualDir("Customers", folder))
    End Sub

End Class
