' Builds a plain-text report of the host machine and installed tooling, and shows it in a
' read-only style dialog with a copy button. The constructor fills the text box from the shared
' GetSystemInfo. That method gathers host, version and license details, then installed framework,
' IDE, development web server and database components, with each section appended in a fixed
' order. The private naming helpers and AllWebServerPaths feed those sections. Load and FormClosed
' set the main form's shared DialogIsOpen flag and hand the form to a shared SizeLocationUtils
' instance, so every open of this dialog uses that same object.
Imports System.Collections.Generic
Imports System.Windows.Forms

Imports GalvaVik.Tools

Namespace DesignerUI
Partial Friend Class SystemInfoDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so one instance serves every SystemInfoDialog. AboutDialog_Load passes the form to
    ''' InitializeForm and AboutDialog_FormClosed passes it to SetValues.
    ''' </summary>
    Private Shared _sizeLoc As New SizeLocationUtils

    Friend Sub New()
        InitializeComponent()
        ' InitializeComponent must run first because it creates infoTB. The whole report is
        ' gathered synchronously here, before the form is shown.
        infoTB.Text = SystemInfoDialog.GetSystemInfo()
    End Sub

    ' Returns information about this system in a string format.
    Friend Shared Function GetSystemInfo() As String
        ' The report grows by string concatenation, with each line ended by vbCrLf. Blank vbCrLf
        ' lines separate the sections.
        Dim s As String = ""

        ' Each array holds the edition codes found for one IDE generation. The loops below turn
        ' every code into one report line.
        Dim vs2005Set As String() = GalvaVik.Designer.CommonUtils.VS2005InstalledVersion()
        Dim vs2008Set As String() = GalvaVik.Designer.CommonUtils.VS2008InstalledVersion()
        Dim vs2010Set As String() = GalvaVik.Designer.CommonUtils.VS2010InstalledVersion()
        Dim vs2012Set As String() = GalvaVik.Designer.CommonUtils.VS2012InstalledVersion()
        Dim vs2013Set As String() = GalvaVik.Designer.CommonUtils.VS2013InstalledVersion()
        Dim framework20 As Boolean = GalvaVik.Designer.CommonUtils.IsFramework20Installed()
        Dim sp2Framework20 As Integer = GalvaVik.Designer.CommonUtils.SPOfFramework20Installed()
        Dim framework35 As Boolean = GalvaVik.Designer.CommonUtils.IsFramework35Installed()
        Dim framework35sp1 As Boolean = GalvaVik.Designer.CommonUtils.IsFramework35SP1Installed()
        Dim framework40full As Boolean = GalvaVik.Designer.CommonUtils.IsFramework40Installed()
        Dim framework40client As Boolean = GalvaVik.Designer.CommonUtils.IsFramework40ClientInstalled()
        Dim framework45full As Boolean = GalvaVik.Designer.CommonUtils.IsFramework45Installed()
        Dim framework45client As Boolean = GalvaVik.Designer.CommonUtils.IsFramework45ClientInstalled()

        s += "OS: " + GalvaVik.Designer.HostInfo.GetOSVersion()
        s += vbCrLf
        s += "Machine name: " + GalvaVik.Designer.HostInfo.GetHostName()
        s += vbCrLf
        s += "User name: " + Environment.UserDomainName + "\" + Environment.UserName
        s += vbCrLf
        s += "IP address: " + GalvaVik.Designer.HostInfo.GetIPAddress()
        s += vbCrLf
        s += "MAC address: " + GalvaVik.Designer.HostInfo.GetMACAddress()
        s += vbCrLf

        s += vbCrLf
        s += "Version: "
        s += GalvaVik.Designer.SharedUtils.GetVersionFull()
        s += vbCrLf
        s += "License key: "
        s += GalvaVik.Tools.LicenseManager.GetSerialNumber(Nothing)
        s += vbCrLf

        s += vbCrLf
        s += "Framework components:"
        s += vbCrLf
        ' Only the FrameworksInstalled list is printed here, one line per entry, each prefixed
        ' with ".NET Framework" and two spaces.
        For Each frame As String In GalvaVik.Designer.CommonUtils.FrameworksInstalled
            s += ".NET Framework  " + frame
            s += vbCrLf
        Next

        s += vbCrLf
        s += "Microsoft Visual Studio components:"
        s += vbCrLf
        ' Each edition code becomes a display name plus an optional service-pack suffix. The
        ' suffix is added only for values above zero, so a lookup of 2 yields " with SP2" and 0
        ' adds nothing.
        For Each vsVersion As String In vs2005Set
            s += GetNameOfVS2005(vsVersion)
            Dim spVersion As Integer = GalvaVik.Designer.CommonUtils.GetSPOfVS2005(vsVersion)
            If spVersion > 0 Then
                s += " with SP" & CType(spVersion, String)
            End If
            s += vbCrLf
        Next
        For Each vsProduct As String In vs2008Set
            s += GetNameOfVS2008(vsProduct)
            Dim spVersion As Integer = GalvaVik.Designer.CommonUtils.GetSPOfVS2008(vsProduct)
            If spVersion > 0 Then
                s += " with SP" & CType(spVersion, String)
            End If
            s += vbCrLf
        Next
        For Each vsProduct As String In vs2010Set
            s += GetNameOfVS2010(vsProduct)
            Dim spVersion As Integer = GalvaVik.Designer.CommonUtils.GetSPOfVS2010(vsProduct)
            If spVersion > 0 Then
                s += " with SP" & CType(spVersion, String)
            End If
            s += vbCrLf
        Next
        For Each vsProduct As String In vs2012Set
            s += GetNameOfVS2012(vsProduct)
            ' The 2012 and 2013 loops reuse the 2010 service-pack lookup and pass a version key
            ' ("11.0" or "12.0") to select the generation.
            Dim spVersion As Integer = GalvaVik.Designer.CommonUtils.GetSPOfVS2010(vsProduct, "11.0")
            If spVersion > 0 Then
                s += " with SP" & CType(spVersion, String)
            End If
            s += vbCrLf
        Next
        For Each vsProduct As String In vs2013Set
            s += GetNameOfVS2013(vsProduct)
            Dim spVersion As Integer = GalvaVik.Designer.CommonUtils.GetSPOfVS2010(vsProduct, "12.0")
            If spVersion > 0 Then
                s += " with SP" & CType(spVersion, String)
            End If
            s += vbCrLf
        Next

        s += vbCrLf
        s += "ASP.net Development Servers:"
        s += vbCrLf
        ' Any exception while locating web server executables is swallowed. The section header
        ' stays, and the servers listed before the failure are kept.
        Try
            Dim webdevservers As String() = AllWebServerPaths()
            For Each path As String In webdevservers
                s += path & vbCrLf
            Next
        Catch ex As Exception
        End Try
        Try
            If GalvaVik.Designer.WebServerUtils.IISExpressInstalled(False) Then
                ' Each pair prints as "[key] value". For example, key "A" with value "B" gives
                ' "[A] B".
                Dim versions As List(Of System.Collections.Generic.KeyValuePair(Of String, String)) = GalvaVik.Designer.WebServerUtils.IISExpressVersions()
                For Each kvp As System.Collections.Generic.KeyValuePair(Of String, String) In versions
                    s += "[" + kvp.Key + "] " + kvp.Value + vbCrLf
                Next
            End If
        Catch ex As Exception
        End Try

        s += vbCrLf
        s += "Other components:"
        s += vbCrLf
        Try
            ' If IISVersion or the compatibility check throws, the catch below drops the rest of
            ' this block, so a version line can appear without the compatibility line.
            If GalvaVik.Designer.WebServerUtils.IISInstalled() Then
                Dim iisVersion As Version = GalvaVik.Designer.WebServerUtils.IISVersion()
                s += "IIS" & iisVersion.Major & "." & iisVersion.Minor & vbCrLf

                If GalvaVik.Designer.IIS7ApplicationManager.IsIIS6CompatibilityInstalled() Then
                    s += "IIS6 Compatibility"
                    s += vbCrLf
                End If
            End If
        Catch ex As Exception
            ' Ignore. 
        End Try

        ' These two checks sit outside any Try, so an exception from them propagates to the caller
        ' of GetSystemInfo.
        If GalvaVik.Designer.CommonUtils.IsSqlCe35Installed() Then
            s += "Microsoft SQL CE 3.5"
            s += vbCrLf
        End If
        If GalvaVik.Designer.CommonUtils.IsSqlCe40Installed() Then
            s += "Microsoft SQL CE 4.0"
            s += vbCrLf
        End If

        ' Trim strips the trailing vbCrLf left by the last appended line, and any leading
        ' whitespace.
        Return s.Trim()
    End Function

    ''' <summary>
    ''' Collects candidate directories, then returns the full path of each listed executable that
    ''' exists in them. The result is in discovery order with no duplicates.
    ''' </summary>
    Private Shared Function AllWebServerPaths() As String()
        ' Version folder names appended under each root's DevServer folder.
        Dim commonTools As String() = {"8.0", "9.0", "10.0", "11.0", "12.0"}
        Dim visualStudios As String() = {"WebDev.WebServer.EXE", "WebDev.WebServer40.EXE"}
        Dim toolPaths As String() = {"\Microsoft Shared\DevServer\"}
        Dim webServerPaths As New System.Collections.ArrayList
        ' The environment-variable roots come first. The hard-coded roots can match them, which is
        ' why the Contains check below prevents duplicate directories. Each root has no trailing
        ' backslash, because toolPaths supplies the separator.
        Dim rootPaths As String() = {Environment.GetEnvironmentVariable("CommonProgramFiles"), _
            Environment.GetEnvironmentVariable("ProgramFiles"), _
            "C:\Program Files\Common Files", _
            "C:\Program Files", _
            "C:\Program Files (x86)\Common Files", _
            "C:\Program Files (x86)"}
        ' The framework directory is added without an existence check. File.Exists below filters
        ' out anything missing.
        webServerPaths.Add(GalvaVik.Designer.CommonUtils.GetFrameworkDirectory(GalvaVik.Designer.DesignerSettings.WhichFrameworkVersion.v2_0, False))

        For Each rootPath As String In rootPaths
            For Each commonTool As String In commonTools
                For Each toolPath As String In toolPaths
                    ' Plain concatenation, e.g. "C:\Program Files" + "\Microsoft
                    ' Shared\DevServer\" + "10.0" gives "C:\Program Files\Microsoft
                    ' Shared\DevServer\10.0".
                    Dim workingPath As String = rootPath + toolPath + commonTool
                    If System.IO.Directory.Exists(workingPath) AndAlso Not webServerPaths.Contains(workingPath) Then
                        webServerPaths.Add(workingPath)
                    End If
                Next
            Next
        Next
        ' The application's own WebServer path is checked last, after all the DevServer folders.
        webServerPaths.Add(GalvaVik.Designer.SharedUtils.GetCombinedPath("WebServer", "", ""))
        Dim webServers As New System.Collections.ArrayList

        For Each webDevDirectory As String In webServerPaths
            For Each fileName As String In visualStudios
                Dim realWebServer As String = System.IO.Path.Combine(webDevDirectory, fileName)
                ' Both executable names are tried in every directory. A path is kept only if the
                ' file exists and was not already recorded.
                If System.IO.File.Exists(realWebServer) AndAlso Not webServers.Contains(realWebServer) Then
                    webServers.Add(realWebServer)
                End If
            Next
        Next
        ' The ArrayList is converted to a typed String array, so an empty search returns a
        ' zero-length array rather than Nothing.
        Return CType(webServers.ToArray(GetType(String)), String())
    End Function

    Private Shared Function GetNameOfVS2005(ByVal vs2005 As String) As String
        Dim vsName As String = ""
        ' Matching is on the upper-cased code, so "pro" and "PRO" both map the same way. Unknown
        ' codes fall to Case Else, which appends the code exactly as received, without
        ' upper-casing.
        Select Case vs2005.ToUpper()
            Case "IDE"
                vsName = "VS2005 Shell"
            Case "PRO"
                vsName = "VS2005 Professional Edition"
            Case "VSDB"
                vsName = "VS2005 Database Edition"
            Case "VSR"
                vsName = "Microsoft Primary Interoperability Assemblies 2005"
            Case "VSTA"
                vsName = "VS2005 Architecture Edition"
            Case "VSTD"
                vsName = "VS2005 Development Edition"
            Case "VSTS"
                vsName = "VS2005 Team Suite"
            Case "VSTT"
                vsName = "VS2005 Test Edition"
            Case Else
                vsName = "VS2005 " + vs2005
        End Select
        Return vsName
    End Function

    Private Shared Function GetNameOfVS2008(ByVal vs2008 As String) As String
        Dim vsName As String = ""
        Select Case vs2008.ToUpper()
            Case "IDE"
                vsName = "VS2008 Shell"
            Case "PRO"
                vsName = "VS2008 Professional Edition"
            Case "VSDB"
                vsName = "VS2008 Database Edition"
            Case "VSR"
                vsName = "Microsoft Primary Interoperability Assemblies 2005"
            Case "VSTA"
                vsName = "VS2008 Architecture Edition"
            Case "VSTD"
                vsName = "VS2008 Development Edition"
            Case "VSTS"
                vsName = "VS2008 Team Suite"
            Case "VSTT"
                vsName = "VS2008 Test Edition"
            Case Else
                vsName = "VS2008 " + vs2008
        End Select
        Return vsName
    End Function

    Private Shared Function GetNameOfVS2010(ByVal vs2010 As String) As String
        Dim vsName As String = ""
        Select Case vs2010.ToUpper()
            Case "TEAMEXPLORERCORE"
                vsName = "VS2010 Team Foundation Server"
            ' In the 2010 to 2013 helpers each edition has two accepted codes, a "...CORE" form
            ' and a plain name, and both map to the same display text.
            Case "VSTSCORE", "ULTIMATE"
                vsName = "VS2010 Ultimate Edition"
            Case "VSTDCORE", "PREMIUM"
                vsName = "VS2010 Premium Edition"
            Case "PROCORE", "PROFESSIONAL"
                vsName = "VS2010 Professional Edition"
            Case Else
                vsName = "VS2010 " + vs2010
        End Select
        Return vsName
    End Function

    Private Shared Function GetNameOfVS2012(ByVal vs2012 As String) As String
        Dim vsName As String = ""
        Select Case vs2012.ToUpper()
            Case "TEAMEXPLORERCORE"
                vsName = "VS2012 Team Foundation Server"
            Case "VSTSCORE", "ULTIMATE"
                vsName = "VS2012 Ultimate Edition"
            Case "VSTDCORE", "PREMIUM"
                vsName = "VS2012 Premium Edition"
            Case "PROCORE", "PROFESSIONAL"
                vsName = "VS2012 Professional Edition"
            Case Else
                vsName = "VS2012 " + vs2012
        End Select
        Return vsName
    End Function

    Private Shared Function GetNameOfVS2013(ByVal vs2013 As String) As String
        Dim vsName As String = ""
        Select Case vs2013.ToUpper()
            Case "TEAMEXPLORERCORE"
                vsName = "VS2013 Team Foundation Server"
            Case "VSTSCORE", "ULTIMATE"
                vsName = "VS2013 Ultimate Edition"
            Case "VSTDCORE", "PREMIUM"
                vsName = "VS2013 Premium Edition"
            Case "PROCORE", "PROFESSIONAL"
                vsName = "VS2013 Professional Edition"
            Case Else
                vsName = "VS2013 " + vs2013
        End Select
        Return vsName
    End Function

    ''' <summary>
    ''' Returns "None" for a Nothing or empty array. Otherwise the items are joined with ", ", so
    ''' {"a","b"} gives "a, b".
    ''' </summary>
    Private Function GetListValueToDisplay(ByVal str() As String) As String
        If str Is Nothing OrElse str.Length = 0 Then
            Return "None"
        End If

        Return String.Join(", ", str)
    End Function

    Private Sub lnkGalvaVikURL_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ' The current cursor is saved so it can be restored once Browse returns. The wait cursor
        ' shows only while the browser launch runs.
        Dim origC As Windows.Forms.Cursor = Windows.Forms.Cursor.Current
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        WebBrowserUtils.Browse("http://www.galvavik.example/")
        Windows.Forms.Cursor.Current = origC
    End Sub

    Private Sub lnkSupport_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim origC As Windows.Forms.Cursor = Windows.Forms.Cursor.Current
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        WebBrowserUtils.Browse("http://www.galvavik.example/support")
        Windows.Forms.Cursor.Current = origC
    End Sub

    ''' <summary>
    ''' Clears the shared flag set in AboutDialog_Load, then gives the closing form to the shared
    ''' SizeLocationUtils.
    ''' </summary>
    Private Sub AboutDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        GalvaVik.DesignerUI.Main.MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' KeyData includes the modifier flags, so only a bare F1 matches Keys.F1. The extra Shift,
        ' Control and Alt tests agree with that.
        If e.KeyData = Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            HelpMenuHandler.Contents(False, 1)
        End If
    End Sub

    Private Sub AboutDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is raised when the form loads, and AboutDialog_FormClosed lowers it again.
        GalvaVik.DesignerUI.Main.MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        ' With no selection, the whole report is copied and the selection is then collapsed to the
        ' start. Otherwise only the user's selection is copied.
        If infoTB.SelectedText = "" Then
            infoTB.SelectAll()
            infoTB.Copy()
            infoTB.SelectionStart = 0
            infoTB.SelectionLength = 0
        Else
            infoTB.Copy()
        End If
    End Sub

End Class
End Namespace
