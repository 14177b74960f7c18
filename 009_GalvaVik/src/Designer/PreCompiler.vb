' Warms up ASPX pages by passing each page URL to NetUtils.TestUrl on a lowest-priority background
' thread, with URLs resolved against the current request's address. GetAllAppPages walks a pages
' folder recursively and builds a URL for every .aspx file. CompileAppPages hands that list to the
' compiler object and starts its thread without waiting for it. Errors during the requests are
' swallowed, and the caller gets True in every case.
Imports BaseClasses.Utils

Namespace Designer
    Class PreCompiler


#Region " Asynchronous Aspx Page Compiler"

        ''' <summary>
        ''' Holds page URLs and requests them one at a time; every access to the list locks the
        ''' instance.
        ''' </summary>
        Private Class AspxPageAsynchronousCompiler

            Friend Sub New(ByVal baseUri As Uri)
                Me.baseUri = baseUri
            End Sub

            ''' <summary>
            ''' Thread entry point; an exception ends the whole pass silently, so later pages in the
            ''' list are not requested.
            ''' </summary>
            Friend Sub Main()
                Try
                    CompileAll()
                Catch ex As Exception
                    'Ignore all errors
                End Try
            End Sub

            Friend Sub AddPage(ByVal pageUrl As String)
                SyncLock Me
                    pageUrls.Add(pageUrl)
                End SyncLock
            End Sub

            Friend Sub AddPages(ByVal pageUrls As String())
                SyncLock Me
                    Me.pageUrls.AddRange(pageUrls)
                End SyncLock
            End Sub

            Friend Sub CompileAll()
                Dim pageUrl As String

                SyncLock Me
                    ' The lock is held across all requests, so an AddPage or AddPages call made
                    ' during a run blocks until every page has been tried.
                    For Each pageUrl In pageUrls
                        CompilePage(pageUrl)
                    Next
                End SyncLock
            End Sub

            Private Function CompilePage(ByVal pageUrl As String) As Boolean
                ' Relative URLs resolve by Uri rules: with the base ".../app/Default.aspx",
                ' "Pages/A.aspx" becomes ".../app/Pages/A.aspx", while an absolute pageUrl
                ' replaces the base.
                Dim url As String = New Uri(baseUri, pageUrl).ToString()
                Return NetUtils.TestUrl(url, True, pageCompileTimeout, "", Nothing)
            End Function

            Friend Shared Function createThread(ByVal obj As AspxPageAsynchronousCompiler) As Threading.Thread
                Dim myThreadDelegate As New Threading.ThreadStart(AddressOf obj.Main)
                Dim myThread As New Threading.Thread(myThreadDelegate)
                myThread.Name = "Precompiler" & CommonUtils.LogID(False)
                myThread.Priority = Threading.ThreadPriority.Lowest
                Return myThread
            End Function

            Private baseUri As Uri
            Private pageCompileTimeout As Integer = 3600000
            Private pageUrls As New ArrayList

        End Class

#End Region

        ''' <summary>
        ''' Needs an active HttpContext because the base address comes from the current request; it
        ''' returns as soon as the thread starts.
        ''' </summary>
        Friend Shared Function CompileAppPages(ByVal appId As Integer) As Boolean
            Dim result As Boolean = True

            ' make asynchronous call

            Dim pages As ArrayList = GetAllAppPages(appId)
            Dim compiler As New AspxPageAsynchronousCompiler(System.Web.HttpContext.Current.Request.Url)
            compiler.AddPages(DirectCast(pages.ToArray(GetType(String)), String()))

            Dim compileThread As Threading.Thread = AspxPageAsynchronousCompiler.createThread(compiler)

            compileThread.Start()
            Return result
        End Function

#Region " Get All App Pages"

        Friend Shared Function GetAllAppPages(ByVal appId As String) As ArrayList
            Dim pageList As New ArrayList
            Dim applicationPath As String
            Dim applicationDir As IO.DirectoryInfo
            Dim homeURL As String
            ' appId is a String compared with a number, so VB converts it; "0" picks the
            ' designer's Pages folder, any other number picks the application folder, and
            ' non-numeric text throws.
            If appId = 0 Then
                homeURL = CommonUtils.GetDesignerWebPath("", "") + "/Pages"
                applicationPath = SharedUtils.GetDesignerPath("", "") + "\Pages"
            Else
                homeURL = CommonUtils.GetApplicationPathURL("", "")
                applicationPath = SharedUtils.GetApplicationPath("", "", "")
            End If
            applicationDir = New IO.DirectoryInfo(applicationPath)
            FindAppPages(homeURL, applicationDir, pageList, 0)
            Return pageList
        End Function

        ''' <summary>
        ''' Recurses depth-first and adds each folder name to the URL, so Pages\Admin\Edit.aspx
        ''' becomes homeURL/Admin/Edit.aspx; the extension test is case-sensitive, so a file ending
        ''' in ".ASPX" is not listed.
        ''' </summary>
        Private Shared Sub FindAppPages(ByVal homeURL As String, ByVal dirInfo As IO.DirectoryInfo, ByRef pages As ArrayList, ByVal level As Integer)
            Dim fsInfo As IO.FileSystemInfo
            For Each fsInfo In dirInfo.GetFileSystemInfos
                If TypeOf fsInfo Is IO.DirectoryInfo Then
                    FindAppPages(homeURL & "/" & fsInfo.Name, fsInfo, pages, level + 1)
                Else
                    Dim fInfo As New IO.FileInfo(fsInfo.FullName)
                    If fInfo.Extension = ".aspx" Then
                        If level = 0 Then
                            pages.Add(homeURL & "/" & fsInfo.Name)
                        Else
                            pages.Add(homeURL & "/" & fsInfo.Name)
                        End If
                    End If
                End If
            Next
        End Sub

#End Region

    End Class
End Namespace
