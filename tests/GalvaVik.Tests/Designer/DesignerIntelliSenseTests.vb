Imports GalvaVik.DesignerUI.Main

' Opening an application starts IntelliSense on it: the assemblies of its Bin folder become known (its code files'
' types are loaded by the same thread once the folders it reads are passed; the fixture's application has no business
' or data access code yet, as the edition's build limit refuses its build).
<Collection("WinForms")>
Public Class DesignerIntelliSenseTests

    Public Class IntelliSenseSession
        Inherits DesignerSession

        ' Once loaded (or after a minute): the names of the assemblies IntelliSense references.
        Public Function References() As String()
            Dim resolver As ActiproSoftware.SyntaxEditor.AdvanceDotNetProjectResolver = MainForm.Instance.DotNetProjectResolver
            Dim names As Func(Of String()) = Function() resolver.ExternalReferences.Cast(Of String)().Select(Function(r) r.Split(","c)(0)).ToArray()
            WaitFor(Function() names().Contains("BaseClasses"), 60)
            Return names()
        End Function
    End Class

    <Fact>
    Public Sub OpeningAnApplicationLoadsItsAssemblies()
        Assert.Contains("BaseClasses", DesignerFixture.Run(Function(s As IntelliSenseSession) s.References()))
    End Sub

End Class
