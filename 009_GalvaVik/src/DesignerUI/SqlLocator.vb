Namespace DesignerUI
    ''' <summary>
    ''' Finds the SQL Server instances a connection can name: the servers that answer on the
    ''' network and the instances installed on this machine, each once, sorted.
    ''' </summary>
    Friend Class SqlLocator

        Friend Shared Function GetServersAndLocalInstances() As String()
            Dim names As New List(Of String)
            Try
                Dim sources As DataTable = System.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources()
                For Each row As DataRow In sources.Rows
                    Dim server As String = CStr(row("ServerName"))
                    Dim instance As String = If(IsDBNull(row("InstanceName")), "", CStr(row("InstanceName")))
                    AddName(names, If(instance = "", server, server & "\" & instance))
                Next
            Catch ex As Exception
                ' No network discovery here: the local instances still count.
            End Try
            Try
                Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server")
                    Dim installed As String() = Nothing
                    If key IsNot Nothing Then installed = TryCast(key.GetValue("InstalledInstances"), String())
                    If installed IsNot Nothing Then
                        For Each instance As String In installed
                            AddName(names, If(instance.Equals("MSSQLSERVER", StringComparison.OrdinalIgnoreCase), Environment.MachineName, Environment.MachineName & "\" & instance))
                        Next
                    End If
                End Using
            Catch ex As Exception
                ' A registry that cannot be read lists no local instances.
            End Try
            names.Sort(StringComparer.OrdinalIgnoreCase)
            Return names.ToArray()
        End Function

        Private Shared Sub AddName(ByVal names As List(Of String), ByVal name As String)
            For Each n As String In names
                If n.Equals(name, StringComparison.OrdinalIgnoreCase) Then Return
            Next
            names.Add(name)
        End Sub
    End Class
End Namespace
