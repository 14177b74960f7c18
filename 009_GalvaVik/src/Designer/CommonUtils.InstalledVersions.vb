Imports Microsoft.Win32
Imports System.IO

Namespace Designer
Partial Friend Class CommonUtils

#Region "Constants"
#End Region


#Region "Check Prerequisites"

    ''' <summary>
    ''' OpenSubKey returns Nothing for a missing key, so this helper lets each exit path release a
    ''' key without repeating the null test.
    ''' </summary>
    Private Shared Sub CloseRegKeyIfOpen(ByVal key As RegistryKey)
        If key IsNot Nothing Then
            key.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds display strings for installed framework versions. Any exception raised during the
    ''' scan is caught and discarded, so the entries gathered up to that point are still sorted and
    ''' returned, and a missing NDP key yields an empty list.
    ''' </summary>
    Private Shared Function GetFrameworkVersionFromRegistry() As List(Of String)
        Dim result As New List(Of String)

        ' Closed in the Finally block whether or not the scan succeeds.
        Dim ndpReg As RegistryKey = Registry.LocalMachine.OpenSubKey(FRAMEWORKNDPREGPATH)
        Try
            Dim NDPversionKeys As String() = ndpReg.GetSubKeyNames()
            For Each versionKeyName As String In NDPversionKeys
                ' Only version folders whose names begin with a lowercase "v" are scanned; other
                ' subkeys of NDP are ignored.
                If versionKeyName.StartsWith("v") Then
                    Dim versionKey As RegistryKey = ndpReg.OpenSubKey(versionKeyName)
                    ' DirectCast requires a string value here; a Version stored as another
                    ' registry type raises an exception that ends the whole scan through the outer
                    ' Catch.
                    Dim version As String = DirectCast(versionKey.GetValue("Version", ""), String)
                    Dim Sp As String = versionKey.GetValue("SP", "").ToString()
                    Dim install As String = versionKey.GetValue("Install", "").ToString()
                    ' A version key that has its own Version value is listed directly; otherwise
                    ' its subkeys are scanned for versions instead.
                    If (Not String.IsNullOrEmpty(version)) Then
                        ' With no Install value the version is listed plainly. With Install
                        ' present, the version is listed only when Install is "1" and SP is
                        ' non-empty, so for example Version 3.5.1, SP 1, Install 1 gives "3.5.1
                        ' with  SP1", while Install 1 with no SP lists nothing.
                        If (install = "") Then
                            result.Add(version)
                        Else
                            If (Not Sp = "") Then
                                If (install = "1") Then
                                    result.Add(version & "  with  SP" & Sp)
                                End If
                            End If
                        End If
                    Else
                        ' Sp still holds the parent key's SP value at this point, and a subkey is
                        ' listed only when it has a Version, which also re-reads Sp, so the
                        ' parent's value is not carried into an entry.
                        Dim subVersionKeyNames As String() = versionKey.GetSubKeyNames()
                        For Each subkey As String In subVersionKeyNames
                            Dim subVersionKey As RegistryKey = versionKey.OpenSubKey(subkey)
                            version = DirectCast(subVersionKey.GetValue("Version", ""), String)
                            ' 4.5 entries are skipped here because they are listed from the
                            ' Release value read further down.
                            If (version.StartsWith("4.5")) Then
                                subVersionKey.Close()
                                Continue For
                            End If
                            If (Not version = "") Then
                                ' Sp is re-read only when this subkey has a Version. A subkey
                                ' without a Version is not listed.
                                Sp = subVersionKey.GetValue("SP", "").ToString()
                            End If
                            install = subVersionKey.GetValue("Install", "").ToString()
                            subVersionKey.Close()
                            ' A subkey is listed only when both Install and Version are present
                            ' and Install is "1". For example subkey "Client" with Version 4.0.1,
                            ' Install 1 and no SP gives "4.0.1  Client"; with SP 2 it gives "4.0.1
                            ' Client  with  SP2".
                            If (Not install = "" AndAlso Not version = "") Then
                                If Not Sp = "" Then
                                    If (install = "1") Then
                                        result.Add(version & "  " & subkey & "  with  SP" & Sp)
                                    End If
                                Else
                                    If (install = "1") Then
                                        result.Add(version & "  " & subkey)
                                    End If
                                End If
                            End If
                        Next
                    End If
                    versionKey.Close()
                End If
            Next

            ' The full-profile key is opened separately from the NDP walk and closed straight
            ' after its Release value is read.
            Dim fullKey As RegistryKey = Registry.LocalMachine.OpenSubKey(FRAMEWORK4FULLREGPATH)
            If Not IsNothing(fullKey) Then
                ' CInt of a missing value (Nothing) is 0, which falls below the threshold, so
                ' nothing is added in that case.
                Dim release As Integer = CInt(fullKey.GetValue("Release"))
                fullKey.Close()
                ' Releases of 378000 or less are not listed. Above it, the named cases get a 4.5.1
                ' or 4.5.2 prefix, and any other release falls to plain "4.5."; for example 379893
                ' gives "4.5.2.379893" and 378500 gives "4.5.378500".
                If release > 378000 Then
                    Select Case release
                        Case 378575
                            result.Add("4.5.1." & release.ToString & " Preview")
                        Case 378681
                            result.Add("4.5.1." & release.ToString & " RC")
                        Case 378675, 378758
                            result.Add("4.5.1." & release.ToString)
                        Case 379893
                            result.Add("4.5.2." & release.ToString)
                        Case Else
                            result.Add("4.5." & release.ToString)
                    End Select
                End If
            End If
        Catch ex As Exception
        Finally
            CloseRegKeyIfOpen(ndpReg)
        End Try
        ' Sorted with the default string comparer, so entries order by text rather than by numeric
        ' version.
        result.Sort()
        Return result
    End Function

    ''' <summary>
    ''' Version 1.0 is judged present when GetFrameworkDirectory returns a non-blank path; Nothing,
    ''' an empty string or whitespace all mean not installed.
    ''' </summary>
    Friend Shared Function IsFramework10Installed() As Boolean
        Dim frameworkDir As String = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v1_0, False)
        If (Not frameworkDir Is Nothing) AndAlso (Not frameworkDir.Trim() = "") Then
            Return True
        End If
        Return False
    End Function

    Friend Shared Function IsFramework11Installed() As Boolean
        Dim registryKeyPath As String = "Software\Microsoft\NET Framework Setup\NDP\v1.1.4322"
        Dim keyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(registryKeyPath)
        ' In VB, concatenating Nothing acts as an empty string, so building ndpmscorlib before the
        ' null test cannot throw; it yields "\mscorlib.dll", which the test below rejects anyway.
        Dim frameworkDir As String = CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v1_1, False)
        Dim ndpmscorlib As String = frameworkDir & "\mscorlib.dll"
        'If Framework 1.0 is installed then the path exists but the dll is not there.  
        'The licensing framework checks the path exists so we have to check the dll does.
        If (Not frameworkDir Is Nothing) AndAlso (Not frameworkDir.Trim() = "") AndAlso (Not keyExists Is Nothing) AndAlso (File.Exists(ndpmscorlib)) Then
            Return True
        End If
        Return False
    End Function

    Friend Shared Function IsFramework20Installed() As Boolean
        Return FrameworksInstalled.Contains("2.0", New MatchStart)
    End Function

    Friend Shared Function IsFramework35Installed() As Boolean
        Return FrameworksInstalled.Contains("3.5", New MatchStart)
    End Function

    Friend Shared Function IsFramework40Installed() As Boolean
        Return FrameworksInstalled.Contains("4.0", New MatchStart)
    End Function

    Friend Shared Function IsFramework40ClientInstalled() As Boolean
        ' The first test only establishes that some 4.0 entry exists; the loop then requires one
        ' entry that both starts with "4.0" and contains "Client", such as "4.0.1  Client".
        If FrameworksInstalled.Contains("4.0", New MatchStart) Then
            For Each item As String In FrameworksInstalled
                If item.StartsWith("4.0") AndAlso item.Contains("Client") Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Friend Shared Function IsFramework45Installed() As Boolean
        Return FrameworksInstalled.Contains("4.5", New MatchStart)
    End Function

    Friend Shared Function IsFramework45ClientInstalled() As Boolean
        ' Same two-step test as the 4.0 client check, applied to entries starting with "4.5".
        If FrameworksInstalled.Contains("4.5", New MatchStart) Then
            For Each item As String In FrameworksInstalled
                If item.StartsWith("4.5") AndAlso item.Contains("Client") Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Dispatches on the enum to the matching check. Enum values other than the six handled here
    ''' throw, and the client-profile checks are not reachable through this method.
    ''' </summary>
    Friend Shared Function IsFrameworkInstalled(ByVal version As DesignerSettings.WhichFrameworkVersion) As Boolean
        Select Case version
            Case DesignerSettings.WhichFrameworkVersion.v1_0
                Return CommonUtils.IsFramework10Installed()
            Case DesignerSettings.WhichFrameworkVersion.v1_1
                Return CommonUtils.IsFramework11Installed()
            Case DesignerSettings.WhichFrameworkVersion.v2_0
                Return CommonUtils.IsFramework20Installed()
            Case DesignerSettings.WhichFrameworkVersion.v3_5
                Return CommonUtils.IsFramework35Installed()
            Case DesignerSettings.WhichFrameworkVersion.v4_0
                Return CommonUtils.IsFramework40Installed()
            Case DesignerSettings.WhichFrameworkVersion.v4_5
                Return CommonUtils.IsFramework45Installed()
            Case Else
                Throw New Exception(version.ToString() & " is an unknown .NET Framework")
        End Select
    End Function

    Friend Shared Function IsFramework35SP1Installed() As Boolean
        Dim KeyPath As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v3.5"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath)
        ' The SP value is read from the v3.5 key itself; a missing key or missing SP value means
        ' False, and CInt throws on an SP value that is not numeric.
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetValue("SP"))) Then
            Dim SP As Integer = CInt(KeyExists.GetValue("SP"))
            If SP > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the SP number of the v2.0.50727 key, or 0 when the key or its SP value is absent, so
    ''' a missing SP reads the same as SP 0.
    ''' </summary>
    Friend Shared Function SPOfFramework20Installed() As Integer
        Dim KeyPath As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v2.0.50727"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath)
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetValue("SP"))) Then
            Dim SP As Integer = CInt(KeyExists.GetValue("SP"))
            Return SP
        End If
        Return 0
    End Function

    Friend Shared Function IsVS2005SP1Installed() As Boolean
        Dim KeyPath As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\8.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath)
        ' The key is opened before the product check, so it is closed on this early return as
        ' well.
        If (Not SharedUtils.IsVS2005Installed()) Then
            CloseRegKeyIfOpen(KeyExists)
            Return False
        End If
        ' Here the SP value is read from the root 8.0 Servicing key, not from an edition subkey;
        ' any SP above 0 counts as installed.
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetValue("SP"))) Then
            Dim SP As Integer = CInt(KeyExists.GetValue("SP"))
            CloseRegKeyIfOpen(KeyExists)
            If SP > 0 Then
                Return True
            End If
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return False
    End Function

    ''' <summary>
    ''' Returns the names of edition subkeys under the 8.0 Servicing key that have at least one
    ''' child with Install above 0. An edition is added once per qualifying child, so an edition
    ''' with two such children, for example, appears twice.
    ''' </summary>
    Friend Shared Function VS2005InstalledVersion() As String()
        Dim KeyPath As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\8.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath)
        Dim vsInstall As New List(Of String)
        If (Not SharedUtils.IsVS2005Installed()) Then
            CloseRegKeyIfOpen(KeyExists)
            Return vsInstall.ToArray()
        End If
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetSubKeyNames)) Then
            For Each keyName As String In KeyExists.GetSubKeyNames
                ' Subkeys are reopened from LocalMachine by full path rather than relative to the
                ' parent key, so the concatenated path must match the enumerated names exactly.
                Dim subkey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath & "\" & keyName)
                If (Not IsNothing(subkey) AndAlso Not IsNothing(subkey.GetSubKeyNames)) Then
                    For Each keyName2 As String In subkey.GetSubKeyNames
                        Dim Exists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath & "\" & keyName & "\" & keyName2)
                        If (Not IsNothing(Exists) AndAlso Not IsNothing(Exists.GetValue("Install"))) Then
                            Dim install As Integer = CInt(Exists.GetValue("Install"))
                            If install > 0 Then
                                vsInstall.Add(keyName)
                            End If
                        End If
                        CloseRegKeyIfOpen(Exists)
                    Next
                End If
                CloseRegKeyIfOpen(subkey)
            Next
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return vsInstall.ToArray()
    End Function

    ''' <summary>
    ''' Returns the SP value of the first child of the given edition key that has one, in the order
    ''' GetSubKeyNames gives. It returns -1 when the product check fails, the edition key is missing
    ''' or no child carries an SP value.
    ''' </summary>
    Friend Shared Function GetSPOfVS2005(ByVal edition As String) As Integer
        Dim KeyPath As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\8.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath)
        Dim vsInstall As New List(Of String)
        If (Not SharedUtils.IsVS2005Installed()) Then
            CloseRegKeyIfOpen(KeyExists)
            Return -1
        End If
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetSubKeyNames)) Then
            ' The edition string is appended to the path unchecked, so it must be a subkey name
            ' such as one returned by VS2005InstalledVersion.
            Dim subkey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath & "\" & edition)
            If (Not IsNothing(subkey) AndAlso Not IsNothing(subkey.GetSubKeyNames)) Then
                For Each keyName As String In subkey.GetSubKeyNames
                    Dim Exists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath & "\" & edition & "\" & keyName)
                    If (Not IsNothing(Exists) AndAlso Not IsNothing(Exists.GetValue("SP"))) Then
                        Dim sp As Integer = CInt(Exists.GetValue("SP"))
                        ' All three open keys are closed before the early return, since this path
                        ' skips the closing calls below.
                        CloseRegKeyIfOpen(Exists)
                        CloseRegKeyIfOpen(subkey)
                        CloseRegKeyIfOpen(KeyExists)
                        Return sp
                    End If
                    CloseRegKeyIfOpen(Exists)
                Next
                CloseRegKeyIfOpen(subkey)
                CloseRegKeyIfOpen(KeyExists)
                Return -1
            End If
            CloseRegKeyIfOpen(subkey)
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return -1
    End Function

    ''' <summary>
    ''' Same pattern as the 2005 check, reading SP from the root 9.0 Servicing key after SharedUtils
    ''' confirms the product.
    ''' </summary>
    Friend Shared Function IsVS2008SP1Installed() As Boolean
        Dim KeyPath As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\9.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath)
        If (Not SharedUtils.IsVS2008Installed()) Then
            CloseRegKeyIfOpen(KeyExists)
            Return False
        End If
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetValue("SP"))) Then
            Dim SP As Integer = CInt(KeyExists.GetValue("SP"))
            CloseRegKeyIfOpen(KeyExists)
            If SP > 0 Then
                Return True
            End If
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return False
    End Function

    ''' <summary>
    ''' Only a cached "True" short-circuits; a cached "False" is not checked here, so a failed probe
    ''' is retried on the next call.
    ''' </summary>
    Friend Shared Function IsSqlCe35Installed() As Boolean
        If _IsSqlCe35Installed = True.ToString Then
            Return True
        End If

        'we open a small .sdf to test if SqlCe 3.5 is installed or not.
        Dim DataSource As String
        Dim connectingString As String

        ' The test database must exist at this path: setting IsReadOnly on a missing file throws,
        ' and that happens outside the Try, so the exception reaches the caller.
        Dim fname As String = SharedUtils.GetCombinedPath("Connectivity Verification", "", "ConnectionTesting35.sdf")
        Dim fl As New FileInfo(fname)
        ' The read-only flag is cleared before the open, as a read-only test file would otherwise
        ' make the probe fail.
        fl.IsReadOnly = False
        DataSource = fname
        connectingString = "Data Source=" & DataSource

        Dim connection As IDbConnection = Nothing
        Try
            ' Any failure to create or open the connection, for example because the 3.5 runtime is
            ' absent, is treated as not installed.
            connection = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetConnection(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe35, connectingString)
            connection.Open()
            connection.Close()
        Catch ex As Exception
            If connection IsNot Nothing Then
                connection.Dispose()
            End If
            _IsSqlCe35Installed = False.ToString
            Return False
        End Try

        _IsSqlCe35Installed = True.ToString
        Return True
    End Function

    ''' <summary>
    ''' Mirrors the 3.5 probe with the 4.0 provider version and its own test file and cached flag.
    ''' </summary>
    Friend Shared Function IsSqlCe40Installed() As Boolean
        If _IsSqlCe40Installed = True.ToString Then
            Return True
        End If

        'we open a small .sdf to test if SqlCe 4.0 is installed or not.
        Dim DataSource As String
        Dim connectingString As String

        Dim fname As String = SharedUtils.GetCombinedPath("Connectivity Verification", "", "ConnectionTesting40.sdf")
        Dim fl As New FileInfo(fname)
        fl.IsReadOnly = False
        DataSource = fname
        connectingString = "Data Source=" & DataSource

        Try
            Dim connection As IDbConnection
            connection = GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.GetConnection(GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe40, connectingString)
            connection.Open()
            connection.Close()
        Catch ex As Exception
            _IsSqlCe40Installed = False.ToString
            Return False
        End Try

        _IsSqlCe40Installed = True.ToString
        Return True
    End Function

    Friend Shared Function GetSQLCeVersion(ByVal filename As String) As GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion

        'To distinguish between sqlce 35 and sqlce 40 database, we will use both the 
        'Database File Format Version Number and Database File Version Number.
        'Database File Format Version Number:
        'Holds the version of the database file format. Resides at position 0x04
        'Database File Version Number: Resides at position 0x10
        'Following are the values for different versions
        'Database File Format Version Number 	Database File Version Number 	MS SQL CE Version
        '3.5 	3505053 	3.5+SP1
        '4.0 	4000000	  4.0

        Dim fs As FileStream = Nothing
        ' Maps the Int32 read from the file header to a provider version; the two keys correspond
        ' to the table in the comment above.
        Dim dicVersionMap As New Dictionary(Of Integer, GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion)
        dicVersionMap.Add(3505053, GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe35)
        dicVersionMap.Add(4000000, GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.SqlServerCe40)

        Dim DBVersion As Integer = 0
        Try
            ' The file is opened for reading only and shared with other readers and writers. A
            ' file too short to hold four bytes at offset 16 raises an error that is
            ' passed on to the caller.
            fs = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' Offset 16 is the Database File Version Number position described above; the Format
            ' Version at offset 4 is not read.
            fs.Seek(16, SeekOrigin.Begin)
            Dim br As New BinaryReader(fs)
            ' BinaryReader reads little-endian, so the four bytes at offsets 16 to 19 form the
            ' integer compared against the map.
            DBVersion = br.ReadInt32()

        Catch ex As Exception
            Throw ex
        Finally
            If Not fs Is Nothing Then
                fs.Close()
            End If
        End Try
        ' Any value not in the map, including a file of another format, yields Default rather than
        ' an exception; for example 4000000 maps to SqlServerCe40 and 0 maps to Default.
        If Not dicVersionMap.ContainsKey(DBVersion) Then
            Return GalvaVik.CSharpUtilities.SqlServerCe.SqlServerCeProvider.SqlServerCeVersion.Default
        End If
        Return dicVersionMap.Item(DBVersion)

    End Function

    ''' <summary>
    ''' Same walk as VS2005InstalledVersion over the 9.0 Servicing key, so an edition can likewise
    ''' be listed more than once.
    ''' </summary>
    Friend Shared Function VS2008InstalledVersion() As String()
        Dim KeyVar As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\9.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar)
        Dim vsInstall As New List(Of String)
        If (Not SharedUtils.IsVS2008Installed()) Then
            CloseRegKeyIfOpen(KeyExists)
            Return vsInstall.ToArray()
        End If
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetSubKeyNames)) Then
            For Each keyName As String In KeyExists.GetSubKeyNames
                Dim subkey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar & "\" & keyName)
                If (Not IsNothing(subkey) AndAlso Not IsNothing(subkey.GetSubKeyNames)) Then
                    For Each keyName2 As String In subkey.GetSubKeyNames
                        Dim Exists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar & "\" & keyName & "\" & keyName2)
                        If (Not IsNothing(Exists) AndAlso Not IsNothing(Exists.GetValue("Install"))) Then
                            Dim install As Integer = CInt(Exists.GetValue("Install"))
                            If install > 0 Then
                                vsInstall.Add(keyName)
                            End If
                        End If
                        CloseRegKeyIfOpen(Exists)
                    Next
                End If
                CloseRegKeyIfOpen(subkey)
            Next
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return vsInstall.ToArray()
    End Function

    ''' <summary>
    ''' Same lookup as GetSPOfVS2005 over the 9.0 key, returning -1 when no SP value is found.
    ''' </summary>
    Friend Shared Function GetSPOfVS2008(ByVal edition As String) As Integer
        Dim KeyPath As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\9.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath)
        Dim vsInstall As New List(Of String)
        If (Not SharedUtils.IsVS2008Installed()) Then
            CloseRegKeyIfOpen(KeyExists)
            Return -1
        End If
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetSubKeyNames)) Then
            Dim subkey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath & "\" & edition)
            If (Not IsNothing(subkey) AndAlso Not IsNothing(subkey.GetSubKeyNames)) Then
                For Each keyName As String In subkey.GetSubKeyNames
                    Dim Exists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyPath & "\" & edition & "\" & keyName)
                    If (Not IsNothing(Exists) AndAlso Not IsNothing(Exists.GetValue("SP"))) Then
                        Dim sp As Integer = CInt(Exists.GetValue("SP"))
                        CloseRegKeyIfOpen(Exists)
                        CloseRegKeyIfOpen(subkey)
                        CloseRegKeyIfOpen(KeyExists)
                        Return sp
                    End If
                    CloseRegKeyIfOpen(Exists)
                Next
                CloseRegKeyIfOpen(subkey)
                CloseRegKeyIfOpen(KeyExists)
                Return -1
            End If
            CloseRegKeyIfOpen(subkey)
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return -1
    End Function

    ''' <summary>
    ''' Same walk over the 10.0 Servicing key, except that a subkey named BSLN in any letter case is
    ''' skipped.
    ''' </summary>
    Friend Shared Function VS2010InstalledVersion() As String()
        Dim KeyVar As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\10.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar)
        Dim os As Object = System.Environment.OSVersion
        Dim d As IDictionary = Environment.GetEnvironmentVariables
        Dim vsInstall As New List(Of String)
        If (Not SharedUtils.IsVS2010Installed(0)) Then
            CloseRegKeyIfOpen(KeyExists)
            Return vsInstall.ToArray()
        End If
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetSubKeyNames)) Then
            For Each keyName As String In KeyExists.GetSubKeyNames
                ' ToUpper makes the comparison case-insensitive, so "Bsln" and "bsln" are skipped
                ' too.
                If keyName.ToUpper() = "BSLN" Then
                    Continue For
                End If
                Dim subkey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar & "\" & keyName)
                If (Not IsNothing(subkey) AndAlso Not IsNothing(subkey.GetSubKeyNames)) Then
                    For Each keyName2 As String In subkey.GetSubKeyNames
                        Dim Exists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar & "\" & keyName & "\" & keyName2)
                        If (Not IsNothing(Exists) AndAlso Not IsNothing(Exists.GetValue("Install"))) Then
                            Dim install As Integer = CInt(Exists.GetValue("Install"))
                            If install > 0 Then
                                vsInstall.Add(keyName)
                            End If
                        End If
                        CloseRegKeyIfOpen(Exists)
                    Next
                End If
                CloseRegKeyIfOpen(subkey)
            Next
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return vsInstall.ToArray()
    End Function

    ''' <summary>
    ''' Same walk over the 11.0 Servicing key, with a longer list of subkey names excluded.
    ''' </summary>
    Friend Shared Function VS2012InstalledVersion() As String()
        Dim KeyVar As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\11.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar)
        Dim vsInstall As New List(Of String)
        If (Not SharedUtils.IsVS2012Installed()) Then
            CloseRegKeyIfOpen(KeyExists)
            Return vsInstall.ToArray()
        End If
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetSubKeyNames)) Then
            For Each keyName As String In KeyExists.GetSubKeyNames
                ' Names are uppercased so the Select Case match ignores letter case.
                Dim edition As String = keyName.ToUpper()
                'These entries can be safely ignored
                'By adding any of these Keys it was noticed that the query constantly returns True.
                Select Case edition
                    Case "BSLN"
                        Continue For
                    Case "BSLNNEU"
                        Continue For
                    Case "MINSHELLCORE"
                        Continue For
                    Case "MINSHELLINTEROP"
                        Continue For
                    Case "LIGHTSWITCH"
                        Continue For
                    Case "LIGHTSWITCHV3"
                        Continue For
                    Case "LIGHTSWITCHV3TOOLS"
                        Continue For
                End Select
                Dim subkey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar & "\" & keyName)
                If (Not IsNothing(subkey) AndAlso Not IsNothing(subkey.GetSubKeyNames)) Then
                    For Each keyName2 As String In subkey.GetSubKeyNames
                        Dim Exists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar & "\" & keyName & "\" & keyName2)
                        If (Not IsNothing(Exists) AndAlso Not IsNothing(Exists.GetValue("Install"))) Then
                            Dim install As Integer = CInt(Exists.GetValue("Install"))
                            If install > 0 Then
                                vsInstall.Add(keyName)
                            End If
                        End If
                        CloseRegKeyIfOpen(Exists)
                    Next
                End If
                CloseRegKeyIfOpen(subkey)
            Next
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return vsInstall.ToArray()
    End Function

    ''' <summary>
    ''' Same walk over the 12.0 Servicing key; its exclusion list differs from the 11.0 list only in
    ''' the two LightSwitch V4 entries.
    ''' </summary>
    Friend Shared Function VS2013InstalledVersion() As String()
        Dim KeyVar As String = "SOFTWARE\Microsoft\DevDiv\VS\Servicing\12.0"
        Dim KeyExists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar)
        Dim vsInstall As New List(Of String)
        If (Not SharedUtils.IsVS2013Installed()) Then
            CloseRegKeyIfOpen(KeyExists)
            Return vsInstall.ToArray()
        End If
        If (Not IsNothing(KeyExists) AndAlso Not IsNothing(KeyExists.GetSubKeyNames)) Then
            For Each keyName As String In KeyExists.GetSubKeyNames
                Dim edition As String = keyName.ToUpper()
                'These entries can be safely ignored
                'By adding any of these Keys it was noticed that the query constantly returns True.
                Select Case edition
                    Case "BSLN"
                        Continue For
                    Case "BSLNNEU"
                        Continue For
                    Case "MINSHELLCORE"
                        Continue For
                    Case "MINSHELLINTEROP"
                        Continue For
                    Case "LIGHTSWITCH"
                        Continue For
                    Case "LIGHTSWITCHV4"
                        Continue For
                    Case "LIGHTSWITCHV4TOOLS"
                        Continue For
                End Select
                ' Subkeys not on the exclusion list are scanned as in the other versions, adding
                ' the original-case name once per child with Install above 0.
                Dim subkey As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar & "\" & keyName)
                If (Not IsNothing(subkey) AndAlso Not IsNothing(subkey.GetSubKeyNames)) Then
                    For Each keyName2 As String In subkey.GetSubKeyNames
                        Dim Exists As RegistryKey = Registry.LocalMachine.OpenSubKey(KeyVar & "\" & keyName & "\" & keyName2)
                        If (Not IsNothing(Exists) AndAlso Not IsNothing(Exists.GetValue("Install"))) Then
                            Dim install As Integer = CInt(Exists.GetValue("Install"))
                            If install > 0 Then
                                vsInstall.Add(keyName)
                            End If
                        End If
                        CloseRegKeyIfOpen(Exists)
                    Next
                End If
                CloseRegKeyIfOpen(subkey)
            Next
        End If
        CloseRegKeyIfOpen(KeyExists)
        Return vsInstall.ToArray()
    End Function

#End Region

End Class

End Namespace
