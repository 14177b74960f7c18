Imports System.Net
Imports System.Net.NetworkInformation

Namespace Designer

    ''' <summary>Facts about the machine the designer runs on, as activation and tracing report them.</summary>
    Friend NotInheritable Class HostInfo

        Private Sub New()
        End Sub

        Friend Shared Function GetHostName() As String
            Return Dns.GetHostName()
        End Function

        ''' <summary>The first IPv4 address of the host; "" when it has none.</summary>
        Friend Shared Function GetIPAddress() As String
            Try
                For Each address As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                    If address.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                        Return address.ToString()
                    End If
                Next
            Catch ex As Exception
            End Try
            Return ""
        End Function

        ''' <summary>The physical address of the first network card that is up and no loopback; "" when there is none.</summary>
        Friend Shared Function GetMACAddress() As String
            Try
                For Each nic As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
                    If nic.OperationalStatus = OperationalStatus.Up AndAlso nic.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                        Dim mac As String = nic.GetPhysicalAddress().ToString()
                        If mac <> "" Then
                            Return mac
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
            Return ""
        End Function

        ''' <summary>The operating system's name, e.g. "Microsoft Windows XP Professional"; its version string where the name cannot be read.</summary>
        Friend Shared Function GetOSVersion() As String
            Dim caption As String = ReadOperatingSystem("Caption")
            If caption = "" Then
                Return Environment.OSVersion.VersionString
            End If
            Return caption
        End Function

        ''' <summary>The edition of the operating system (its name without the maker's).</summary>
        Friend Shared ReadOnly Property Edition() As String
            Get
                Return GetOSVersion().Replace("Microsoft ", "").Trim()
            End Get
        End Property

        ''' <summary>The processor width, "32-bit" or "64-bit".</summary>
        Friend Shared ReadOnly Property Processor() As String
            Get
                Dim width As String = ReadOperatingSystem("OSArchitecture")
                If width = "" Then
                    width = If(Environment.Is64BitOperatingSystem, "64-bit", "32-bit")
                End If
                Return width
            End Get
        End Property

        ''' <summary>The version of Microsoft Access registered on the host ("Access.Application.14" gives "14"); "" when none is.</summary>
        Friend Shared Function GetAccessVersion() As String
            Try
                Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Access.Application\CurVer")
                    If key Is Nothing Then
                        Return ""
                    End If
                    Dim curVer As String = CStr(key.GetValue(""))
                    If curVer Is Nothing Then
                        Return ""
                    End If
                    Return curVer.Substring(curVer.LastIndexOf("."c) + 1)
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Private Shared Function ReadOperatingSystem(ByVal propertyName As String) As String
            Try
                Using searcher As New System.Management.ManagementObjectSearcher("SELECT " & propertyName & " FROM Win32_OperatingSystem")
                    For Each os As System.Management.ManagementObject In searcher.Get()
                        Dim value As Object = os(propertyName)
                        If value IsNot Nothing Then
                            Return value.ToString().Trim()
                        End If
                    Next
                End Using
            Catch ex As Exception
            End Try
            Return ""
        End Function

    End Class

End Namespace
