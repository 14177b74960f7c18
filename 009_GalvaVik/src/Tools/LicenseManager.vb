Option Strict On
Imports System
Imports System.Globalization
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports DeployLX.Licensing.v5
Imports GalvaVik.DesignerUI
Imports GalvaVik.Designer
Imports GalvaVik.Designer.LicenseFeatures
Imports GalvaVik.Designer.DesignerSettings
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.Designer.CommonUtils
Imports Microsoft.Licensing

Namespace Tools
    Friend Class LicenseManager
        Private Shared myLocation As String = "LicenseManager"
        Private Shared ReadOnly _keyPartA As String = "PLACEHOLDER_KEY_PART_A"
        ''' <summary>
        ''' Captured when the class's shared fields are initialized, before the first use of
        ''' LicenseManager; GetElapsedTime measures from here.
        ''' </summary>
        Private Shared _myStartTime As DateTime = Now()
        ''' <summary>
        ''' Shared generator behind GetNewSaltCode, separate from MyRandom, which SessionTimestamp
        ''' reseeds.
        ''' </summary>
        Private Shared RandomClass As New Random
        Private Shared ReadOnly _keyPartB As String = "PLACEHOLDER_KEY_PART_B"
        Private Shared ReadOnly _keyPartC As String = "PLACEHOLDER_KEY_PART_C"
        ''' <summary>
        ''' Registry subkeys under HKEY_LOCAL_MACHINE. The primary and third paths each get a
        ''' version folder from GetVersionPath and hold the two copies of the client key; the second
        ''' path appears only as text inside GetCryptoKey3.
        ''' </summary>
        Private Shared ReadOnly PrimaryRegistryPath As String = "Software\Codegen\Build"
        Private Shared ReadOnly SecondRegistryPath As String = "Software\Nexus\CID"
        Private Shared ReadOnly ThirdRegistryPath As String = "Software\Retrieve\Next"
        ''' <summary>
        ''' Holds the value named by ClientCounter, which UpdateSequenceCounter reads and
        ''' increments.
        ''' </summary>
        Private Shared ReadOnly SequenceRegistryPath As String = "Software\LANRODEX\Keys"
        ''' <summary>
        ''' Parent of one subkey per major.minor version; each value name is an install folder and
        ''' its data is either 'v' plus the full version or 'sub' for a subscriber install.
        ''' </summary>
        Private Shared ReadOnly InstallRegistryPath As String = "Software\Galvavik\Install"
        Private Shared ReadOnly ClientCounter As String = "AM"
        Private Shared ReadOnly ClientKeyName As String = "ClientKey"
        ''' <summary>
        ''' Value name used for both copies of the client key, under the primary path and under the
        ''' third path.
        ''' </summary>
        Private Shared ReadOnly ClientKeyName5 As String = "Folder"
        Private Shared ReadOnly MachineKeyName As String = "MachineName"
        Private Shared ReadOnly SystemKeyName As String = "SystemKey"
        Private Shared ReadOnly NexusKeyName As String = "Nexus"
        ''' <summary>
        ''' Image file names used by GetEpilogue; EpilogFile is also part of the text returned by
        ''' GetCryptoKey3.
        ''' </summary>
        Private Shared ReadOnly EpilogFile As String = "Batwing.gif"
        Private Shared ReadOnly EpilogMobileFile As String = "MobileBatwing.png"
        Friend Shared ReadOnly BasePageCount As Integer = 9
        Friend Shared ReadOnly LicensePackCount As Integer = 4
        ''' <summary>
        ''' Length of a formatted serial number including the dash GetSerialNumber inserts;
        ''' MilestoneCheck_checkClientKey tests the same value 29.
        ''' </summary>
        Friend Shared ReadOnly KeyLength As Integer = 29


        Private Shared _cryptoKey As String
        Private Shared _cryptoKey2 As String
        Private Shared MyRandom As Random

        ''' <summary>
        ''' Values captured by the last GetMachineKey call in this process; ValidateActivationCode
        ''' compares a decrypted activation code against them, which ties a code to the session that
        ''' requested it.
        ''' </summary>
        Private Shared _currentMachineName As String
        Private Shared _currentXheoMachine As String
        Private Shared _currentTimestamp As String
        Private Shared _currentRandom As String
        Private Shared _currentConstant As String
        Private Shared _currentSerial As String

        ''' <summary>
        ''' Backing fields of SessionTimestamp and SessionRandom; the property regenerates both
        ''' together.
        ''' </summary>
        Private Shared _sessionTimestamp As DateTime
        Private Shared _sessionRandom As Integer

        ''' <summary>
        ''' Client key written to the primary location by a first save but not yet mirrored to the
        ''' third location. While non-empty, GetClientKeySaved decodes this value instead of reading
        ''' the mirror, and the next non-first SaveClientKey writes it to the mirror and clears it.
        ''' </summary>
        Friend Shared _secondKeyRequired As String = ""
        ''' <summary>
        ''' Filled by DecodeClientKey from the seven parts of a decrypted client key;
        ''' _savedClientKeyMaster keeps the whole clear text.
        ''' </summary>
        Private Shared _savedClientKeyMaster As String = ""
        Private Shared _savedClientKey As String = ""
        Private Shared _savedMachineName As String = ""
        Private Shared _savedDomain As String = ""
        Private Shared _savedSerNum As String = ""
        Private Shared _savedNexusKey As String = ""
        Private Shared _savedUserName As String = ""
        Private Shared _savedInstallFolder As String = ""
        Private Shared myDomain As String = "galvavik.com"

        ''' <summary>
        ''' Delegates to the licensing runtime's ExecuteMethod with a fixed method identifier and no
        ''' arguments; the result is discarded.
        ''' </summary>
        Friend Shared Sub GetLicense()
            Dim args() As Object = {}
            Microsoft.Licensing.SLMRuntime.ExecuteMethod(Nothing, "BFFD0F0EB4A04A1ABB8CD970A62EA332", "", args, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Startup check: requires a loaded license, sets the product level from its type with
        ''' 'Subscriber' treated as 'Enterprise', then lets CheckClientKey throw if the stored
        ''' client key does not match this machine and user.
        ''' </summary>
        Friend Shared Sub CheckLicense()
            If IsNothing(XheoLicensedComponent.License) Then
                Const templ As String = "No license was found."
                Dim msg As String = templ
                Throw New System.Exception(msg)
            End If

            GalvaVik.Designer.LicenseFeatures._productLevel = XheoLicensedComponent.License.Type
            If XheoLicensedComponent.License.Type = "Subscriber" Then
                GalvaVik.Designer.LicenseFeatures._productLevel = "Enterprise"
            End If

            ' Throws from CheckClientKeyFailed or CheckClientKeyWrongUser on a mismatch; returns
            ' normally only when every compared field matched.
            CheckClientKey()

            Dim ghost As LicenseInformation = GetLicenseInfo()
        End Sub

        ''' <summary>
        ''' Compares the decoded fields in turn and stops at the first mismatch. The code appended
        ''' to '-57' names the field: N for no readable stored key, H for host name, D for user
        ''' domain, M for serial number. A user-name mismatch is reported separately and, unlike the
        ''' others, leaves the license and stored key in place.
        ''' </summary>
        Private Shared Sub CheckClientKey()
            If Not GetClientKeySaved() Then
                CheckClientKeyFailed("N")
                Return
            End If
            ' Comparisons ignore case, so a host name differing only in letter case still matches.
            If Not _savedMachineName.Equals(GalvaVik.Designer.HostInfo.GetHostName, StringComparison.InvariantCultureIgnoreCase) Then
                CheckClientKeyFailed("H")
                Return
            End If
            If Not _savedDomain.Equals(Environment.UserDomainName.ToString(), StringComparison.InvariantCultureIgnoreCase) Then
                CheckClientKeyFailed("D")
                Return
            End If
            If Not _savedSerNum.Equals(GetSerialNumber(XheoLicensedComponent.License), StringComparison.InvariantCultureIgnoreCase) Then
                CheckClientKeyFailed("M")
                Return
            End If
            If Not _savedUserName.Equals(Environment.UserName, StringComparison.InvariantCultureIgnoreCase) Then
                CheckClientKeyWrongUser()
                Return
            End If
        End Sub

        ''' <summary>
        ''' Builds the message first, then clears all license data and blanks both registry copies
        ''' of the client key through SaveClientKey('', True), so later starts fail at the N check
        ''' until a new key is saved.
        ''' </summary>
        Private Shared Sub CheckClientKeyFailed(ByVal failCode As String)
            Dim msg As String = HelpMenuHandler.CheckLicenseFailMsg("-57" + failCode)
            XheoLicensedComponent.ClearAll()
            SaveClientKey("", True)
            Throw New System.Exception(msg)
        End Sub

        Private Shared Sub CheckClientKeyWrongUser()
            Dim msg As String = HelpMenuHandler.CheckLicenseWrongUserMsg("-57U")
            Throw New System.Exception(msg)
        End Sub

        ''' <summary>
        ''' Reports only whether a readable stored client key exists whose first field carries the
        ''' 'A:' prefix; it does not compare machine, domain, serial or user.
        ''' </summary>
        Private Shared Function CheckClientKey(ByVal _licenseInfo As LicenseInformation) As Boolean
            If Not GetClientKeySaved() Then
                Return False
            End If
            If Not _savedClientKey.StartsWith("A:") Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Falls back to the current license when none is passed; with no license at all the answer
        ''' is False rather than an exception. IsEnterprise and IsSubscriber follow the same
        ''' pattern.
        ''' </summary>
        Friend Shared Function IsTrial(Optional ByVal lic As SecureLicense = Nothing) As Boolean
            If IsNothing(lic) = True Then
                lic = XheoLicensedComponent.License
            End If

            If IsNothing(lic) Then
                Return False
            End If

            Dim retval As Boolean = lic.Type = Levels.Trial
            Return retval
        End Function

        ''' <summary>
        ''' Subscriber licenses count as Enterprise here, matching the mapping CheckLicense applies
        ''' to the product level.
        ''' </summary>
        Friend Shared Function IsEnterprise(Optional ByVal lic As SecureLicense = Nothing) As Boolean
            If IsNothing(lic) = True Then
                lic = XheoLicensedComponent.License
            End If

            If IsNothing(lic) Then
                Return False
            End If

            Dim retval As Boolean = lic.Type = "Enterprise"
            retval = retval Or lic.Type = "Subscriber"
            Return retval
        End Function

        Friend Shared Function IsSubscriber(Optional ByVal lic As SecureLicense = Nothing) As Boolean
            If IsNothing(lic) = True Then
                lic = XheoLicensedComponent.License
            End If

            If IsNothing(lic) Then
                Return False
            End If

            Dim retval As Boolean = lic.Type = "Subscriber"
            Return retval
        End Function

        ''' <summary>
        ''' Returns the serial with a dash after its fifth character, e.g. 'ABCDE12345' becomes
        ''' 'ABCDE-12345'. A null serial or one shorter than five characters makes Substring throw,
        ''' and the catch turns that into an empty string, as does a missing license.
        ''' </summary>
        Friend Shared Function GetSerialNumber(Optional ByVal lic As SecureLicense = Nothing) As String
            Try
                If IsNothing(lic) = True Then
                    lic = XheoLicensedComponent.License
                End If

                If IsNothing(lic) Then
                    Return ""
                End If
                Dim serNum As String = lic.SerialNumber
                Dim retval As String = serNum.Substring(0, 5) + "-" + serNum.Substring(5)
                Return retval
            Catch ex As Exception
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Copies the license's meta values into a new LicenseInformation; the serial goes through
        ''' GetSerialNumber so it carries the dash. Returns Nothing when there is no license.
        ''' </summary>
        Friend Shared Function GetLicenseInfo(Optional ByVal lic As SecureLicense = Nothing) As LicenseInformation
            If IsNothing(lic) = True Then
                lic = XheoLicensedComponent.License
            End If

            If IsNothing(lic) Then
                Return Nothing
            End If

            Dim lci As New LicenseInformation
            lci.FirstName = lic.MetaValues("FirstName")
            lci.LastName = lic.MetaValues("LastName")
            lci.Company = lic.MetaValues("Company")
            lci.CountryCode = lic.MetaValues("CountryCode")
            lci.AreaCode = lic.MetaValues("AreaCode")
            lci.Phone = lic.MetaValues("Phone")
            lci.Email = lic.MetaValues("Email")
            lci.SerialNumber = GetSerialNumber(lic)
            lci.ClientKey = lic.MetaValues("ClientKey")
            lci.ActivationKey = lic.MetaValues("ActivationKey")
            lci.MachineName = lic.MetaValues("MachineName")

            Return lci
        End Function

        ''' <summary>
        ''' Key material for the DES helpers: GetCryptoKey serves client keys, machine keys,
        ''' DoCrypto and DoDecrypt; GetCryptoKey2 the inner layer of activation codes and the
        ''' server-activation hash; GetCryptoKey4 only DoCryptoArgs.
        ''' </summary>
        Private Shared Function GetCryptoKey() As String
            Return _keyPartB
        End Function
        Private Shared Function GetCryptoKey2() As String
            Return _keyPartA
        End Function
        ''' <summary>
        ''' Combines three constant strings, so renaming SecondRegistryPath or EpilogFile changes
        ''' this key and anything encrypted with it.
        ''' </summary>
        Friend Shared Function GetCryptoKey3() As String
            Return _keyPartC + SecondRegistryPath + EpilogFile
        End Function
        Private Shared Function GetCryptoKey4() As String
            Return "PLACEHOLDER_KEY_4"
        End Function
        ''' <summary>
        ''' Encrypts with the last Crypto argument False, as DoCrypto3 and DoCryptoArgs do;
        ''' CreateClientKey, GetMachineKey(String) and the decrypt paths of this class pass True.
        ''' </summary>
        Friend Shared Function DoCrypto(ByVal cleartxt As String) As String
            Dim crp As New Crypto(Crypto.Providers.DES)
            Return crp.Encrypt(cleartxt, GetCryptoKey, False)
        End Function
        Friend Shared Function DoCrypto3(ByVal cleartxt As String) As String
            Dim crp As New Crypto(Crypto.Providers.DES)
            Return crp.Encrypt(cleartxt, GetCryptoKey3, False)
        End Function

        ''' <summary>
        ''' Inserts a four-digit salt after the first four characters before encrypting, e.g.
        ''' 'ABCDEFG' with salt 1234 becomes 'ABCD1234EFG'. Text of four characters or fewer is
        ''' encrypted without salt.
        ''' </summary>
        Public Shared Function DoCryptoArgs(ByVal cleartxt As String) As String
            Dim saltCode As String = GetNewSaltCode()
            Dim crp As New Crypto(Crypto.Providers.DES)
            Dim myCleartxt As String = cleartxt
            If cleartxt.Length > 4 Then
                myCleartxt = cleartxt.Substring(0, 4) + saltCode + cleartxt.Substring(4)
            End If
            Return crp.Encrypt(myCleartxt, GetCryptoKey4, False)
        End Function

        ''' <summary>
        ''' Random.Next excludes the upper bound, so the result runs from 1001 to 9997 and always
        ''' has four digits.
        ''' </summary>
        Public Shared Function GetNewSaltCode() As String
            Return RandomClass.Next(1001, 9998).ToString()
        End Function

        Private Shared ReadOnly _counterLock As New Object()
        ''' <summary>
        ''' Reads the counter from HKLM, adds one, writes it back and returns the new value: a
        ''' stored '7' yields 8 and stores '8'. A missing, non-numeric or non-positive value counts
        ''' as 0, so the first call returns 1. If the key can neither be opened nor created the
        ''' result is 0.
        ''' </summary>
        Friend Shared Function UpdateSequenceCounter() As Integer
            Dim result As Integer = 0

            Dim keyName As String = SequenceRegistryPath
            ' Opened before the lock, so the lock serializes only the read-increment-write within
            ' this process.
            Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName, True)
            Dim regValue As String = Nothing

            SyncLock (_counterLock)
                If Not IsNothing(rk) Then
                    regValue = CType(rk.GetValue(ClientCounter), String)
                End If

                If Not IsNothing(regValue) Then
                    result = CType(Val(regValue), Integer)
                    If result <= 0 Then
                        result = 0
                    End If
                End If

                result = result + 1 'increment present value

                ' An exception from CreateSubKey or SetValue is swallowed after the increment, so
                ' the caller still receives the incremented value while the registry keeps the old
                ' one.
                Try
                    If IsNothing(rk) = True Then
                        Registry.LocalMachine.CreateSubKey(keyName)
                        rk = Registry.LocalMachine.OpenSubKey(keyName, True)
                    End If
                    If IsNothing(rk) = True Then
                        result = 0
                        Exit Try 'no point if we can't open
                    End If

                    'set next value
                    rk.SetValue(ClientCounter, CType(result, String))
                Catch ex As Exception
                    'do nothing...
                End Try
            End SyncLock

            Return result
        End Function

        ''' <summary>
        ''' Records this install under a major.minor subkey: the value name is the code path and the
        ''' data is 'v' plus the full version, or 'sub' when the current license is a subscriber
        ''' license. GetInstallKeyLicensePaths reads these entries back. Any registry failure is
        ''' ignored.
        ''' </summary>
        Friend Shared Sub SaveInstallKey()
            Try
                Dim mmversion = SharedUtils.GetVersionMajorMinor
                Dim keyName As String = InstallRegistryPath + "\" + mmversion
                Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName, True)
                If IsNothing(rk) Then
                    Registry.LocalMachine.CreateSubKey(keyName)
                    rk = Registry.LocalMachine.OpenSubKey(keyName, True)
                End If
                If IsNothing(rk) Then
                    Exit Try 'no point if we can't open
                End If

                Dim ver As String = "v" + SharedUtils.GetVersionFull
                If LicenseManager.IsSubscriber() Then
                    ver = "sub"
                End If
                rk.SetValue(SharedUtils.GetCodePath, ver)

            Catch ex As System.Exception
                'do nothing...
            End Try
        End Sub

        ''' <summary>
        ''' Lists existing license files of recorded installs. For a subscription it scans every
        ''' version subkey but keeps only entries marked 'sub'; otherwise it scans only the current
        ''' major.minor subkey and skips 'sub' entries. Each kept value name is an install folder
        ''' whose license file is that folder plus '\Main\bin\designer.lic', included only if the
        ''' file exists.
        ''' </summary>
        Friend Shared Function GetInstallKeyLicensePaths(ByVal isSubscription As Boolean) As String()
            Dim ar As New ArrayList
            Dim keyName As String = InstallRegistryPath
            Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName)

            If Not IsNothing(rk) Then
                Dim allVersions As Boolean = False
                If isSubscription Then
                    allVersions = True
                End If
                Dim mmversion = SharedUtils.GetVersionMajorMinor
                For Each subkeyversion As String In rk.GetSubKeyNames()
                    If allVersions = True OrElse _
                      subkeyversion = mmversion Then

                        Dim subkey As RegistryKey = rk.OpenSubKey(subkeyversion)
                        Dim valnames() As String = subkey.GetValueNames

                        For Each valname As String In valnames
                            Dim vstr As String = subkey.GetValue(valname).ToString
                            ' These two branches encode the filter: with allVersions only 'sub'
                            ' entries fall through to the path check, without it only non-'sub'
                            ' entries do.
                            If allVersions = True AndAlso vstr = "sub" Then
                                'use it
                            ElseIf allVersions = True OrElse vstr = "sub" Then
                                Continue For
                            End If
                            Dim licpath As String = valname + "\Main\bin\designer.lic"
                            If System.IO.File.Exists(licpath) Then
                                ar.Add(licpath)
                            End If
                        Next
                    End If
                Next
            End If
            ' Returns an empty array when the install key is missing.
            Return CType(ar.ToArray(GetType(String)), String())
        End Function

        '
        ' Save the wakeup key in the registry.
        '
        Friend Shared Sub SaveClientKey(ByVal clkey As String, ByVal firstFlg As Boolean)
            ' Writing happens in two steps. A first save (firstFlg True) stores the key at the
            ' primary location and parks it in _secondKeyRequired; a later call with firstFlg
            ' False and a non-empty argument writes the parked key, not its argument, to the third
            ' location and clears the parking field. An empty key writes empty text to both
            ' locations and clears the parking field, which is how failed checks wipe the binding.
            If IsNothing(clkey) Then
                clkey = ""
            End If

            Try
                If (firstFlg = True OrElse clkey = "") Then
                    Dim keyName As String = PrimaryRegistryPath + "\" + GetVersionPath()
                    Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName, True)
                    If IsNothing(rk) Then
                        Registry.LocalMachine.CreateSubKey(keyName)
                        rk = Registry.LocalMachine.OpenSubKey(keyName, True)
                    End If
                    If IsNothing(rk) Then
                        Exit Try 'no point if we can't open
                    End If

                    'save key
                    rk.SetValue(ClientKeyName5, CType(clkey, String))

                    _secondKeyRequired = clkey
                End If

                ' With a non-empty key and firstFlg True this block is skipped, so a first save
                ' alone leaves the mirror unchanged and GetClientKeySaved relies on the parked
                ' value until the second step.
                If (clkey = "" OrElse ((Not firstFlg) And Not (_secondKeyRequired = ""))) Then
                    If Not (clkey = "") AndAlso Not firstFlg And Not (_secondKeyRequired = "") Then
                        clkey = _secondKeyRequired
                    End If
                    Dim keyName As String = ThirdRegistryPath + "\" + GetVersionPath()
                    Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName, True)
                    If IsNothing(rk) Then
                        Registry.LocalMachine.CreateSubKey(keyName)
                        rk = Registry.LocalMachine.OpenSubKey(keyName, True)
                    End If
                    If IsNothing(rk) Then
                        Exit Try 'no point if we can't open
                    End If

                    'save key
                    rk.SetValue(ClientKeyName5, CType(clkey, String))
                    _secondKeyRequired = ""
                End If

            Catch ex As System.Exception
                'do nothing...
            End Try
        End Sub

        ''' <summary>
        ''' Builds a per-version folder name from minor, major and build with no separators, e.g.
        ''' version 5.2.310 gives 'A25310r'; a key saved under one version is normally not found
        ''' under another.
        ''' </summary>
        Private Shared Function GetVersionPath() As String
            Dim ver As System.Version = SharedUtils.GetVersion()
            GetVersionPath = "A" + CStr(ver.Minor) + CStr(ver.Major) + CStr(ver.Build) + "r"
        End Function

        ''' <summary>
        ''' Clears serial numbers and activation data from each license file
        ''' GetInstallKeyLicensePaths returns, using the same subscription filter; a failure on one
        ''' file is swallowed and the loop moves on.
        ''' </summary>
        Friend Shared Sub ClearAllVersionLicenses(ByVal isSubscription As Boolean) 'subscriber: clear all licenses
            Dim licfiles() As String = GetInstallKeyLicensePaths(isSubscription)
            For Each licfile As String In licfiles
                Try
                    Dim lic As SecureLicense = XheoLicensedComponent.XheoGetLicense(licfile)
                    If Not IsNothing(lic) Then
                        lic.ClearSerialNumbersAndActivationData(True)
                    End If
                    lic.Dispose()
                Catch ex As Exception 'can't dispose license
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Builds a client key from the live environment; the first field is 'A:' plus the current
        ''' time in the en-US full date/time pattern, which GetClientKeyDate later parses back.
        ''' Reading GetNexusKeySaved may decode the license's stored client key and overwrite the
        ''' shared _saved* fields.
        ''' </summary>
        Friend Shared Function CreateClientKey() As String
            Dim cultureInfo As New CultureInfo("en-us", True)
            Dim clKey As String = "A:" + Now.ToString("F", cultureInfo)
            Dim machine As String = HostInfo.GetHostName()
            Dim domain As String = Environment.UserDomainName.ToString
            Dim serNum As String = GetSerialNumber(XheoLicensedComponent.License)
            Dim nexKey As String = GetNexusKeySaved
            Dim username As String = Environment.UserName
            Dim folder As String = SharedUtils.GetCodePath
            Return CreateClientKey(clKey, machine, domain, serNum, nexKey, username, folder)
        End Function

        ''' <summary>
        ''' Joins seven fields with '|' in the order key, machine, domain, serial, nexus key, user,
        ''' folder, then encrypts with GetCryptoKey; DecodeClientKey reads them in the same order.
        ''' Null arguments are replaced by current values, except the nexus key which becomes empty,
        ''' and an empty first field gets a fresh timestamp.
        ''' </summary>
        Friend Shared Function CreateClientKey(ByVal clkey As String, ByVal machine As String, ByVal domain As String, ByVal serNum As String, ByVal nexkey As String, ByVal username As String, ByVal folder As String) As String
            Dim crp As New Crypto(Crypto.Providers.DES)
            Dim clearKey As String

            If IsNothing(clkey) OrElse clkey = "" Then
                Dim cultureInfo As New CultureInfo("en-us", True)
                clkey = "A:" + Now.ToString("F", cultureInfo)
            End If
            If IsNothing(machine) Then
                machine = HostInfo.GetHostName()
            End If
            If IsNothing(domain) Then
                domain = Environment.UserDomainName.ToString
            End If
            If IsNothing(serNum) Then
                serNum = GetSerialNumber(XheoLicensedComponent.License)
            End If
            If IsNothing(nexkey) Then
                nexkey = ""
            End If
            If IsNothing(username) Then
                username = Environment.UserName
            End If
            If IsNothing(folder) Then
                folder = SharedUtils.GetCodePath
            End If

            ' Only the last field can hold a '|' without harm, because DecodeClientKey splits into
            ' at most seven parts and leaves the remainder in the folder; a '|' in any earlier
            ' field shifts the parts.
            clearKey = clkey + "|" + machine + "|" + domain + "|" + serNum + "|" + nexkey + "|" + username + "|" + folder
            clearKey = crp.Encrypt(clearKey, GetCryptoKey, True)
            Return clearKey
        End Function

        ''' <summary>
        ''' Returns False for a missing ClientKey instead of passing Nothing on.
        ''' </summary>
        Private Shared Function DecodeClientKey(ByVal _licenseInfo As LicenseInformation) As Boolean
            Dim clkey As String = _licenseInfo.ClientKey
            If IsNothing(clkey) Then
                Return False
            End If

            Return DecodeClientKey(_licenseInfo.ClientKey)
        End Function

        ''' <summary>
        ''' On success overwrites the seven decoded fields and the master text; on a decrypt error,
        ''' a missing 'A:' prefix or fewer than seven parts it returns False and leaves the fields
        ''' as they were.
        ''' </summary>
        Private Shared Function DecodeClientKey(ByVal clkey As String) As Boolean
            Dim clearKey As String = GetClearClientKey(clkey)

            If IsNothing(clearKey) Then
                Return False
            End If

            Dim clkeyparts() As String = clearKey.Split(New [Char]() {"|"c}, 7)
            If Not clkeyparts.Length = 7 Then
                Return False
            End If

            _savedClientKeyMaster = clearKey

            _savedClientKey = clkeyparts(0)
            _savedMachineName = clkeyparts(1)
            _savedDomain = clkeyparts(2)
            _savedSerNum = clkeyparts(3)
            _savedNexusKey = clkeyparts(4)
            _savedUserName = clkeyparts(5)
            _savedInstallFolder = clkeyparts(6)

            Return True
        End Function

        ''' <summary>
        ''' Empty or whitespace input gives an empty string. When decryption throws, the caller
        ''' receives the original text unchanged.
        ''' </summary>
        Friend Shared Function DoDecrypt(ByVal encryptedString As String) As String
            If encryptedString Is Nothing OrElse encryptedString.Trim = "" Then
                Return ""
            End If
            Dim crp As New Crypto(Crypto.Providers.DES)
            Dim clearstring As String = encryptedString

            Try
                clearstring = crp.Decrypt(encryptedString, GetCryptoKey, True)
                Return clearstring
            Catch ex As Exception
                Return encryptedString
            End Try
        End Function


        ''' <summary>
        ''' Resets most decoded fields, then accepts the stored key only if the primary value has at
        ''' least ten characters and either a first save is still parked in _secondKeyRequired,
        ''' which is decoded instead, or the third location holds the identical string. A shorter
        ''' primary value, such as the empty text a failed check writes, is deleted. Errors count as
        ''' no key.
        ''' </summary>
        Private Shared Function GetClientKeySaved() As Boolean
            _savedClientKeyMaster = ""
            _savedClientKey = ""
            _savedMachineName = ""
            _savedDomain = ""
            _savedSerNum = ""
            _savedNexusKey = ""
            _savedUserName = ""

            Try
                Dim keyName As String = PrimaryRegistryPath + "\" + GetVersionPath()
                Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName, True)
                If IsNothing(rk) Then
                    Return False
                End If

                Dim regValue As String = CType(rk.GetValue(ClientKeyName5), String)
                If IsNothing(regValue) Then
                    Return False
                End If

                If regValue.Length < 10 Then
                    rk.DeleteValue(ClientKeyName5)
                    Return False
                End If

                If Not _secondKeyRequired = "" Then
                    Return DecodeClientKey(_secondKeyRequired)
                End If

                Dim keyName2 As String = ThirdRegistryPath + "\" + GetVersionPath()
                Dim rk2 As RegistryKey = Registry.LocalMachine.OpenSubKey(keyName2, True)
                Dim val2 As String = Nothing
                If Not IsNothing(rk2) Then
                    val2 = CType(rk2.GetValue(ClientKeyName5), String)
                End If

                If Not IsNothing(val2) AndAlso regValue = val2 Then
                    Return DecodeClientKey(val2)
                End If

            Catch ex As System.Exception
                'do nothing...
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Returns the cached nexus key, decoding the license's stored ClientKey first if the cache
        ''' is empty; that decode refreshes all _saved* fields. Gives an empty string when the
        ''' license has no ClientKey or it does not decode, and the cached value when no license is
        ''' loaded.
        ''' </summary>
        Friend Shared ReadOnly Property GetNexusKeySaved() As String
            Get
                If IsNothing(_savedNexusKey) OrElse _savedNexusKey = "" Then
                    If Not IsNothing(XheoLicensedComponent.License) Then
                        Dim clKey As String = CType(XheoLicensedComponent.License.MetaValues("ClientKey"), String)
                        If IsNothing(clKey) Then
                            Return ""
                        End If
                        If Not DecodeClientKey(clKey) Then
                            Return ""
                        End If
                    End If
                End If
                Return _savedNexusKey
            End Get
        End Property

        ''' <summary>
        ''' Decrypts with GetCryptoKey and accepts the result only if it starts with 'A:', the
        ''' prefix CreateClientKey puts on a timestamped key; anything else, including a decrypt
        ''' error, yields Nothing.
        ''' </summary>
        Private Shared Function GetClearClientKey(ByVal clkey As String) As String
            Dim crp As New Crypto(Crypto.Providers.DES)

            Dim clearKey As String
            Try
                clearKey = crp.Decrypt(clkey, GetCryptoKey, True)
            Catch ex As Exception
                clearKey = Nothing
            End Try

            If IsNothing(clearKey) Then
                Return Nothing
            End If

            Dim clientKey As String = clearKey
            If clientKey.StartsWith("A:") Then
                Return clearKey
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Prefers the license's stored ClientKey and falls back to _savedClientKeyMaster. A
        ''' missing license gives DateTime's default value rather than an exception.
        ''' </summary>
        Friend Shared Function GetClientKeyDate() As DateTime
            If IsNothing(XheoLicensedComponent.License) Then Return CType(Nothing, DateTime)
            Dim clkey As String = CType(XheoLicensedComponent.License.MetaValues("ClientKey"), String)
            If IsNothing(clkey) Then
                clkey = _savedClientKeyMaster
            End If
            If IsNothing(clkey) Then
                Return CType(Nothing, DateTime)
            End If
            Return GetClientKeyDate(clkey)
        End Function

        ''' <summary>
        ''' Decodes the key, strips the 'A:' prefix and parses the rest with the en-US 'F' pattern
        ''' CreateClientKey wrote. A key that does not decode gives DateTime.MinValue; a first field
        ''' in another date format makes ParseExact throw to the caller.
        ''' </summary>
        Friend Shared Function GetClientKeyDate(ByVal clkey As String) As DateTime
            If Not LicenseManager.DecodeClientKey(clkey) Then
                Return CType(Nothing, DateTime)
            End If

            Dim savedClientKey = _savedClientKey
            If Not savedClientKey.StartsWith("A:") Then
                Return CType(Nothing, DateTime)
            End If
            Dim cultureInfo As New CultureInfo("en-us", True)
            Dim olddate As DateTime = Date.ParseExact(savedClientKey.Substring(2), "F", cultureInfo)
            Return olddate
        End Function

        ''' <summary>
        ''' Stores the entered contact details and this host name in the license's meta values,
        ''' creates a client key from the current environment, stores it in the license and performs
        ''' the first of the two registry saves. The mirror write needs a later SaveClientKey call
        ''' with firstFlg False.
        ''' </summary>
        Friend Shared Function ValidateSerialNumber(ByVal licenseInfo As LicenseInformation) As Boolean
            Dim _license As SecureLicense = XheoLicensedComponent.License
            _license.MetaValues("FirstName") = licenseInfo.FirstName
            _license.MetaValues("LastName") = licenseInfo.LastName
            _license.MetaValues("Company") = licenseInfo.Company
            _license.MetaValues("CountryCode") = licenseInfo.CountryCode
            _license.MetaValues("AreaCode") = licenseInfo.AreaCode
            _license.MetaValues("Phone") = licenseInfo.Phone
            _license.MetaValues("Email") = licenseInfo.Email
            _license.MetaValues("MachineName") = HostInfo.GetHostName()

            Dim clientKey As String = LicenseManager.CreateClientKey()
            _license.MetaValues("ClientKey") = clientKey

            SaveClientKey(clientKey, True)
            Return True
        End Function

        ''' <summary>
        ''' Delegates to the licensing runtime with a fixed method identifier and the license
        ''' information as its only argument, casting the result to SecureLicense.
        ''' </summary>
        Friend Shared Function ApplySerialNumber(ByVal licenseInfo As LicenseInformation) As SecureLicense
            Dim args() As Object = {licenseInfo}
            Return CType(Microsoft.Licensing.SLMRuntime.ExecuteMethod(Nothing, "00ED8E1A73404613B8E93AE072174DA3", "", args, Nothing, Nothing), SecureLicense)
        End Function

        ''' <summary>
        ''' Delegates to the licensing runtime with a fixed method identifier and the activate flag
        ''' as its only argument.
        ''' </summary>
        Friend Shared Sub ActivateSerialNumber(ByVal activate As Boolean)
            Dim args() As Object = {activate}
            Microsoft.Licensing.SLMRuntime.ExecuteMethod(Nothing, "8BA80C421F1949E3A06492003F4200F9", "", args, Nothing, Nothing)
        End Sub

#Region "CheckLicense"
        ''' <summary>
        ''' Includes the expected path in the exception message.
        ''' </summary>
        Private Shared Sub VerifyLicenseFileExists(ByVal path As String)
            If (Not System.IO.File.Exists(path)) Then
                Throw New System.Exception("Unable to find license file " & path & ".  This file must exist in order to run GalvaVik Designer.  If you need help locating and copying this file to the correct location, please contact GalvaVik Technical support at http://www.galvavik.com/support.")
            End If
        End Sub

        ''' <summary>
        ''' Resolves the license path, requires the file to exist and opens it as a LicenseFile to
        ''' confirm it loads; any failure goes back to the caller, and the Finally disposes the file
        ''' when it was opened.
        ''' </summary>
        Friend Shared Sub VerifyLicenseFile()
            Dim licenseFile As LicenseFile = Nothing
            Dim path As String
            Dim ex As System.Exception
            Try
                path = GetLicensePath()
                VerifyLicenseFileExists(path)
                licenseFile = New LicenseFile(path)

            Catch ex
                Throw ex
            Finally
                If Not (IsNothing(licenseFile)) Then
                    licenseFile.Dispose()
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Condenses the machine profile hash. With more than five dash-separated groups, the
        ''' result is groups 1 to 3, a dash, the hex sum of every character code of the whole hash,
        ''' then the hex sum, at least four digits, of that string's characters. For 'a-b-c-d-e-f':
        ''' 'b-c-d', full sum 822 = 336 hex giving 'b-c-d-336', whose own sum is 588 = 024C, so
        ''' 'b-c-d-336024C'. Otherwise the hash comes back unchanged.
        ''' </summary>
        Friend Shared Function GetXheoMachineKey() As String
            Dim hashcode As String = MachineProfile.Profile.Hash

            Dim mach As String = hashcode

            Dim bmsg() As String = hashcode.Split(New Char() {"-"c})
            If bmsg.Length > 5 Then
                mach = bmsg(1) + "-" + bmsg(2) + "-" + bmsg(3)

                Dim ans As Long = 0
                Dim i As Integer = 0
                While i < hashcode.Length
                    ans += Convert.ToInt64(hashcode(i))
                    i += 1
                End While
                mach = mach + "-" + ans.ToString("X")

                ans = 0
                i = 0
                While i < mach.Length
                    ans += Convert.ToInt64(mach(i))
                    i += 1
                End While
                mach = mach + ans.ToString("X4")
            End If

            Return mach
        End Function
