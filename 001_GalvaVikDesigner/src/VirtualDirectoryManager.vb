Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Security.Principal

''' <summary>
''' Wraps the Win32 logon calls so a caller can run code as another Windows account. Call
''' impersonateValidUser first; if it returns True, later work runs under that account until
''' undoImpersonation restores the original identity through the stored context.
''' </summary>
Public Class Impersonation

    ''' <summary>
    ''' Returns nonzero on success and places a new logon token in phToken, which the caller must
    ''' close with CloseHandle.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function LogonUser(ByVal lpszUsername As String, _
                                     ByVal lpszDomain As String, _
                                     ByVal lpszPassword As String, _
                                     ByVal dwLogonType As Integer, _
                                     ByVal dwLogonProvider As Integer, _
                                     ByRef phToken As IntPtr) As Integer
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)> _
    Private Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Copies ExistingTokenHandle into a new token at the requested level and returns nonzero on
    ''' success; the copy is a separate handle that needs its own CloseHandle.
    ''' </summary>
    <DllImport("advapi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function DuplicateToken(ByVal ExistingTokenHandle As IntPtr, _
                                          ByVal ImpersonationLevel As Integer, ByRef DuplicateTokenHandle As IntPtr) As Integer

    End Function

    ''' <summary>
    ''' Set only by a successful impersonateValidUser and read by undoImpersonation, so it links the
    ''' two calls on the same instance.
    ''' </summary>
    Private impersonationContext As WindowsImpersonationContext
    ' If you incorporate this code into a DLL, be sure to demand FullTrust.

    Private Const LOGON32_PROVIDER_DEFAULT As Integer = 0
    Private Const LOGON32_LOGON_INTERACTIVE As Integer = 2

    ''' <summary>
    ''' Logs on with the interactive logon type and the default provider, duplicates the token at
    ''' level 2, and impersonates the resulting identity. It returns False on a failed logon, a
    ''' failed duplication or a Nothing context, and in those cases no impersonation is left active.
    ''' </summary>
    Public Function impersonateValidUser(ByVal userName As String, _
            ByVal domain As String, ByVal password As String) As Boolean

        Dim tokenHandle As New IntPtr(0)
        Dim dupeTokenHandle As New IntPtr(0)


        ' On a failed logon no token was produced, so there is nothing to close and the method
        ' returns False at once.
        If LogonUser(userName, domain, password, LOGON32_LOGON_INTERACTIVE, _
                     LOGON32_PROVIDER_DEFAULT, tokenHandle) <> 0 Then

            ' The WindowsIdentity is built from the duplicated token, not from the logon token.
            ' Both handles are closed before this method returns.
            If DuplicateToken(tokenHandle, 2, dupeTokenHandle) <> 0 Then
                CloseHandle(tokenHandle)

                Dim newId As WindowsIdentity

                ' The identity has to be built while dupeTokenHandle is still open, which is why
                ' CloseHandle comes only after this line.
                newId = New WindowsIdentity(dupeTokenHandle)
                CloseHandle(dupeTokenHandle)

                ' The context is kept in the field so undoImpersonation can revert it later; until
                ' then the calling thread keeps running as the logged-on user.
                impersonationContext = newId.Impersonate()
                If impersonationContext Is Nothing Then
                    Return False
                End If

                Return True
            Else
                CloseHandle(tokenHandle)
                Return False
            End If
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Call this only after impersonateValidUser returned True on this instance; otherwise
    ''' impersonationContext is Nothing and Undo throws a NullReferenceException.
    ''' </summary>
    Public Sub undoImpersonation()

        impersonationContext.Undo()
    End Sub

End Class


Public Class VirtualDirectoryManager

    ''' <summary>
    ''' Only Delete writes here, appending one line per call, so messages from repeated calls build
    ''' up until the caller clears the field.
    ''' </summary>
    Public returnMessage As String = ""

    ''' <summary>
    ''' Lets the authentication settings in Create and Update leave a property untouched:
    ''' Unspecified matches no Case, so nothing is written. The numeric values do not follow Boolean
    ''' conversion (True is 0), so map Booleans through BoolToTrinary rather than with a cast.
    ''' </summary>
    Public Enum Trinary As Integer
        [True] = 0
        [False] = 1
        Unspecified = 2
    End Enum

    ''' <summary>
    ''' Maps True to Trinary.True and False to Trinary.False.
    ''' </summary>
    Public Shared Function BoolToTrinary(ByVal flg As Boolean) As Trinary
        If IsNothing(flg) Then
            Return VirtualDirectoryManager.Trinary.Unspecified
        End If

        If flg = True Then
            Return Trinary.True
        Else
            Return Trinary.False
        End If

    End Function

    ' "IIS://" + HOST  + "/W3SVC/1/Root/" + DIRECTORY
    Public Shared Function GetIISPath(ByVal sHost As String, ByVal sServer As String, _
                                ByVal sVirDirName As String) As String

        Dim sPath As String
        If IsNothing(sVirDirName) OrElse sVirDirName.Length = 0 Then
            sPath = ""
        Else
            sPath = "/" + sVirDirName.Trim()
        End If
        Return "IIS://" + sHost + "/W3SVC/" + sServer + "/Root" + sPath
    End Function

    ' "W3SVC/1/Root/" + DIRECTORY
    Public Shared Function GetVirtualDirectoryPath(ByVal sHost As String, ByVal sServer As String, _
                                ByVal sVirDirName As String) As String

        Dim sPath As String
        If IsNothing(sVirDirName) OrElse sVirDirName.Length = 0 Then
            sPath = ""
        Else
            sPath = "/" + sVirDirName.Trim()
        End If
        Return "W3SVC/" + sServer + "/Root" + sPath

    End Function

    ' get physical dir from directory name
    Public Shared Function GetPhysicalPath(ByVal sHost As String, ByVal sServer As String, _
                            ByVal sVirDirName As String, _
                            ByRef sPhysicalPath As String) As Boolean

        ' Any exception, including a missing Path value, ends in False, and sPhysicalPath keeps
        ' whatever the caller passed in.
        Try
            Dim sIISPath As String = GetIISPath(sHost, sServer, sVirDirName)
            If VirDirExists(sIISPath) Then
                Using de As New DirectoryEntry(sIISPath)
                If IsNothing(de) = False AndAlso IsNothing(de.Properties("Path")) = False Then
                    ' Only the first value of the metabase Path property is read.
                    sPhysicalPath = CStr(de.Properties("Path").Item(0))
                    Return True
                End If
                End Using
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns False for any exception except error number 70, which is counted as the entry
    ''' existing.
    ''' </summary>
    Public Shared Function VirDirExists(ByVal sIISPath As String) As Boolean

        Try
            Return DirectoryEntry.Exists(sIISPath)
        Catch ex As Exception
            If Err.Number = 70 Then
                Return True
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds sVirDirName under the site root, sets its physical path, read access, realm and
    ''' authentication flags, and then makes it an application or removes application status.
    ''' Returns True only when every step after the existence check completes; any exception outside
    ''' the inner settings block returns False.
    ''' </summary>
    Public Function Create( _
                  ByVal sHost As String, ByVal sServer As String, _
                  ByVal sPhysicalPath As String, ByVal sVirDirName As String, _
                  ByVal bIsApp As Boolean, ByVal realm As String, _
                  ByVal isAuthenticationAnonymous As Trinary, _
                  ByVal isAuthenticationBasic As Trinary, _
                  ByVal isIntegratedWindowsAuthentication As Trinary _
                  ) As Boolean

        Dim childVdir As DirectoryEntry
        Dim rootVdir As DirectoryEntry
        Dim childrenVdirs As DirectoryEntries

        Try
            ' An empty name gives the site root path, which becomes the parent of the new entry.
            Dim sIISPath As String = GetIISPath(sHost, sServer, "")

            ' if parent virtual directory does not exist then fail
            If Not VirDirExists(sIISPath) Then
                Return False
            End If

            ' get the parent IIS virtual directory
            rootVdir = New DirectoryEntry(sIISPath)

            ' add a new child node with the given name
            childrenVdirs = rootVdir.Children
            ' The child is created with the parent's schema class, so it gets the same kind of
            ' metabase node as the root.
            childVdir = childrenVdirs.Add(sVirDirName, rootVdir.SchemaClassName.ToString())

            ' The application pool is set only when the configured framework is v4_0; otherwise
            ' the new entry keeps whatever pool IIS assigns by default.
            If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                childVdir.Properties("AppPoolId").Value = "ASP.NET v4.0"
            End If

            ' This first commit saves the new node and AppPoolId before Path and the other
            ' properties are written; those are saved by the commit after the settings block.
            childVdir.CommitChanges()

            ' set the path as passed
            childVdir.Properties("Path").Item(0) = SharedUtils.GetLongFilename(sPhysicalPath)

            ' Enable read property
            childVdir.Properties("AccessRead").Item(0) = True

            ' An exception in the realm or authentication settings skips whatever assignments
            ' remain in this block, but Path and AccessRead are still committed and creation goes
            ' on.
            Try ' these fields may not be supported in all versions of IIS so you don't want an exception to stop creation
                ' of your virtual directory

                ''' it is important to set Realm property BEFORE you set authentication properties.
                ''' It appears that those properties are ORed together and implicitly sets Realm property.
                ''' so, it is important to first set Realm property explicitly before we set other properties

                If Not IsNothing(realm) Then
                    childVdir.Properties("Realm").Item(0) = realm
                End If

                ' turn on or off these properties
                Select Case isAuthenticationAnonymous
                    ' Each flag is written only for True or False; Unspecified leaves the value
                    ' the new entry already has.
                    Case VirtualDirectoryManager.Trinary.True
                        childVdir.Properties("AuthAnonymous").Item(0) = True
                    Case VirtualDirectoryManager.Trinary.False
                        childVdir.Properties("AuthAnonymous").Item(0) = False
                End Select
                Select Case isAuthenticationBasic
                    Case VirtualDirectoryManager.Trinary.True
                        childVdir.Properties("AuthBasic").Item(0) = True
                    Case VirtualDirectoryManager.Trinary.False
                        childVdir.Properties("AuthBasic").Item(0) = False
                End Select
                Select Case isIntegratedWindowsAuthentication
                    Case VirtualDirectoryManager.Trinary.True
                        childVdir.Properties("AuthNTLM").Item(0) = True
                    Case VirtualDirectoryManager.Trinary.False
                        childVdir.Properties("AuthNTLM").Item(0) = False
                End Select


            Catch ex As Exception

            End Try

            childVdir.CommitChanges()

            ' AppCreate with True creates the entry as an application, while AppDelete removes any
            ' application status, so bIsApp decides both ways; each call is committed right away.
            If (bIsApp) Then
                childVdir.Invoke("AppCreate", True)

                childVdir.CommitChanges()
            Else
                childVdir.Invoke("AppDelete", Nothing)
                childVdir.CommitChanges()
            End If

            ' Update parent
            rootVdir.CommitChanges()

            ' release resources
            childVdir.Close()
            rootVdir.Close()

            ' The Finally block closes the entries again after this explicit Close, and it also
            ' runs on the early return and on exceptions.
            Return True
        Catch ex As Exception
            ' Exception thrown when trying to create a virtual directory
        Finally
            If childVdir IsNot Nothing Then childVdir.Close()
            If rootVdir IsNot Nothing Then rootVdir.Close()
        End Try
        Return False
    End Function

    Public Function Update( _
                  ByVal sHost As String, ByVal sServer As String, ByVal sPhysicalPath As String, _
                  ByVal sVirDirName As String, ByVal bIsApp As Boolean, _
                  ByVal realm As String, _
                  ByVal isAuthenticationAnonymous As Trinary, _
                  ByVal isAuthenticationBasic As Trinary, _
                  ByVal isIntegratedWindowsAuthentication As Trinary _
                  ) As Boolean

        ' format "IIS://HOSTNAME/W3SVC/1/Root/DIR"
        Dim sIISPath As String = GetIISPath(sHost, sServer, sVirDirName)

        ' Builds the full IIS path from host, site and name and delegates to the path-based
        ' overload.
        Return Update(sIISPath, sPhysicalPath, bIsApp, realm, _
                      isAuthenticationAnonymous, _
                      isAuthenticationBasic, _
                      isIntegratedWindowsAuthentication)

    End Function

    ''' <summary>
    ''' Changes an existing virtual directory in place and returns False when it does not exist or
    ''' an exception escapes. The realm and authentication handling, including leaving Unspecified
    ''' flags untouched, is the same as in Create.
    ''' </summary>
    Public Function Update( _
                  ByVal sIISPath As String, ByVal sPhysicalPath As String, _
                  ByVal bIsApp As Boolean, _
                  ByVal realm As String, _
                  ByVal isAuthenticationAnonymous As Trinary, _
                  ByVal isAuthenticationBasic As Trinary, _
                  ByVal isIntegratedWindowsAuthentication As Trinary _
                  ) As Boolean

        Try
            ' if virtual directory does not exist then fail
            If VirDirExists(sIISPath) = False Then
                Return False
            End If

            ' get the directory accessor
            Using childVdir As New DirectoryEntry(sIISPath)

            ' set the path as passed
            childVdir.Properties("Path").Item(0) = SharedUtils.GetLongFilename(sPhysicalPath)

            ' Enable read property
            childVdir.Properties("AccessRead").Item(0) = True

            Try ' these fields may not be supported in all versions of IIS so you don't want an exception to stop modification
                ' of your virtual directory

                ''' it is important to set Realm property BEFORE you set authentication properties.
                ''' It appears that those properties are ORed together and implicitly sets Realm property.
                ''' so, it is important to first set Realm property explicitly before we set other properties

                If Not IsNothing(realm) Then
                    childVdir.Properties("Realm").Item(0) = realm
                End If

                ' turn on or off these properties
                Select Case isAuthenticationAnonymous
                    Case VirtualDirectoryManager.Trinary.True
                        childVdir.Properties("AuthAnonymous").Item(0) = True
                    Case VirtualDirectoryManager.Trinary.False
                        childVdir.Properties("AuthAnonymous").Item(0) = False
                End Select
                Select Case isAuthenticationBasic
                    Case VirtualDirectoryManager.Trinary.True
                        childVdir.Properties("AuthBasic").Item(0) = True
                    Case VirtualDirectoryManager.Trinary.False
                        childVdir.Properties("AuthBasic").Item(0) = False
                End Select
                Select Case isIntegratedWindowsAuthentication
                    Case VirtualDirectoryManager.Trinary.True
                        childVdir.Properties("AuthNTLM").Item(0) = True
                    Case VirtualDirectoryManager.Trinary.False
                        childVdir.Properties("AuthNTLM").Item(0) = False
                End Select
            Catch ex As Exception

            End Try
            ' One commit saves Path, AccessRead and whichever realm and authentication values were
            ' set before any exception in the inner block.
            childVdir.CommitChanges()
            childVdir.Close()
            End Using

            Return True
        Catch ex As Exception
            ' Exception thrown when trying to update a virtual directory
        End Try
        Return False
    End Function

    ''' <summary>
    ''' sIISPath must name the parent, such as the site root, because Delete is invoked on that
    ''' entry with the child's class and name. It returns True and logs success even when the parent
    ''' does not exist and nothing was deleted.
    ''' </summary>
    Public Function Delete(ByVal sIISPath As String, ByVal sVirDirName As String) As Boolean
        Try
            ' An upper bound of 1 gives two elements: the schema class name first, then the child
            ' name.
            Dim Params(1) As Object
            Params(0) = "IISWebVirtualDir"
            ' A Nothing sVirDirName throws here, which is caught below and reported as a failed
            ' delete.
            Params(1) = sVirDirName.ToString()

            If VirDirExists(sIISPath) Then
                Dim dir As New DirectoryEntry(sIISPath)
                dir.Invoke("Delete", Params)
            End If
            returnMessage = returnMessage + "Delete of Virtual Directory Succeeded" + vbCrLf
            Return True
        Catch ex As Exception
            ' Exception thrown when trying to delete a virtual directory
            returnMessage = returnMessage + "Delete of Virtual Directory Failed: " + ex.Message + vbCrLf
            Return False
        End Try
    End Function

    'Creates a Virtual Directory without impersonation
    Public Function CreateVirtualDirWithoutImpersonation(ByVal dir As String, ByVal vdirname As String, _
                            ByVal bIsApp As Boolean, _
                             ByVal realm As String, _
                             ByVal isAuthenticationAnonymous As Trinary, _
                             ByVal isAuthenticationBasic As Trinary, _
                             ByVal isIntegratedWindowsAuthentication As Trinary) As Boolean
        ' Passes empty credentials with bImpersonate False; because of OrElse,
        ' impersonateValidUser is never called.
        Try
            Return CreateVirtualDir(dir, vdirname, bIsApp, realm, _
                      isAuthenticationAnonymous, _
                      isAuthenticationBasic, _
                      isIntegratedWindowsAuthentication, "", "", "", _
                      False)
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Always targets host "localhost" and site "1". With bImpersonate True, a failed logon returns
    ''' False without trying any creation. Otherwise it removes any existing entry of the same name
    ''' and then creates it.
    ''' </summary>
    Public Function CreateVirtualDir(ByVal dir As String, ByVal vdirname As String, _
                                        ByVal bIsApp As Boolean, _
                                         ByVal realm As String, _
                                         ByVal isAuthenticationAnonymous As Trinary, _
                                         ByVal isAuthenticationBasic As Trinary, _
                                         ByVal isIntegratedWindowsAuthentication As Trinary, _
                                         ByVal username As String, _
                                         ByVal domainname As String, _
                                         ByVal password As String, _
                        Optional ByVal bImpersonate As Boolean = True) As Boolean

        Dim bCreatedVD As Boolean = False
        Try
            Dim i As New Impersonation

            If bImpersonate = False OrElse _
               i.impersonateValidUser(username, _
                                      domainname, _
                                      password) = True Then

                'create the virtual directory
                Dim sIISPath As String = GetIISPath("localhost", _
                                                    "1", _
                                                    "")
                ' Deleting first makes the later Add start from a fresh entry; the result is
                ' ignored, so a failed delete does not stop creation.
                Delete(sIISPath, vdirname)

                ' Create runs while still impersonating, so the metabase changes are made as the
                ' logged-on account.
                bCreatedVD = Create("localhost", "1", dir, vdirname, _
                                      bIsApp, _
                                      realm, _
                                      isAuthenticationAnonymous, _
                                      isAuthenticationBasic, _
                                      isIntegratedWindowsAuthentication _
                                      )
                ' Impersonation ends before the fallback below, so IIS7ApplicationManager runs as
                ' the original identity.
                If bImpersonate Then
                    i.undoImpersonation()
                End If

                If bCreatedVD = False Then

                    'the creation failed through asp.net
                    'now try to create it through IIS 7
                    Try
                        ' The fallback receives only the name and physical path, so bIsApp, the
                        ' realm and the authentication flags are not passed to it.
                        bCreatedVD = IIS7ApplicationManager.CreateVirtualDir(vdirname, dir, False)
                    Catch ex As Exception
                        bCreatedVD = False
                    End Try
                End If

            End If

        Catch ex As Exception
            ' Exception thrown when trying to create a virtual directory
            bCreatedVD = False
        End Try

        ' False covers a failed logon, a failed Create with a failed fallback, and any exception
        ' in between.
        Return bCreatedVD
    End Function


End Class
