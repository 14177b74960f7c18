' Drives one wizard step that loads the roleManager element and the connection strings from the
' application's Web.config, lets the user add, edit, delete and reorder role providers and their
' policy store connection strings, and writes both back. Parsing is plain text scanning with
' GetValue over each node's OuterXml. Entries that cannot be split into fields keep their raw XML
' in compoundString with doNotReconstruct set, so they are written back unchanged. State lives in
' two Shared collections, roleManager and rolesConnectionStrings, which outlive any one instance.
' The provider list box mirrors roleManager.providers by index, and the code keeps the default
' provider at index 0. UpdateRoleManager only checks consistency during validation, while
' UpdateConnection, reached through SaveSettings, does the writing.
Imports GalvaVik.Designer
Imports System.ComponentModel
Imports TSWizards

Namespace DesignerUI
''' <summary>
''' Summary of RoleManagerConfigStep
''' </summary>
Partial Class RoleManagerConfigStep
    Inherits BaseStep
    'roleManager object created as Shared so that it can be accessed by
    'the PAgesSecurity step, to determine app security identity type.
    Friend Shared roleManager As New RoleManagerElement
    ''' <summary>
    ''' Suffix appended to the display text of list item 0 to mark the default provider. Because it
    ''' becomes part of the item text, code that maps an item back to a provider searches with
    ''' IndexOf instead of testing equality.
    ''' </summary>
    Friend Const defaultString As String = " (default)"
    ''' <summary>
    ''' Suffix marking entries that need reconfiguration. Before appending it, the code checks
    ''' whether it is already there, so it is added at most once. The edit and delete handlers for
    ''' connection strings match item text both with and without it.
    ''' </summary>
    Friend Const providerToEdit As String = " (to edit...)"
    ''' <summary>
    ''' Returned by RoleConnString.GetDefaultString as the store path offered for a new connection
    ''' string.
    ''' </summary>
    Friend Const defaultStorepath As String = "msxml://~/AzManDemoStore/AzManStore.xml"
    ''' <summary>
    ''' Attribute values are kept as strings, and comparisons against these constants are exact. A
    ''' config value of "True" therefore does not equal trueValue, so GetCompoundString would leave
    ''' out the cookie attributes.
    ''' </summary>
    Friend Const trueValue As String = "true"
    Friend Const falseValue As String = "false"
    ''' <summary>
    ''' Snapshot of connection string names, filled only in MyInit after RolesInit has loaded them.
    ''' VerifyProviders checks each provider's connectionStringName against this list.
    ''' </summary>
    Private stringNameList As List(Of String)
    ''' <summary>
    ''' Set to True while the provider list box is being rebuilt or changed and reset afterwards, so
    ''' list events raised by those changes can be told apart from user actions.
    ''' </summary>
    Private _isListUpdating As Boolean = False
    ''' <summary>
    ''' Becomes True once the user agrees to fix misconfigured entries. After that, providerToEdit
    ''' suffixes are shown, and VerifyProviders is rerun whenever the provider list is rebuilt.
    ''' </summary>
    Private _showToEditNote As Boolean = False
    ''' <summary>
    ''' Shadows the base member. MyInit returns at once when this is set, so each instance fills its
    ''' list boxes only once.
    ''' </summary>
    Friend Shadows isInitialized As Boolean = False

    ''' <summary>
    ''' Holds one entry from connectionStrings. When doNotReconstruct is set, the raw XML read from
    ''' the file is reproduced instead of being rebuilt from name and cString. notAzManString marks
    ''' entries ParseConnectionString judged not to be policy store strings. RolesInit hides those
    ''' from the list, but they stay in rolesConnectionStrings and are written back.
    ''' </summary>
    Friend Class RoleConnString
        'This is an internal way to store roles connection strings.
        Friend name As String = "AzManConnectionString"
        Friend cString As String = ""
        Friend compoundString As String = ""
        Friend doNotReconstruct As Boolean = False
        Friend notAzManString As Boolean = False

        Friend Function GetCompoundString() As String
            If doNotReconstruct Then
                Return compoundString
            End If
            Dim strConn As String = "<add name=""" & name & """ connectionString=""" & cString & """/>"
            Return strConn
        End Function

        ''' <summary>
        ''' Despite its name, this is a Sub that copies all five fields from s1 into this instance
        ''' and compares nothing. Callers use it to move values between a list entry and the
        ''' dialog's Shared connString, so the two never share one object.
        ''' </summary>
        Friend Overloads Sub Equals(ByVal s1 As RoleConnString)
            Me.name = s1.name
            Me.cString = s1.cString
            Me.doNotReconstruct = s1.doNotReconstruct
            Me.compoundString = s1.compoundString
            Me.notAzManString = s1.notAzManString
        End Sub

        Friend Function GetDefaultString() As String
            Return defaultStorepath
        End Function

        Friend Function GetStringValue() As String
            If cString.IndexOf("~") = -1 Then
                Return cString
            Else
                Return cString.Replace("~", SharedUtils.GetApplicationDirectory())
            End If
        End Function

        ''' <summary>
        ''' Clears name to "", not to the constructor's default. btnAddRole clears the dialog's
        ''' Shared object before showing it, so an empty name after the dialog closes means nothing
        ''' was entered.
        ''' </summary>
        Friend Sub Clear()
            Me.name = ""
            Me.compoundString = ""
            Me.cString = ""
            Me.doNotReconstruct = False
            Me.notAzManString = False
        End Sub
    End Class

    ''' <summary>
    ''' Stores the roleManager attributes as raw strings. GetRoleManagerFromWebConfig overwrites
    ''' only the attributes it finds, so the constructor values act as defaults for any attribute
    ''' missing from the file.
    ''' </summary>
    Friend Class RoleManagerElement
        'This is an internal way to store the roleManager element attributes.
        Friend enabled, defaultProvider, _
            cacheRolesInCookie, _
            cookieName, _
            cookiePath, _
            cookieProtection, _
            cookieRequireSSL, _
            cookieSlidingExpiration, _
            cookieTimeout, _
            createPersistentCookie, _
            domain, _
            maxCachedResults As String
        ''' <summary>
        ''' Kept in written order. Index 0 is treated as the default provider by the list box,
        ''' UpdateRoleManager and the delete handler.
        ''' </summary>
        Friend providers As List(Of MyRoleProvider)

        ''' <summary>
        ''' Cookie attributes are written only when cacheRolesInCookie is exactly "true"; otherwise
        ''' the element carries just enabled and defaultProvider, each only when not empty. Values are inserted without XML
        ''' escaping, so a quote or ampersand in a value makes the LoadXml in UpdateConnection fail.
        ''' Providers are written in list order.
        ''' </summary>
        Friend Function GetCompoundString() As String
            Dim roleString As String
            roleString = "<roleManager " & Environment.NewLine
            ' An empty enabled value is left out entirely, not written as enabled="".
            If enabled <> "" Then
                roleString = roleString & "enabled=""" & enabled & """ " & Environment.NewLine
            End If
            If defaultProvider <> "" Then
                ' This attribute ends without a trailing space or newline; the cookie block starts
                ' with a leading space to keep attributes apart. Example: enabled "true",
                ' defaultProvider "P", cookies off gives "<roleManager ", then enabled="true",
                ' then defaultProvider="P">, each on its own line.
                roleString = roleString & "defaultProvider=""" & defaultProvider & """"
            End If
            If cacheRolesInCookie = trueValue Then
                roleString = roleString & " cacheRolesInCookie=""" & cacheRolesInCookie & """ " & Environment.NewLine
                roleString = roleString & "cookieName=""" & cookieName & """ " & Environment.NewLine
                roleString = roleString & "cookiePath=""" & cookiePath & """ " & Environment.NewLine
                roleString = roleString & "cookieProtection=""" & cookieProtection & """ " & Environment.NewLine
                roleString = roleString & "cookieRequireSSL=""" & cookieRequireSSL & """ " & Environment.NewLine
                roleString = roleString & "cookieSlidingExpiration=""" & cookieSlidingExpiration & """ " & Environment.NewLine
                roleString = roleString & "cookieTimeout=""" & cookieTimeout & """ " & Environment.NewLine
                roleString = roleString & "createPersistentCookie=""" & createPersistentCookie & """ " & Environment.NewLine
                roleString = roleString & "domain=""" & domain & """ " & Environment.NewLine
                roleString = roleString & "maxCachedResults=""" & maxCachedResults & """"
            End If
            ' The providers wrapper is always emitted, even when the list is empty, so the element
            ' has the shape GetRoleManagerFromWebConfig expects: a single child whose children are
            ' the provider entries.
            roleString = roleString & ">" & Environment.NewLine & "<providers>" & Environment.NewLine

            For Each prov As MyRoleProvider In providers
                roleString = roleString & prov.GetCompoundString() & Environment.NewLine
            Next
            roleString = roleString & "</providers>" & Environment.NewLine & "</roleManager>"
            Return roleString
        End Function

        ''' <summary>
        ''' Makes a deep copy: this list is cleared, and a new MyRoleProvider copy of each of rm's
        ''' providers is added. Later edits to one element therefore never show up in the other.
        ''' </summary>
        Friend Sub Equal(ByVal rm As RoleManagerElement)
            Me.cacheRolesInCookie = rm.cacheRolesInCookie
            Me.cookieName = rm.cookieName
            Me.cookiePath = rm.cookiePath
            Me.cookieProtection = rm.cookieProtection
            Me.cookieRequireSSL = rm.cookieRequireSSL
            Me.cookieSlidingExpiration = rm.cookieSlidingExpiration
            Me.cookieTimeout = rm.cookieTimeout
            Me.createPersistentCookie = rm.createPersistentCookie
            Me.defaultProvider = rm.defaultProvider
            Me.domain = rm.domain
            Me.enabled = rm.enabled
            Me.maxCachedResults = rm.maxCachedResults
            Me.providers.Clear()
            Dim p As MyRoleProvider
            For Each pr As MyRoleProvider In rm.providers
                p = New MyRoleProvider
                p.Equal(pr)
                Me.providers.Add(p)
            Next
        End Sub

        ''' <summary>
        ''' These defaults apply to a new element and to any attribute absent from Web.config.
        ''' </summary>
        Friend Sub New()
            Me.enabled = ""
            'Following lines added to set default values of role manager attributes.
            Me.defaultProvider = ""
            ' Because this defaults to "false", GetCompoundString writes none of the cookie
            ' settings below unless the file or the user sets it to exactly "true".
            Me.cacheRolesInCookie = falseValue
            Me.cookieName = ".ASPXROLES"
            Me.cookiePath = "/"
            Me.cookieProtection = "All"
            Me.cookieRequireSSL = falseValue
            Me.cookieSlidingExpiration = trueValue
            Me.cookieTimeout = "30"
            Me.createPersistentCookie = falseValue
            Me.domain = ""
            Me.maxCachedResults = "30"
            'Initialize providers list.
            providers = New List(Of MyRoleProvider)
        End Sub

        ''' <summary>
        ''' Only empties the providers list; the attribute strings are left as they are.
        ''' </summary>
        Friend Sub Dispose()
            Me.providers.Clear()
        End Sub

        ''' <summary>
        ''' The loop remembers the last matching index, so with duplicate names only the last match
        ''' is removed. When no name matches, the list is unchanged.
        ''' </summary>
        Friend Sub RemoveByName(ByVal prName As String)
            'This function removes the Provider from the Providers list, if the provider has
            'the same name as prName.
            Dim indexToDelete As Integer = -1
            For i As Integer = 0 To Me.providers.Count - 1
                If Me.providers(i).name = prName Then
                    indexToDelete = i
                End If
            Next
            If indexToDelete >= 0 Then
                Me.providers.RemoveAt(indexToDelete)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Represents one add entry under providers. The type defaults to the
    ''' AuthorizationStoreRoleProvider assembly-qualified name. cacheRefreshInterval defaults to
    ''' "60", which GetCompoundString treats as the value to omit.
    ''' </summary>
    Friend Class MyRoleProvider
        'This is an internal way to store the role provider.
        Friend name, _
            type, _
            connectionStringName, _
            applicationName, _
            scopeName, _
            cacheRefreshInterval, _
            compoundString As String
        ''' <summary>
        ''' When True, GetCompoundString returns compoundString, the original text parsed by
        ''' GetProviderFromString, instead of rebuilding the element.
        ''' </summary>
        Friend doNotReconstruct As Boolean
        Public Sub New()
            'Initialize the data members.
            Me.name = ""
            Me.type = "System.Web.Security.AuthorizationStoreRoleProvider, System.Web, Version=2.0.0.0, Culture=neutral, publicKeyToken=b03f5f7f11d50a3a"
            Me.connectionStringName = ""
            Me.applicationName = ""
            Me.scopeName = ""
            Me.cacheRefreshInterval = "60"
            Me.compoundString = ""
            Me.doNotReconstruct = False
        End Sub

        ''' <summary>
        ''' name, type, connectionStringName and applicationName are always written, even when
        ''' empty. Example: name "P", type T, connection "C", app "/A", scope "", interval "60"
        ''' gives &lt;add name="P" type="T" connectionStringName="C" applicationName="/A" /&gt;,
        ''' each attribute on its own line.
        ''' </summary>
        Friend Function GetCompoundString() As String
            'This function forms and returns a string for the role provider element.
            If doNotReconstruct Then
                Return compoundString
            End If
            Dim RoleProviderString As String
            RoleProviderString = "<add name="""
            RoleProviderString = RoleProviderString & Me.name & """" & Environment.NewLine
            RoleProviderString = RoleProviderString & "type=""" & Me.type & """" & Environment.NewLine
            RoleProviderString = RoleProviderString & "connectionStringName=""" & Me.connectionStringName & """" & Environment.NewLine
            RoleProviderString = RoleProviderString & "applicationName=""" & Me.applicationName & """ "
            ' scopeName appears only when it is not empty.
            If Not scopeName = "" Then
                RoleProviderString = RoleProviderString & "scopeName=""" & Me.scopeName & """ "
            End If
            ' An interval equal to the default "60" is omitted, so a file that states "60"
            ' explicitly loses that attribute when rewritten.
            If Not (cacheRefreshInterval = "60") Then
                RoleProviderString = RoleProviderString & "cacheRefreshInterval=""" & Me.cacheRefreshInterval & """ "
            End If
            RoleProviderString = RoleProviderString & "/>"
            Return RoleProviderString
        End Function

        ''' <summary>
        ''' Copies these eight fields, scopeName and cacheRefreshInterval included.
        ''' </summary>
        Friend Sub Equal(ByVal pr As MyRoleProvider)
            Me.applicationName = pr.applicationName
            Me.scopeName = pr.scopeName
            Me.cacheRefreshInterval = pr.cacheRefreshInterval
            Me.connectionStringName = pr.connectionStringName
            Me.name = pr.name
            Me.type = pr.type
            Me.doNotReconstruct = pr.doNotReconstruct
            Me.compoundString = pr.compoundString
        End Sub

        ''' <summary>
        ''' Sets type to "" rather than the constructor default and leaves scopeName and
        ''' cacheRefreshInterval untouched.
        ''' </summary>
        Friend Sub Clear()
            'This function is used to clear all the data of this class
            Me.applicationName = ""
            Me.connectionStringName = ""
            Me.name = ""
            Me.type = ""
            Me.doNotReconstruct = False
            Me.compoundString = ""
        End Sub
    End Class

    ''' <summary>
    ''' Shared, so it survives across step instances. RolesInit fills it from Web.config only while
    ''' it is empty. MyInit, UpdateRoleManager and UpdateConnection all read this same list.
    ''' </summary>
    Friend Shared rolesConnectionStrings As New List(Of RoleConnString)

#Region "Initialization"
    ''' <summary>
    ''' With AD support off, every provider and connection string control is disabled.
    ''' GreyOutButtons then runs against the still-empty provider list and switches off the
    ''' provider-specific buttons.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()
        If Not SecurityWizard.ADEnabled Then
            DisableAll()
        End If
        GreyOutButtons()
    End Sub

    ''' <summary>
    ''' Leaves the wizard navigation alone and disables only this step's own controls.
    ''' </summary>
    Private Sub DisableAll()
        Me.btnAddProvider.Enabled = False
        Me.btnAddRole.Enabled = False
        Me.btnDefaultProvider.Enabled = False
        Me.btnDeleteRole.Enabled = False
        Me.btnDeleteRoleProvider.Enabled = False
        Me.btnEditRole.Enabled = False
        Me.btnEditRoleProvider.Enabled = False
        Me.btnPerformanceTuning.Enabled = False
        Me.lbxRoleProviderConnectionStrings.Enabled = False
        Me.lbxRoleProviders.Enabled = False
    End Sub

    ''' <summary>
    ''' The order matters. Providers are loaded first, then RolesInit loads the connection strings,
    ''' and only then is stringNameList built, because VerifyProviders compares provider
    ''' connectionStringName values against it. Finally, SetDefaultProvider refills the provider
    ''' list box.
    ''' </summary>
    Friend Sub MyInit()

        If isInitialized = True Then
            Exit Sub
        End If

        ' Reading the file only when no providers are held keeps edits already made in the Shared
        ' element when a new instance initializes. A file without valid providers is read again
        ' each time.
        If roleManager.providers.Count = 0 Then
            roleManager = GetRoleManagerFromWebConfig()
        End If

        ' RolesInit may show a prompt and set _showToEditNote, which changes how the provider
        ' check below behaves.
        RolesInit()

        If lbxRoleProviderConnectionStrings.Items.Count = 0 Then
            GreyOutRoleButtons(True)
        Else
            GreyOutRoleButtons(False)
        End If

        ' Built from every connection string entry, including hidden notAzManString ones and raw
        ' entries with an empty name.
        Me.stringNameList = New List(Of String)
        For Each rcString As RoleConnString In RoleManagerConfigStep.rolesConnectionStrings
            Me.stringNameList.Add(rcString.name)
        Next
        Me.lbxRoleProviders.Items.Clear()
        ' Finds the position of the provider whose name equals defaultProvider. With several
        ' matches the last one wins. The result stays -1 when nothing matches or the list is
        ' empty.
        Dim defaultIndex As Integer = -1
        Dim pointer As Integer = 0
        For Each pr As MyRoleProvider In RoleManagerConfigStep.roleManager.providers
            If pr.name = RoleManagerConfigStep.roleManager.defaultProvider Then
                defaultIndex = pointer
            End If
            pointer = pointer + 1
        Next
        ' Passing -1 lists the provider names without any default marker and warns when there are
        ' providers. Any other index moves that provider to the front, as traced in
        ' SetDefaultProvider.
        SetDefaultProvider(defaultIndex)
        If Me.lbxRoleProviders.Items.Count > 0 Then
            Me.lbxRoleProviders.SelectedIndex = 0
        End If

        ' When _showToEditNote is already True and a default was found, SetDefaultProvider has
        ' already run VerifyProviders. This call covers the case where the user has not been asked
        ' yet.
        If _showToEditNote = False And SecurityWizard.ADEnabled Then
            VerifyProviders()
        End If

        GreyOutButtons()

        ' GreyOutButtons may have re-enabled provider buttons, so DisableAll runs again to keep
        ' them off without AD support.
        If Not SecurityWizard.ADEnabled Then
            DisableAll()
        End If
        isInitialized = True
    End Sub

    ''' <summary>
    ''' Flags each provider whose connectionStringName is not in stringNameList, or that was kept as
    ''' raw XML. The flagged indices are also list box indices, because the list mirrors
    ''' roleManager.providers. If the user has already opted in, items are marked without asking;
    ''' otherwise a Yes answer sets _showToEditNote and marks them.
    ''' </summary>
    Private Sub VerifyProviders()
        _isListUpdating = True
        Dim incorrectProviderIndices As New List(Of Integer)
        If RoleManagerConfigStep.roleManager.providers.Count = 0 Then
            Exit Sub
        End If
        For i As Integer = 0 To RoleManagerConfigStep.roleManager.providers.Count - 1
            ' Example: providers A with connection "X" and B with "AzManConnectionString", and
            ' stringNameList holding only "AzManConnectionString". Only index 0 is flagged.
            If Not stringNameList.Contains(roleManager.providers(i).connectionStringName) Or roleManager.providers(i).doNotReconstruct Then
                incorrectProviderIndices.Add(i)
            End If
        Next
        If incorrectProviderIndices.Count > 0 Then
            If Me._showToEditNote Then
                For Each index As Integer In incorrectProviderIndices
                    ' The suffix is appended after any existing text, so the default item can read
                    ' "A (default) (to edit...)". The IndexOf test prevents a second suffix.
                    If Me.lbxRoleProviders.Items(index).ToString().IndexOf(providerToEdit) = -1 Then
                        Me.lbxRoleProviders.Items(index) = Me.lbxRoleProviders.Items(index) & providerToEdit
                    End If
                Next
            Else
                If _showToEditNote = False Then
                    If MessageBox.Show("One or more role providers in your application’s Web.config file are incorrectly configured.  Do you want to configure these role providers?", "Role Provider Configuration Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        _showToEditNote = True
                        For Each index As Integer In incorrectProviderIndices
                            If Me.lbxRoleProviders.Items(index).ToString().IndexOf(providerToEdit) = -1 Then
                                Me.lbxRoleProviders.Items(index) = Me.lbxRoleProviders.Items(index) & providerToEdit
                            End If
                        Next
                    Else
                        _showToEditNote = False
                    End If
                ElseIf MessageBox.Show("One or more role providers in your application’s Web.config file are incorrectly configured.  Do you want to configure these role providers?", "Role Provider Configuration Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    For Each index As Integer In incorrectProviderIndices
                        If Me.lbxRoleProviders.Items(index).ToString().IndexOf(providerToEdit) = -1 Then
                            Me.lbxRoleProviders.Items(index) = Me.lbxRoleProviders.Items(index) & providerToEdit
                        End If
                    Next
                End If
            End If
        End If
        _isListUpdating = False
    End Sub

    ''' <summary>
    ''' Starts from a default element and returns it unchanged when there is no roleManager node or
    ''' it has no children. Only the children of the first child node are treated as providers. Any
    ''' child without connectionStringName is dropped by GetProviderFromString.
    ''' </summary>
    Friend Shared Function GetRoleManagerFromWebConfig() As RoleManagerElement
        Dim ret As New RoleManagerElement
        Dim webconfig As New WebConfigSettings(False)
        Dim roleMan As System.Xml.XmlNode = webconfig.GetSystemElement("roleManager")
        If roleMan Is Nothing Then
            Return ret
        End If
        Dim child As System.Xml.XmlNode
        ' A roleManager written without a providers child yields defaults for every attribute,
        ' even ones present on the element, because the function returns here.
        If roleMan.FirstChild Is Nothing Then
            Return ret
        End If
        For Each child In roleMan.FirstChild.ChildNodes
            Dim CString As String = child.OuterXml.ToString
            Dim prov As MyRoleProvider
            prov = GetProviderFromString(CString)
            If Not prov Is Nothing Then
                ret.providers.Add(prov)
            End If
        Next
        ' The attributes are searched in the whole OuterXml, provider entries included. GetValue
        ' takes the first occurrence anywhere in the text, so a name that appears only inside a
        ' provider entry is still picked up.
        Dim fullString As String = roleMan.OuterXml.ToString
        Dim parsedValue As String
        parsedValue = GetValue("cacheRolesInCookie", fullString)
        If Not parsedValue = notFound Then
            ret.cacheRolesInCookie = parsedValue
        End If
        parsedValue = GetValue("cookieName", fullString)
        If Not parsedValue = notFound Then
            ret.cookieName = parsedValue
        End If
        parsedValue = GetValue("cookiePath", fullString)
        If Not parsedValue = notFound Then
            ret.cookiePath = parsedValue
        End If
        parsedValue = GetValue("cookieProtection", fullString)
        If Not parsedValue = notFound Then
            ret.cookieProtection = parsedValue
        End If
        parsedValue = GetValue("cookieRequireSSL", fullString)
        If Not parsedValue = notFound Then
            ret.cookieRequireSSL = parsedValue
        End If
        parsedValue = GetValue("cookieSlidingExpiration", fullString)
        If Not parsedValue = notFound Then
            ret.cookieSlidingExpiration = parsedValue
        End If
        parsedValue = GetValue("cookieTimeout", fullString)
        If Not parsedValue = notFound Then
            ret.cookieTimeout = parsedValue
        End If
        parsedValue = GetValue("createPersistentCookie", fullString)
        If Not parsedValue = notFound Then
            ret.createPersistentCookie = parsedValue
        End If
        parsedValue = GetValue("maxCachedResults", fullString)
        If Not parsedValue = notFound Then
            ret.maxCachedResults = parsedValue
        End If
        parsedValue = GetValue("defaultProvider", fullString)
        If Not parsedValue = notFound Then
            ret.defaultProvider = parsedValue
        End If
        parsedValue = GetValue("domain", fullString)
        If Not parsedValue = notFound Then
            ret.domain = parsedValue
        End If
        parsedValue = GetValue("enabled", fullString)
        If Not parsedValue = notFound Then
            ret.enabled = parsedValue
        End If
        Return ret
    End Function

    ''' <summary>
    ''' The text must contain connectionStringName after its first character, or the entry is
    ''' skipped. A missing name also skips it. A missing type, connectionStringName or
    ''' applicationName keeps the whole text as a raw entry, which VerifyProviders later flags.
    ''' </summary>
    Friend Shared Function GetProviderFromString(ByVal prString As String) As MyRoleProvider
        If Not (prString.IndexOf("connectionStringName") > 0) Then
            Return Nothing
        Else
            Dim provider As New MyRoleProvider
            Dim parsedValue As String
            ' GetValue is case-sensitive, so the search for "name" does not stop inside
            ' connectionStringName or applicationName, whose "Name" is capitalised.
            parsedValue = GetValue("name", prString)
            If Not parsedValue = notFound Then
                provider.name = parsedValue
            Else
                Return Nothing
            End If
            parsedValue = GetValue("type", prString)
            If Not parsedValue = notFound Then
                provider.type = parsedValue
            Else
                ' Fields that were found are still filled in. Output, however, comes from
                ' compoundString while doNotReconstruct stays set.
                provider.doNotReconstruct = True
                provider.compoundString = prString
            End If
            parsedValue = GetValue("connectionStringName", prString)
            If Not parsedValue = notFound Then
                provider.connectionStringName = parsedValue
            Else
                provider.doNotReconstruct = True
                provider.compoundString = prString
            End If
            parsedValue = GetValue("applicationName", prString)
            If Not parsedValue = notFound Then
                provider.applicationName = parsedValue
            Else
                provider.doNotReconstruct = True
                provider.compoundString = prString
            End If
            ' scopeName and cacheRefreshInterval are optional. When absent, they keep the
            ' constructor values "" and "60".
            parsedValue = GetValue("scopeName", prString)
            If Not parsedValue = notFound Then
                provider.scopeName = parsedValue
            End If
            parsedValue = GetValue("cacheRefreshInterval", prString)
            If Not parsedValue = notFound Then
                provider.cacheRefreshInterval = parsedValue
            End If
            Return provider
        End If
    End Function

    ''' <summary>
    ''' A sentinel that GetValue returns when an attribute is absent. It lets callers tell "missing"
    ''' apart from an attribute whose value is empty.
    ''' </summary>
    Private Const notFound As String = "___!not0123456789Found!___"

    ''' <summary>
    ''' Searches for attrib, steps past it, and accepts the hit only when the rest of the text,
    ''' trimmed, starts with "=". It returns the text between the next two double quotes. Example:
    ''' "name" in &lt;add name="P"/&gt; is found at 5, giving startPosn 9 where "=" follows; the
    ''' quotes are at 10 and 12, so "P" is returned.
    ''' </summary>
    Private Shared Function GetValue(ByVal attrib As String, ByVal sToParse As String) As String
        If sToParse Is Nothing OrElse sToParse = "" OrElse attrib Is Nothing OrElse attrib = "" Then
            Return notFound
        End If
        Dim startPosn As Integer = 0
        ' The first test looks at the whole string before any search, so each later test looks at
        ' the text just after a found occurrence of attrib. Occurrences not followed by "=" are
        ' skipped as the search moves on.
        While (sToParse.Substring(startPosn).Trim().StartsWith("=") = False)
            startPosn = sToParse.IndexOf(attrib, startPosn)
            If startPosn < 0 Then
                Return notFound
            End If
            startPosn = startPosn + attrib.Length
        End While
        ' When no double quote follows, IndexOf returns -1 and startPosn becomes 0, so an
        ' attribute using single quotes gives "" rather than notFound.
        startPosn = sToParse.IndexOf(""""c, startPosn) + 1
        If startPosn = 0 Then
            Return ""
        End If
        Dim endPosn As Integer = sToParse.IndexOf(""""c, startPosn)
        Dim str As String = sToParse.Substring(startPosn, endPosn - startPosn)
        Return str
    End Function
#End Region

#Region "Roles and Provider Configuration"
    ''' <summary>
    ''' At least one connection string must exist first. The dialog reports back through its Shared
    ''' roleProvider, and a non-empty name means a provider was entered. A copy is stored so later
    ''' dialog use cannot change it. The first provider added becomes the default and switches the
    ''' role manager on.
    ''' </summary>
    Private Sub btnAddProvider_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddProvider.Click
        If rolesConnectionStrings.Count = 0 Then
            MessageBox.Show("Please add at least one role provider policy store connection string.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        'AddRoleProvider isEditMode is public shared
        AddRoleProvider.isEditMode = False
        Dim frm As New AddRoleProvider()
        frm.ShowDialog()
        'AddRoleProvider.roleProvider is Shared
        If Not AddRoleProvider.roleProvider.name = "" Then
            Dim roleprovider As New MyRoleProvider
            roleprovider.Equal(AddRoleProvider.roleProvider)
            roleManager.providers.Add(roleprovider)
            Me.lbxRoleProviders.Items.Add(AddRoleProvider.roleProvider.name)
            ' Only when the list was empty before this addition does the new item get the default
            ' marker and enable the role manager.
            If Me.lbxRoleProviders.Items.Count = 1 Then
                Me.lbxRoleProviders.Items(0) = Me.lbxRoleProviders.Items(0) & defaultString
                roleManager.defaultProvider = roleprovider.name
                roleManager.enabled = trueValue
            End If
        End If
        GreyOutButtons()
    End Sub

    ''' <summary>
    ''' The selected list index is used directly as the index into roleManager.providers.
    ''' </summary>
    Private Sub btnEditRoleProvider_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditRoleProvider.Click
        If lbxRoleProviders.SelectedItems.Count <> 1 Then
            Exit Sub
        End If
        'The replacing or editing requirement
        'AddRoleProvider.roleProvider and AddRoleProvider.isEditMode belong to the AddRoleProvider form.
        AddRoleProvider.isEditMode = True
        ' Loads the selected provider's values into the dialog's Shared object before the dialog
        ' opens.
        AddRoleProvider.roleProvider.Equal(roleManager.providers(lbxRoleProviders.SelectedIndex))
        Dim frm As New AddRoleProvider()
        frm.ShowDialog()
        If Not AddRoleProvider.roleProvider.name = "" Then
            'No duplicate roleProvider name
CheckedDuplicateName:
            ' Checks the new name against every other provider. On a clash, the dialog is shown
            ' again and the scan restarts from the label, so it continues only once no other index
            ' has that name.
            For j As Integer = 0 To RoleManagerConfigStep.roleManager.providers.Count - 1
                If RoleManagerConfigStep.roleManager.providers(j).name = AddRoleProvider.roleProvider.name And j <> Me.lbxRoleProviders.SelectedIndex Then
                    MessageBox.Show("Role provider with this same name is present already.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Dim frmDummy As New AddRoleProvider()
                    frmDummy.ShowDialog()
                    frmDummy.tbxName.Focus()
                    GoTo CheckedDuplicateName
                End If
            Next
            ' Copies the edited values into the stored provider, which keeps its position in the
            ' list.
            roleManager.providers(lbxRoleProviders.SelectedIndex).Equal(AddRoleProvider.roleProvider)

            ' Index 0 is the default, so renaming it must also update defaultProvider and keep the
            ' marker on the item.
            If lbxRoleProviders.SelectedIndex = 0 Then
                lbxRoleProviders.Items(lbxRoleProviders.SelectedIndex) = AddRoleProvider.roleProvider.name & defaultString
                roleManager.defaultProvider = AddRoleProvider.roleProvider.name
            Else
                lbxRoleProviders.Items(lbxRoleProviders.SelectedIndex) = AddRoleProvider.roleProvider.name
            End If
        End If
        GreyOutButtons()
    End Sub

    ''' <summary>
    ''' Maps the selected item to a provider by checking whether the item text contains the
    ''' provider's name, because the text can carry suffixes. It tries the provider at the selected
    ''' index first, then scans for the last name found anywhere in the text. Names are substrings
    ''' here: "A" is also found in "AB (default)".
    ''' </summary>
    Private Sub btnDeleteRoleProvider_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteRoleProvider.Click
        Dim ind As Integer
        Dim prName As String = ""

        If lbxRoleProviders.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        'This is done to handle the event triggered twice -
        'once by listbox click and the other when focus is lost by the listbox
        _isListUpdating = True
        Dim itemIndex As Integer = -1
        Dim selItemIndex As Integer = Me.lbxRoleProviders.SelectedIndex

        ' A selected index beyond the provider count sends the search to the full scan in the Else
        ' branch.
        If Me.roleManager.providers.Count > selItemIndex Then
            If Me.lbxRoleProviders.SelectedItem.ToString.IndexOf(roleManager.providers(selItemIndex).name) <> -1 Then
                prName = roleManager.providers(selItemIndex).name
                roleManager.RemoveByName(prName)
                Me.lbxRoleProviders.Items.RemoveAt(selItemIndex)
            Else
                For ind = 0 To Me.roleManager.providers.Count - 1
                    If Me.lbxRoleProviders.SelectedItem.ToString.IndexOf(roleManager.providers(ind).name) <> -1 Then
                        itemIndex = ind
                    End If
                Next

                If itemIndex >= 0 Then
                    prName = roleManager.providers(itemIndex).name
                    roleManager.RemoveByName(prName)
                    Me.lbxRoleProviders.Items.RemoveAt(selItemIndex)
                End If
            End If
        Else
            For ind = 0 To Me.roleManager.providers.Count - 1
                If Me.lbxRoleProviders.SelectedItem.ToString.IndexOf(roleManager.providers(ind).name) <> -1 Then
                    itemIndex = ind
                End If
            Next

            If itemIndex >= 0 Then
                prName = roleManager.providers(itemIndex).name
                roleManager.RemoveByName(prName)
                Me.lbxRoleProviders.Items.RemoveAt(selItemIndex)
            End If
        End If

        ' After a deletion, whatever is now first becomes the default. Its item gets the marker if
        ' it lacks one, which covers deleting the previous default.
        If roleManager.providers.Count > 0 Then
            If Not Me.lbxRoleProviders.Items(0).ToString.IndexOf(defaultString) <> -1 Then
                Me.lbxRoleProviders.Items(0) = Me.lbxRoleProviders.Items(0).ToString & defaultString
            End If
            roleManager.defaultProvider = roleManager.providers(0).name
            If Me._showToEditNote Then
                VerifyProviders()
            End If
            ' Example: deleting index 2 of three items leaves two, so index 1 is selected.
            ' Deleting index 0 of three selects the new index 0.
            If Me.lbxRoleProviders.Items.Count > selItemIndex Then
                Me.lbxRoleProviders.SetSelected(selItemIndex, True)
            Else
                Me.lbxRoleProviders.SetSelected(selItemIndex - 1, True)
            End If
        Else
            ' With no providers left, both values are cleared. UpdateConnection then writes a bare
            ' roleManager element.
            roleManager.defaultProvider = ""
            roleManager.enabled = ""
        End If
        _isListUpdating = False
        GreyOutButtons()
    End Sub

    ''' <summary>
    ''' With a single item, or without exactly one selected item, index 0 is re-applied, which
    ''' rebuilds the list and its markers.
    ''' </summary>
    Private Sub btnDefaultProvider_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDefaultProvider.Click
        If Me.lbxRoleProviders.Items.Count = 1 Or Not lbxRoleProviders.SelectedItems.Count = 1 Then
            SetDefaultProvider(0)
        Else : SetDefaultProvider(lbxRoleProviders.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' When given -1, it only lists plain names and warns; roleManager is not changed. Otherwise it
    ''' moves the chosen provider to the front and keeps the others in order, so [A,B,C] with index
    ''' 2 becomes [C,A,B]. It then rebuilds the list, updates defaultProvider and asks step "Step3"
    ''' to rebuild its roles tree.
    ''' </summary>
    Private Sub SetDefaultProvider(ByVal defaultIndex As Integer)
        ' Reached from MyInit when defaultProvider names no provider. UpdateRoleManager later
        ' rejects this state, because defaultProvider then differs from providers(0).name.
        If defaultIndex = -1 Then
            If roleManager.providers.Count > 0 Then
                'List out all the providers.
                Me.lbxRoleProviders.Items.Clear()
                For i As Integer = 0 To Me.roleManager.providers.Count - 1
                    Me.lbxRoleProviders.Items.Add(Me.roleManager.providers(i).name)
                Next
                MessageBox.Show("The default role provider name does not match any role provider.  Please set any role provider as Default before proceeding.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            _isListUpdating = True
            ' A copy is inserted in place of the original, which is removed.
            Dim defaultProvider As New MyRoleProvider
            defaultProvider.Equal(roleManager.providers(defaultIndex))
            roleManager.providers.RemoveAt(defaultIndex)
            roleManager.providers.Insert(0, defaultProvider)
            Me.lbxRoleProviders.Items.Clear()
            For i As Integer = 0 To Me.roleManager.providers.Count - 1
                Me.lbxRoleProviders.Items.Add(Me.roleManager.providers(i).name)
            Next
            If Me.roleManager.providers.Count > 0 Then
                Me.lbxRoleProviders.Items(0) = Me.lbxRoleProviders.Items(0).ToString & defaultString
            End If

            ' Rebuilding the list erased any providerToEdit suffixes, so they are applied again
            ' after the reorder.
            If Me._showToEditNote Then
                VerifyProviders()
            End If
            roleManager.defaultProvider = roleManager.providers(0).name
            ' CType throws unless the wizard is a SecurityWizard and its "Step3" step is a
            ' PagesSecurityStep.
            Dim ws As SecurityWizard = CType(Me.Wizard, SecurityWizard)
            Dim pageSecurityStep As PagesSecurityStep = CType(ws.GetStep("Step3"), PagesSecurityStep)
            pageSecurityStep.ForceInitializeOfRolesTree = True
            _isListUpdating = False

        End If
    End Sub

#End Region

#Region "Wizard"

    ''' <summary>
    ''' Left empty; in this file the step's lists are filled by MyInit.
    ''' </summary>
    Protected Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' MyInit does nothing after the first run. Without AD support, e.Cancel is never set here, so
    ''' validation passes.
    ''' </summary>
    Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
        MyInit()
        If SecurityWizard.ADEnabled Then
            e.Cancel = Not UpdateRoleManager()
        End If
    End Sub

    ''' <summary>
    ''' Cancels when writing to Web.config fails, or when the user chooses to go back and fix the
    ''' configuration.
    ''' </summary>
    Friend Sub SaveSettings(ByVal e As System.ComponentModel.CancelEventArgs)
        e.Cancel = Not UpdateConnection()
    End Sub

    ''' <summary>
    ''' Checks the configuration without writing it. False keeps the user on the step. It first
    ''' checks that connection strings exist and form well-formed XML; on a parse failure, Yes
    ''' returns False and No continues. Then it offers to enable the role manager and checks the
    ''' default provider and its connection string, asking at each problem whether to go on.
    ''' </summary>
    Private Function UpdateRoleManager() As Boolean

        '<roleManager enabled="true" defaultProvider="WebAutoStore">
        '  <providers>
        '    <add name="WebAutoStore"
        '         type="System.Web.Security.AuthorizationStoreRoleProvider, System.Web, Version=2.0.0.0, Culture=neutral, publicKeyToken=b03f5f7f11d50a3a, version=2.0"
        '         connectionStringName="AzManConnectionString"
        '         applicationName="/WebSite2" />
        '  </providers>
        '</roleManager>

        If rolesConnectionStrings.Count = 0 Then
            MessageBox.Show("Please add at least one role provider policy store connection string.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Dim msg As String
        msg = "<connectionStrings> "
        For Each s1 As RoleConnString In rolesConnectionStrings
            msg = msg & Environment.NewLine & s1.GetCompoundString
        Next
        msg = msg & Environment.NewLine & " </connectionStrings>"
        Dim xml As New System.Xml.XmlDocument
        Try
            xml.LoadXml(msg)
        Catch ex As Exception

            If MessageBox.Show("Your role manager’s connection strings are improperly configured and could not be added to your application’s Web.config file. Do you wish to change the role manager connection strings?", "Configuration Error.", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                Return False
            End If
            Return True
        End Try

        ' Only the exact value "false" prompts. An empty enabled attribute is left as it is.
        If roleManager.enabled = falseValue Then
            If MessageBox.Show("Role manager is currently disabled. Would you like to enable it?", "Role manager is disabled", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                roleManager.enabled = trueValue
            End If
        End If

        'If No default role provider has been selected
        If roleManager.defaultProvider = "" Then
            If MessageBox.Show("No default role provider has been selected.  The Authorization Manager cannot be used without a default role provider." & _
                Environment.NewLine & Environment.NewLine & "Please select a default role provider before proceeding.  Do you wish to proceed?", "No Default Role Provider", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                Return False
            End If
            Return True
        End If

        'If Default Role Provider name doesn't match any Provider, throw an error for the user
        'to Set any role provider as default.
        If roleManager.providers.Count = 0 OrElse roleManager.defaultProvider <> roleManager.providers(0).name Then
            If MessageBox.Show("The default role provider name does not match any role provider. The Authorization Manager cannot be used without a default role provider." & Environment.NewLine & Environment.NewLine & _
                    " Please set any role provider as Default before proceeding. Do you wish to proceed?", "Configuration Error", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                Return False
            End If
            Return True
        End If

        'Check here if default provider has a valid connectionstring name
        Dim db As List(Of RoleConnString) = rolesConnectionStrings
        Dim valid As Boolean = False
        If roleManager.providers.Count > 0 Then
            For Each connstringname As RoleConnString In db
                If connstringname.name = roleManager.providers(0).connectionStringName Then
                    valid = True
                End If
            Next
        End If
        ' valid stays False when providers(0).connectionStringName matches no entry name. Raw
        ' entries with an empty name only match an empty connectionStringName.
        If valid = False Then
            If MessageBox.Show("The default role provider does not have a connection string or the role provider’s connection string is invalid.  Please configure connection string and role provider before proceeding. Do you wish to proceed?", "Configuration Error", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes roleManager, then connectionStrings, saving after each. A failure in the second part
    ''' leaves the first already saved.
    ''' </summary>
    Friend Function UpdateConnection() As Boolean
        Dim config As New WebConfigSettings(False)
        If config Is Nothing Then
            MessageBox.Show("Your application’s Web.config file could not be updated.", "File Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        _isListUpdating = True
        Dim x As New System.Xml.XmlDocument
        Try
            ' An empty default with an empty enabled value writes a bare <roleManager />, which drops
            ' all providers and cookie settings.
            If roleManager.defaultProvider = "" And roleManager.enabled = "" Then
                x.LoadXml("<roleManager />")
            Else
                ' The generated text is parsed first, so only well-formed XML ever reaches
                ' SetSystemElement.
                x.LoadXml(roleManager.GetCompoundString())
            End If
        Catch ex As Exception
            ' Yes returns False so the user stays to fix it. No returns True and the wizard
            ' continues with neither element written.
            If MessageBox.Show("Your role manager improperly configured and could not be added to your application’s Web.config file. Do you wish to change the role manager configuration?", "Configuration Error.", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                Return False
            End If
            Return True
        End Try
        ' DocumentElement is the parsed roleManager node that SetSystemElement receives.
        Dim xn As System.Xml.XmlNode = x.DocumentElement
        If Not config.SetSystemElement("roleManager", xn) Then
            MessageBox.Show("Your application’s Web.config file could not be updated.", "File Access Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' roleManager is saved before the connection strings are built.
        config.Save(False)
        'Write out connection strings
        Dim msg As String
        ' Every entry is included, notAzManString and raw ones too, so connection strings read
        ' from the file but hidden from the list are written back.
        msg = "<connectionStrings> "
        For Each s1 As RoleConnString In rolesConnectionStrings
            msg = msg & Environment.NewLine & s1.GetCompoundString
        Next
        msg = msg & Environment.NewLine & " </connectionStrings>"
        Dim xml As New System.Xml.XmlDocument
        Try
            xml.LoadXml(msg)
        Catch ex As Exception
            ' A parse failure here returns False without a message, and roleManager is already
            ' saved at this point.
            _isListUpdating = False
            Return False
        End Try

        Dim connectionStringsNode As System.Xml.XmlNode = xml.DocumentElement
        ' The parsed connectionStrings node is handed to the configuration as a whole, made of
        ' exactly the entries in rolesConnectionStrings.
        If Not config.SetConfigurationElement("connectionStrings", connectionStringsNode) Then
            _isListUpdating = False
            Return False
        End If
        config.Save(False)
        _isListUpdating = False
        Return True
    End Function

#End Region

#Region "Unused functions and variables"

    Private Sub RoleManagerConfigStep_ShowStep(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs) Handles MyBase.ShowStep

    End Sub

#End Region

    Private Sub roleInfoTipDomain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the tuning dialog modally; no value is read back from it here.
    ''' </summary>
    Private Sub btnPerformanceTuning_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPerformanceTuning.Click
        Dim frmConfigureRoleProvider As New ConfigureRoleProvider
        frmConfigureRoleProvider.ShowDialog()
    End Sub

    ''' <summary>
    ''' Enables the provider buttons exactly when the provider list has items. The Add button is
    ''' never touched, which is why MyInit calls DisableAll again afterwards.
    ''' </summary>
    Private Sub GreyOutButtons()
        If Me.lbxRoleProviders.Items.Count = 0 Then
            Me.btnDefaultProvider.Enabled = False
            Me.btnDeleteRoleProvider.Enabled = False
            Me.btnEditRoleProvider.Enabled = False
            Me.btnPerformanceTuning.Enabled = False
            Me.btnAddProvider.Focus()
        Else
            Me.btnDefaultProvider.Enabled = True
            Me.btnDeleteRoleProvider.Enabled = True
            Me.btnEditRoleProvider.Enabled = True
            Me.btnPerformanceTuning.Enabled = True
        End If
    End Sub

#Region "Role Connection Strings"

    ''' <summary>
    ''' Used case-sensitively against compound strings in btnAddRole, and case-insensitively in
    ''' ValidateConnectionString.
    ''' </summary>
    Private Const filePrefix As String = "msxml"
    ''' <summary>
    ''' Shared, so once the user answers Yes in RolesInit, no instance asks again. Answering No
    ''' leaves it True.
    ''' </summary>
    Private Shared _toAsk As Boolean = True
    ''' <summary>
    ''' Passed to the connection string dialog. After each addition, it is True exactly when the new
    ''' entry's text contains "msxml".
    ''' </summary>
    Private isFileStoreDefault As Boolean = True
    ''' <summary>
    ''' The dialog's Shared connString is cleared first, so an empty name afterwards means nothing
    ''' was added. A copy goes into the Shared list, and its compound text becomes the list item.
    ''' </summary>
    Private Sub btnAddRole_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRole.Click
        AddRolesConnectionStrings.isEditMode = False
        AddRolesConnectionStrings.connString.Clear()
        Dim addStringsform As New AddRolesConnectionStrings(Me.isFileStoreDefault)
        addStringsform.ShowDialog()
        ' The check reads the Shared object after the dialog has closed.
        If Not AddRolesConnectionStrings.connString.name = "" Then
            Dim rcString As New RoleConnString
            rcString.Equals(AddRolesConnectionStrings.connString)
            rolesConnectionStrings.Add(rcString)
            Me.lbxRoleProviderConnectionStrings.Items.Add(rcString.GetCompoundString)
            ' The check uses the whole compound text, so "msxml" anywhere, including in the name,
            ' counts.
            If rcString.GetCompoundString.IndexOf(filePrefix) <> -1 Then
                isFileStoreDefault = True
            Else
                isFileStoreDefault = False
            End If
        End If
        If lbxRoleProviderConnectionStrings.Items.Count = 0 Then
            GreyOutRoleButtons(True)
        Else
            GreyOutRoleButtons(False)
        End If
    End Sub

    ''' <summary>
    ''' List positions cannot be used, because notAzManString entries are hidden from the list box
    ''' and shift the indices. The entry is found instead by matching the selected text with each
    ''' entry's compound string, with or without the edit suffix, and the first match wins.
    ''' </summary>
    Private Sub btnEditRole_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditRole.Click
        Dim selItemIndex As Integer = -1
        If Not Me.lbxRoleProviderConnectionStrings.SelectedItems.Count = 1 Then
            Exit Sub
        End If
        ' Example: a hidden non-policy-store entry at index 0 and a visible entry at index 1
        ' appear as list item 0, and the text match finds index 1.
        For i As Integer = 0 To rolesConnectionStrings.Count - 1
            If lbxRoleProviderConnectionStrings.SelectedItem.ToString = rolesConnectionStrings(i).GetCompoundString OrElse lbxRoleProviderConnectionStrings.SelectedItem.ToString = rolesConnectionStrings(i).GetCompoundString & providerToEdit Then
                selItemIndex = i
                Exit For
            End If
        Next
        If selItemIndex < 0 Then
            Exit Sub
        End If

        AddRolesConnectionStrings.isEditMode = True
        AddRolesConnectionStrings.connString.Equals(rolesConnectionStrings(selItemIndex))
        Dim addStringsform As New AddRolesConnectionStrings(Me.isFileStoreDefault)
        addStringsform.ShowDialog()
        If Not AddRolesConnectionStrings.connString.name = "" Then
            Dim str As String = AddRolesConnectionStrings.connString.GetCompoundString
            ' The new text has no providerToEdit suffix, so a fixed entry loses its marker here.
            Me.lbxRoleProviderConnectionStrings.Items(lbxRoleProviderConnectionStrings.SelectedIndex) = str
            rolesConnectionStrings(selItemIndex).Equals(AddRolesConnectionStrings.connString)
        End If

        If lbxRoleProviderConnectionStrings.Items.Count = 0 Then
            GreyOutRoleButtons(True)
        Else
            GreyOutRoleButtons(False)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same text match as editing. Exit For follows Remove directly, so the enumeration
    ''' never moves over the changed list. The list item is removed even when no entry matched.
    ''' </summary>
    Private Sub btnDeleteRole_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteRole.Click
        Dim FoundOne As Boolean = False
        If Me.lbxRoleProviderConnectionStrings.SelectedIndices.Count = 1 Then
            Dim selItemIndex As Integer = lbxRoleProviderConnectionStrings.SelectedIndex
            ' Only the first matching entry is removed, even if two entries render the same text.
            For Each cString As RoleConnString In rolesConnectionStrings
                If lbxRoleProviderConnectionStrings.SelectedItem.ToString = cString.GetCompoundString OrElse lbxRoleProviderConnectionStrings.SelectedItem.ToString = cString.GetCompoundString & providerToEdit Then
                    rolesConnectionStrings.Remove(cString)
                    Exit For
                End If
            Next
            ' Then the same index, or the one before it if the last item was removed, is
            ' reselected.
            Me.lbxRoleProviderConnectionStrings.Items.RemoveAt(selItemIndex)
            If Me.lbxRoleProviderConnectionStrings.Items.Count = 0 Then
                GreyOutRoleButtons(True)
            Else
                GreyOutRoleButtons(False)
                If lbxRoleProviderConnectionStrings.Items.Count > selItemIndex Then
                    lbxRoleProviderConnectionStrings.SetSelected(selItemIndex, True)
                Else
                    lbxRoleProviderConnectionStrings.SetSelected(selItemIndex - 1, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' therewasnothing is always True, so True disables edit and delete and focuses Add, while
    ''' False enables them and focuses the list.
    ''' </summary>
    Private Sub GreyOutRoleButtons(ByVal toGreyOut As Boolean)
        Dim therewasnothing As Boolean = True
        If toGreyOut = False Then
            btnEditRole.Enabled = True
            btnDeleteRole.Enabled = True
            lbxRoleProviderConnectionStrings.Focus()
        ElseIf toGreyOut = therewasnothing Then
            btnEditRole.Enabled = False
            btnDeleteRole.Enabled = False
            btnAddRole.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Loads connection strings from Web.config only while the Shared list is empty, keeping the
    ''' first entry for each name. If any raw entry that is not marked as non-policy-store was
    ''' added, the user is asked once per process whether to fix them. The list box is then rebuilt.
    ''' </summary>
    Private Sub RolesInit()
        Dim showingEditNoteAtStart As Boolean = False
        ' Entries with the same name are dropped, so several raw entries with an empty name
        ' collapse into the first.
        If rolesConnectionStrings.Count = 0 Then
            Dim initialCStrings As List(Of RoleConnString) = GetRolesConnectionStrings()
            For Each cString As RoleConnString In initialCStrings
                Dim foundIt As Boolean = False
                For Each existingcString As RoleConnString In rolesConnectionStrings
                    If existingcString.name = cString.name Then
                        foundIt = True
                        Exit For
                    End If
                Next
                If foundIt = False Then
                    rolesConnectionStrings.Add(cString)
                    If cString.doNotReconstruct AndAlso Not cString.notAzManString Then
                        showingEditNoteAtStart = True
                    End If
                End If
            Next

        End If
        ' The question is asked only when loading found a raw entry, so a list that was already
        ' filled never prompts.
        If showingEditNoteAtStart And _toAsk Then
            If MessageBox.Show("One or more role providers connection strings in your application’s Web.config file are incorrectly configured.  Do you want to configure these role providers connection strings?", "Role Provider Connection String Configuration Error", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                _showToEditNote = True
                _toAsk = False
            End If
        End If
        ' Layout is suspended while the list is rebuilt item by item.
        Me.SuspendLayout()
        Me.lbxRoleProviderConnectionStrings.Items.Clear()
        For Each cString As RoleConnString In rolesConnectionStrings
            ' Non-policy-store entries stay in the Shared list but never appear in the list box.
            If Not cString.notAzManString Then
                If _showToEditNote And cString.doNotReconstruct Then
                    Me.lbxRoleProviderConnectionStrings.Items.Add(cString.GetCompoundString & providerToEdit)
                Else
                    Me.lbxRoleProviderConnectionStrings.Items.Add(cString.GetCompoundString)
                End If
            End If
        Next
        Me.ResumeLayout()
        Me.lbxRoleProviderConnectionStrings.HorizontalScrollbar = True
        If lbxRoleProviderConnectionStrings.Items.Count = 0 Then
            GreyOutRoleButtons(True)
        Else
            GreyOutRoleButtons(False)
        End If
    End Sub

    ''' <summary>
    ''' Returns one entry for each child of connectionStrings that ParseConnectionString accepts.
    ''' Duplicate names are filtered later by RolesInit's name comparison.
    ''' </summary>
    Friend Shared Function GetRolesConnectionStrings() As List(Of RoleConnString)

        Dim config As New WebConfigSettings(False)
        Dim connStringsElement As System.Xml.XmlNode
        Dim connString As RoleConnString
        Dim roleConnectionStrings As New List(Of RoleConnString)

        ' When the element is missing, the list comes back empty.
        connStringsElement = config.GetConfigurationElement("connectionStrings")
        If Not connStringsElement Is Nothing Then
            Dim fullString As String
            Dim ch As System.Xml.XmlNode
            ' Every child node is parsed, including clear or remove entries, which produce raw
            ' entries as traced in ParseConnectionString.
            For Each ch In connStringsElement.ChildNodes
                fullString = ch.OuterXml.ToString
                connString = ParseConnectionString(fullString)
                ' Nothing is returned for empty text or when parsing throws, so that child is
                ' skipped.
                If Not connString Is Nothing AndAlso Not roleConnectionStrings.Contains(connString) Then
                    roleConnectionStrings.Add(connString)
                End If
            Next
        End If
        Return roleConnectionStrings
    End Function

    ''' <summary>
    ''' Returns True only when the value contains "msxml" or "msldap", in any case. Values
    ''' containing "database=" or "datasource=" once spaces are removed return False and stay
    ''' unchanged. Anything else returns False and is overwritten with notFound through ByRef.
    ''' </summary>
    Private Shared Function ValidateConnectionString(ByRef connStringValue As String) As Boolean
        If (connStringValue Is Nothing OrElse connStringValue = "" OrElse connStringValue.Trim() = "") Then
            Return False
        End If
        If connStringValue = notFound Then
            Return False
        End If
        Dim originalConnString As String
        Dim index As Integer = -1
        index = connStringValue.ToLowerInvariant().IndexOf(filePrefix)
        If index < 0 Then
            index = connStringValue.ToLowerInvariant().IndexOf("msldap")
        End If
        If index >= 0 Then
            Return True
        End If
        ' Spaces are removed, so "Data Source=." becomes "datasource=." and matches below.
        originalConnString = connStringValue.Replace(" ", "").ToLowerInvariant()
        index = originalConnString.IndexOf("database=")
        If index >= 0 Then
            Return False
        End If
        index = originalConnString.IndexOf("datasource=")
        If index >= 0 Then
            Return False
        End If
        ' Rewriting the value to notFound sends the caller into its raw-entry branch instead of
        ' the non-policy-store branch.
        connStringValue = notFound
        Return False
    End Function

    ''' <summary>
    ''' Produces one of three kinds of entry: valid policy store, raw entry needing edits, or hidden
    ''' non-policy-store string. Example: &lt;clear /&gt; has neither attribute, so it becomes a raw
    ''' entry with an empty name that is not hidden, and RolesInit counts it as needing edits.
    ''' </summary>
    Friend Shared Function ParseConnectionString(ByVal cString As String) As RoleConnString
        Try
            'This function is used to parse connectionstring name and connectionstring itself 
            'and populate a RoleConnString object. It itself returns a RoleConnString object
            'at success. At failure, it returns nothing.
            If cString Is Nothing OrElse cString = "" Then
                Return Nothing
            Else
                Dim rcString As New RoleConnString
                Dim index As Integer = 0
                ' When the name is missing, the raw text is kept for now. A valid connection
                ' string below replaces the empty name with the default name.
                Dim prsdString As String = GetValue("name", cString)
                If Not prsdString = notFound Then
                    rcString.name = prsdString
                Else
                    rcString.name = ""
                    rcString.doNotReconstruct = True
                    rcString.compoundString = cString
                End If
                prsdString = GetValue("connectionString", cString)
                ' A valid store string clears doNotReconstruct, even if a missing name set it
                ' above, so the entry is rebuilt from its fields.
                If ValidateConnectionString(prsdString) Then
                    rcString.cString = prsdString
                    rcString.notAzManString = False
                    rcString.doNotReconstruct = False
                    ' This falls back to the name a fresh RoleConnString starts with.
                    If GetValue("name", cString) = notFound Then
                        rcString.name = New RoleConnString().name
                    End If
                ElseIf prsdString = notFound Then
                    ' This covers a missing attribute and any unrecognised value that
                    ' ValidateConnectionString changed to notFound. The entry is kept raw and
                    ' shown in the list for editing.
                    rcString.doNotReconstruct = True
                    rcString.compoundString = cString
                    rcString.notAzManString = False
                Else
                    ' Connection strings with database= or datasource= are kept raw and hidden
                    ' from the list, but they are still written back.
                    rcString.notAzManString = True
                    rcString.doNotReconstruct = True
                    rcString.compoundString = cString
                End If
                Return rcString
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