#End Region

        ''' <summary>
        ''' Uses the location of the loaded license's file, else the expected Designer.lic in the
        ''' main bin folder.
        ''' </summary>
        Private Shared Function GetLicensePath() As String
            If Not IsNothing(XheoLicensedComponent.License) Then
                Dim licenseFile As LicenseFile = XheoLicensedComponent.License.LicenseFile
                Return CType(licenseFile.Location, String)
            End If
            Return GetMainPath("bin", "Designer.lic")
        End Function

        ''' <summary>
        ''' Creates the session timestamp and a random number on first use, seeding MyRandom from
        ''' the current second, and renews both once more than an hour has passed. The random number
        ''' is rounded down to a multiple of 42: a draw of 1234567 leaves remainder 19 and becomes
        ''' 1234548.
        ''' </summary>
        Private Shared ReadOnly Property SessionTimestamp() As DateTime
            Get
                If IsNothing(_sessionTimestamp) OrElse _sessionTimestamp = CType(Nothing, DateTime) OrElse IsNothing(MyRandom) Then
                    _sessionTimestamp = Now
                    MyRandom = New Random(TimeOfDay.Second)
                    Dim num As Integer = MyRandom.Next(1000042, 9999999)
                    _sessionRandom = num - (num Mod 42)
                End If

                If Now > (_sessionTimestamp.AddHours(1)) Then
                    _sessionTimestamp = Now
                    Dim num2 As Integer = MyRandom.Next(1000042, 9999999)
                    _sessionRandom = num2 - (num2 Mod 42)
                End If

                Return _sessionTimestamp
            End Get
        End Property

        Private Shared ReadOnly Property SessionRandom() As Integer
            Get
                Return _sessionRandom
            End Get
        End Property

        ''' <summary>
        ''' Builds the activation request and records its parts for ValidateActivationCode. Before
        ''' encryption it is: session random, 12-digit timestamp, three-digit length of the machine
        ''' key, the machine key, 'SystemKey', the last five serial characters (or 'SPEED' for a
        ''' serial of five or fewer), then the host name. The length prefix marks where the
        ''' variable-length machine key ends, e.g. 'b-c-d-336024C' is preceded by '013'.
        ''' </summary>
        Friend Shared Function GetMachineKey(ByVal serialNum As String) As String
            _currentXheoMachine = GetXheoMachineKey()


            Dim csklen As String = Format(_currentXheoMachine.Length, "000")
            _currentMachineName = GalvaVik.Designer.HostInfo.GetHostName()
            ' Read before SessionRandom because this property may regenerate the random number.
            _currentTimestamp = Format(SessionTimestamp, "mmssyyddMMHH")

            _currentRandom = SessionRandom.ToString()
            _currentConstant = SystemKeyName
            _currentSerial = serialNum

            Dim serEnd As String = "SPEED"
            If Not IsNothing(serialNum) AndAlso serialNum.Length > 5 Then
                serEnd = serialNum.Substring(serialNum.Length - 5)
            End If

            Dim machineKey As String = _currentRandom + _currentTimestamp + csklen + _currentXheoMachine
            machineKey = machineKey + _currentConstant + serEnd + _currentMachineName

            Dim crp As New Crypto(Crypto.Providers.DES)
            machineKey = crp.Encrypt(machineKey, GetCryptoKey, True)
            Return machineKey
        End Function

        ''' <summary>
        ''' Request built from the sTR members as '|'-terminated fields, with the value of HK
        ''' carried as a three-digit length plus raw text instead, and the timestamp last; it is
        ''' encrypted through DoCrypto. Setting _currentSerial to Nothing makes
        ''' ValidateActivationCode skip its serial cross-check for codes answering this request.
        ''' </summary>
        Friend Shared Function GetMachineKey(ByVal sstr As sTR) As String
            _currentMachineName = sstr.MN()
            _currentTimestamp = Format(SessionTimestamp, "mmssyyddMMHH")
            _currentSerial = Nothing

            Dim machineKey As String = ""

            machineKey += ChainString(sstr.PV2)
            machineKey += ChainString(sstr.PV3)
            machineKey += ChainString(sstr.MA)
            machineKey += ChainString(sstr.IP)
            machineKey += Format(sstr.HK().Length, "000")
            machineKey += sstr.HK
            machineKey += ChainString(_currentMachineName)
            machineKey += ChainString(sstr.VI)
            machineKey += ChainString(sstr.SR)
            machineKey += ChainString(sstr.NK)
            machineKey += ChainString(sstr.WR)
            machineKey += ChainString(sstr.MI)
            machineKey += ChainString(_currentTimestamp)
            machineKey = DoCrypto(machineKey)
            Return machineKey
        End Function
        ''' <summary>
        ''' Removes every '|' from the text and appends one, so no field can break the separator
        ''' layout: 'a|b' becomes 'ab|'. Null input becomes '|'.
        ''' </summary>
        Private Shared Function ChainString(ByVal txt As String) As String
            Dim pos As Integer = InStr(txt, "|")
            If pos > 0 Then
                txt = Replace(txt, "|", "")
            End If
            Dim result As String = txt + "|"
            Return result
        End Function
        ''' <summary>
        ''' Requires a GetMachineKey call earlier in this process, otherwise it throws, because the
        ''' code can only be checked against recorded session values. The code is decrypted twice,
        ''' first keyed by the current host name and then with GetCryptoKey2, and must yield at
        ''' least five '|' fields: timestamp, serial, machine name, nexus key and a request ID.
        ''' </summary>
        Friend Shared Function ValidateActivationCode(ByVal activationCode As String, ByVal licinfo As LicenseInformation) As Boolean
            If IsNothing(_currentMachineName) Then
                Dim msg As String = "The Activation Code you entered is not valid.  "
                msg += "The Activation Code must be entered in the same session in which it was requested. " + vbNewLine + vbNewLine
                msg += "If you exit GalvaVik Designer and restart it, then you must request a new activation code and apply it within the same session." + vbNewLine + vbNewLine
                msg += "To request a new Activation Code, remove the current Activation Code and click Apply Product Key.  You will be provided instructions to receive a new Activation Code.  Please do not exit GalvaVik Designer until you have received the Activation Code and applied it."
                Throw New ArgumentException(msg)
            End If

            Dim crp As New Crypto(Crypto.Providers.DES)
            Dim decryptedSerial As String
            Dim decryptedStr As String
            Try
                decryptedSerial = crp.Decrypt(activationCode, _currentMachineName, False)
                decryptedStr = crp.Decrypt(decryptedSerial, GetCryptoKey2(), True)
            Catch ex As System.Exception
                Return False
            End Try

            Dim sparts() As String = decryptedStr.Split(New Char() {"|"c})
            If sparts.Length < 5 Then
                Return False
            End If

            Dim vtstamp As String = sparts(0)
            Dim vserial As String = sparts(1)
            Dim vmacName As String = sparts(2)
            Dim nexkey As String = sparts(3)
            Dim wrID As String = sparts(4)

            ' Accepts only a code echoing the recorded host name and timestamp and the serial
            ' being activated; when GetMachineKey(String) recorded a serial of five or more
            ' characters, it must match too. A code answering an earlier request fails once
            ' GetMachineKey has run again with a renewed timestamp.
            If vmacName = _currentMachineName AndAlso vtstamp = _currentTimestamp AndAlso _
                vserial = licinfo.SerialNumber Then
                If IsNothing(_currentSerial) OrElse _currentSerial.Length < 5 OrElse vserial = _currentSerial Then
                    If Not IsNothing(nexkey) Then
                        ActivationClient.SaveNexusKey(nexkey)
                    End If
                    If Not IsNothing(wrID) AndAlso wrID <> "" Then
                        ' Convert.ToInt32 throws on a non-numeric ID, and that exception is not
                        ' caught here.
                        ActivationDialog.WebRequestID = Convert.ToInt32(wrID)
                    End If
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' True only when the start-page marker on the main tab control is 'ok', in any letter
        ''' case.
        ''' </summary>
        Friend Shared Function MilestoneCheck_checkStartPage() As Boolean
            If String.Equals("ok", DesignerMainTabControl.checkStartPage, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If

            Return False
        End Function
        ''' <summary>
        ''' Passes only when the main bin folder holds exactly one .lic file, it is named
        ''' designer.lic in any case, and its full path equals the recorded license path; any
        ''' file-system error counts as a failure.
        ''' </summary>
        Friend Shared Function MilestoneCheck_xheoLicensePath() As Boolean
            Dim bindir As String = GetMainPath("bin", "")
            Try
                Dim foundfile As String() = System.IO.Directory.GetFiles(bindir, "*.lic", System.IO.SearchOption.TopDirectoryOnly)
                If foundfile.Length <> 1 Then
                    Return False
                End If
                Dim licname As String = System.IO.Path.GetFileName(foundfile(0))
                If Not licname.Equals("designer.lic", StringComparison.InvariantCultureIgnoreCase) Then
                    Return False
                End If
                If Not foundfile(0).Equals(DesignerMainTabControl.xheoLicensePath, StringComparison.InvariantCultureIgnoreCase) Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function
        ''' <summary>
        ''' Accepts the literal 'ok', or else a value that decrypts with GetCryptoKey2 to exactly
        ''' this machine's GetXheoMachineKey result; a decrypt error fails the check.
        ''' </summary>
        Friend Shared Function MilestoneCheck_serverActivation() As Boolean
            If String.Equals("ok", DesignerMainTabControl.serverActivation, StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If

            Dim decryptedHash As String
            Try
                Dim crp As New Crypto(Crypto.Providers.DES)
                decryptedHash = crp.Decrypt(DesignerMainTabControl.serverActivation, GetCryptoKey2(), True)
            Catch ex As System.Exception
                Return False
            End Try
            If Not decryptedHash = GetXheoMachineKey() Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' GetSerialNumber inserts a dash, so a raw serial of 28 characters gives the 29 expected
        ''' here; a missing license gives an empty string and fails.
        ''' </summary>
        Friend Shared Function MilestoneCheck_checkClientKey() As Boolean
            Dim serialNum As String = GetSerialNumber()
            If IsNothing(serialNum) OrElse serialNum.Length <> 29 Then
                Return False
            End If
            Dim pl As String = GetProductLevel()

            Return True
        End Function

        ''' <summary>
        ''' The expected checksum must be 32 characters; it is compared, ignoring case, with
        ''' FileManager's checksum of the licensing library in the bin folder.
        ''' </summary>
        Friend Shared Function MilestoneCheck_checkXheoDll() As Boolean
            If DesignerMainTabControl.checkXheoDll.Length <> 32 Then
                Return False
            End If

            Dim xheoDllPath As String = GetMainPath("bin", "DeployLX.Licensing.v5.dll")

            Dim checksum As String = FileManager.GetFileChecksum(xheoDllPath)

            If Not checksum.Equals(DesignerMainTabControl.checkXheoDll, StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Starts an asynchronous DNS lookup of myDomain; the result arrives later in
        ''' GetHostEntryCallback on another thread, so milestoneSummary may change after this
        ''' returns.
        ''' </summary>
        Friend Shared Sub Begin_checkDomain()
            System.Net.Dns.BeginGetHostEntry(myDomain, AddressOf GetHostEntryCallback, Nothing)
        End Sub
        ''' <summary>
        ''' Takes the first resolved address; a lookup failure or empty list leaves the address
        ''' empty, which IsLoopback rejects. A match appends 'm' to milestoneSummary, which
        ''' MilestoneCheckResult then treats as flagged.
        ''' </summary>
        Public Shared Sub GetHostEntryCallback(ByVal ar As System.IAsyncResult)
            Dim myHostEntry As System.Net.IPHostEntry
            Dim ipAddr As String = ""
            Try
                myHostEntry = System.Net.Dns.EndGetHostEntry(ar)
                If Not IsNothing(myHostEntry) AndAlso (myHostEntry.AddressList.Length > 0) Then
                    ipAddr = myHostEntry.AddressList(0).ToString()
                End If
            Catch ex As Exception
            End Try
            If IsLoopback(ipAddr) Then
                DesignerMainTabControl.milestoneSummary += "m"
            End If
        End Sub
        ''' <summary>
        ''' True when the text starts with one of the listed prefixes, covering 127., 10., 172.16.
        ''' through 172.31., 169.254. and the others below; an empty address matches none.
        ''' </summary>
        Private Shared Function IsLoopback(ByVal ipAddr As String) As Boolean
            If IsNothing(ipAddr) OrElse ipAddr.Length < 0 Then
                Return False
            End If
            If ipAddr.StartsWith("127.") OrElse _
            ipAddr.StartsWith("10.") OrElse _
            ipAddr.StartsWith("172.16.") OrElse _
            ipAddr.StartsWith("172.17.") OrElse _
            ipAddr.StartsWith("172.18.") OrElse _
            ipAddr.StartsWith("172.19.") OrElse _
            ipAddr.StartsWith("172.20.") OrElse _
            ipAddr.StartsWith("172.21.") OrElse _
            ipAddr.StartsWith("172.22.") OrElse _
            ipAddr.StartsWith("172.23.") OrElse _
            ipAddr.StartsWith("172.24.") OrElse _
            ipAddr.StartsWith("172.25.") OrElse _
            ipAddr.StartsWith("172.26.") OrElse _
            ipAddr.StartsWith("172.27.") OrElse _
            ipAddr.StartsWith("172.28.") OrElse _
            ipAddr.StartsWith("172.29.") OrElse _
            ipAddr.StartsWith("172.30.") OrElse _
            ipAddr.StartsWith("172.31.") OrElse _
            ipAddr.StartsWith("192.16.") OrElse _
            ipAddr.StartsWith("169.254.") Then

                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Reads a settings value but returns True in every case.
        ''' </summary>
        Friend Shared Function MilestoneCheck_checkContactOnExit() As Boolean
            Dim splitpos As Integer = GalvaVik.Designer.DesignerSettings.Current.SplitterDistance3  'just make use of this variable
            If Not splitpos = 500 Then
            End If
            Return True
        End Function

        ''' <summary>
        ''' Parses the stored counter with Val, so empty or non-numeric text counts as 0, adds one
        ''' and stores it back formatted with '#': an empty counter becomes 1, stored as '1'.
        ''' </summary>
        Friend Shared Function MilestoneCheckCounter() As Integer
            Dim lastval As Integer = CType(Val(DesignerMainTabControl.milestoneCheckCounter), Integer)
            lastval += 1
            DesignerMainTabControl.milestoneCheckCounter = Format(lastval, "#")
            Return lastval
        End Function

        ''' <summary>
        ''' Advances the counter on each call. Once it reaches wakeupCount while milestoneSummary is
        ''' anything other than a single space, it blanks both registry copies of the client key and
        ''' returns False, so the next CheckLicense fails with code N. With wakeupCount '3' and
        ''' summary 'm', calls 1 and 2 return True and call 3 wipes the key.
        ''' </summary>
        Friend Shared Function MilestoneCheckResult() As Boolean
            Dim result As Boolean = True
            Dim ival As Integer = MilestoneCheckCounter()
            If ival >= CType(Val(DesignerMainTabControl.wakeupCount), Integer) AndAlso DesignerMainTabControl.milestoneSummary <> " " Then 'use key to not remember if checks not pass
                SaveClientKey("", True)
                result = False
            End If
            Return result
        End Function

        ''' <summary>
        ''' Licensed non-trial installs get an empty string. Otherwise it returns hyperlink markup
        ''' whose image depends on device size: Small and Medium use the mobile image and no
        ''' new-window target, Large uses the GIF, other sizes get no image attribute. Non-mobile
        ''' sizes also get two trailing breaks when SharedUtils.IsModernFamily is true.
        ''' </summary>
        Friend Shared Function GetEpilogue(ByVal deviceSize As DeviceSizeEnum) As String
            Dim eimage As String = Nothing
            If Not IsNothing(XheoLicensedComponent.License) AndAlso Not IsTrial() Then
                If deviceSize = DeviceSizeEnum.Small Or deviceSize = DeviceSizeEnum.Medium Then
                    Return ""
                Else
                    Return ""
                End If
            Else
                Dim epiPath As String = GetApplicationPath("Images", EpilogFile, "")
                Dim fi As New System.IO.FileInfo(epiPath)
                If IsNothing(fi) Then
                    eimage = " "
                Else
                    Select Case deviceSize
                        Case DeviceSizeEnum.Small, DeviceSizeEnum.Medium
                            eimage = " ImageUrl='..\Images\" & EpilogMobileFile & "' "
                        Case DeviceSizeEnum.Large
                            eimage = " ImageUrl='..\Images\" & EpilogFile & "' "
                    End Select
                End If
            End If

            Dim legacyEpiImageTag As String = "<br/><br/><font size='1'><asp:HyperLink id='lanrodex10' runat='server'"
            legacyEpiImageTag += eimage + "NavigateUrl='http://www.galvavik.com/free'"
            legacyEpiImageTag += " Tooltip='Learn more about GalvaVik Designer...'"
            If deviceSize = DeviceSizeEnum.Small OrElse deviceSize = DeviceSizeEnum.Medium Then
                legacyEpiImageTag += " Text='Generated by GalvaVik Designer!' /></font>"
            Else
                legacyEpiImageTag += " Text='Generated by GalvaVik Designer!' Target='_blank' /></font>"
            End If
            If deviceSize = DeviceSizeEnum.Small Or deviceSize = DeviceSizeEnum.Medium Then
                legacyEpiImageTag += ""
            ElseIf SharedUtils.IsModernFamily Then
                legacyEpiImageTag += "<br/><br/>"
            End If
            Return legacyEpiImageTag
        End Function

        ''' <summary>
        ''' Time since the class's shared fields were initialized.
        ''' </summary>
        Friend Shared Function GetElapsedTime() As TimeSpan
            Return DateTime.Now.Subtract(_myStartTime)
        End Function

        ''' <summary>
        ''' Shows a modal dialog with the given text and the True flag.
        ''' </summary>
        Friend Shared Sub ShowFeatureMessage(ByVal featureString As String)
            Dim w As New FeatureMessage(featureString, True)
            w.ShowDialog()
        End Sub

        ''' <summary>
        ''' Shows the generic edition-restriction text with the False flag.
        ''' </summary>
        Friend Shared Sub ShowFeatureMessage()
            Dim w As New FeatureMessage("This feature is not available in this GalvaVik Designer product edition.", False)
            w.ShowDialog()
        End Sub

        ''' <summary>
        ''' Looks up the message text for the feature code before showing it.
        ''' </summary>
        Friend Shared Sub ShowFeatureMessage(ByVal featureCode As Features)
            Dim w As New FeatureMessage(LicenseFeatures.GetFeatureString(featureCode), True)
            w.ShowDialog()
        End Sub
    End Class

End Namespace
