Imports System.Reflection
Imports System.Xml.Xsl
Imports GalvaVik.Designer
Imports GalvaVik.Designer.CodeGenerator

' The three threads the main window's constructor starts compile the page, layout, menu and ASP stylesheets of the
' install folder (DesignerInstall); each must finish without error, leaving its compiled transforms loaded.
Public Class DesignerStartThreadsTests

    Public Class StartThreads
        Inherits MarshalByRefObject

        Private Shared Function Loaded(type As Type, field As String) As String
            Dim xsl As XslCompiledTransform = CType(type.GetField(field, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), XslCompiledTransform)
            Return field & ":" & (xsl IsNot Nothing AndAlso xsl.OutputSettings IsNot Nothing).ToString()
        End Function

        ' Runs the three initialisations on their own threads, as MainForm does; returns each error and what each loaded.
        Public Function Run() As String()
            Dim results As New List(Of String)
            Dim threads As New List(Of Threading.Thread)
            For Each start As Action In New Action() {AddressOf PageCreator.Initialize, AddressOf MenuTransform.Initialize, AddressOf ASPGenerator.InitializeASPTemplates}
                Dim body As Action = start
                threads.Add(New Threading.Thread(Sub()
                                                     Try
                                                         body()
                                                     Catch ex As Exception
                                                         SyncLock results
                                                             results.Add("error:" & ex.ToString())
                                                         End SyncLock
                                                     End Try
                                                 End Sub))
            Next
            threads.ForEach(Sub(t) t.Start())
            threads.ForEach(Sub(t) t.Join())
            results.Add(Loaded(GetType(PageCreator), "_XSLCBFTransform"))
            results.Add(Loaded(GetType(PageCreator), "_XSLLayoutTransform"))
            results.Add(Loaded(GetType(MenuTransform), "_XSLTransformLarge"))
            results.Add(Loaded(GetType(MenuTransform), "_XSLTransformSmall"))
            results.Add(Loaded(GetType(ASPGenerator), "_ASP_XSLTransform"))
            Return results.ToArray()
        End Function
    End Class

    <Fact>
    Public Sub StartThreadsCompileEveryStylesheet()
        Dim domain As AppDomain = Nothing
        Dim threads As StartThreads = DesignerInstall.Create(Of StartThreads)(domain)
        Try
            Assert.Equal({"_XSLCBFTransform:True", "_XSLLayoutTransform:True", "_XSLTransformLarge:True", "_XSLTransformSmall:True", "_ASP_XSLTransform:True"}, threads.Run())
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    Private Shared _generationRunning As New Threading.ManualResetEvent(False)
    Private Shared _generationRelease As New Threading.ManualResetEvent(False)
    Private Shared _generationWorker As Threading.Thread

    Private Shared Sub HeldGeneration(regenerateFilesOlderThan As Date, messageDelegate As StatusMessageEventHandler, incrementDelegate As BuildStatusDialog.IncrementCounterDelegate, buildCurrentPage As Boolean)
        _generationWorker = Threading.Thread.CurrentThread
        _generationRunning.Set()
        _generationRelease.WaitOne()
    End Sub

    ' Closing the application (CodeGenThread.Terminate) while a page generation runs: the code-generation worker ends
    ' once that run is over.
    <Fact>
    Public Sub CodeGenThreadEndsAfterTheRunTerminateCameIn()
        Dim generation As [Delegate] = New Action(Of Date, StatusMessageEventHandler, BuildStatusDialog.IncrementCounterDelegate, Boolean)(AddressOf HeldGeneration)
        Dim olderThan As Date = Date.MinValue
        Dim messages As StatusMessageEventHandler = Nothing
        Dim increments As BuildStatusDialog.IncrementCounterDelegate = Nothing
        Dim done As New Threading.AutoResetEvent(False)
        Try
            CodeGenThread.Instance.StartPagesDeploy(generation, olderThan, messages, increments, done)
            Assert.True(_generationRunning.WaitOne(10000))
            CodeGenThread.Terminate()
            _generationRelease.Set()
            Assert.True(done.WaitOne(10000))
            Assert.True(_generationWorker.Join(10000))
        Finally
            _generationRelease.Set()
            CodeGenThread.Terminate()
        End Try
    End Sub

End Class
