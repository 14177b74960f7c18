' Supplies the objects a property grid edits for a sitemap menu item: title, description, URL,
' image URL and roles. Each property carries component-model attributes that set its grid label,
' category, help text and editor. Title and Description use TitleComboBox, which fills an editable
' drop-down with braced resource keys starting with "Menu", taken from the current application's
' RESX resources for the designer UI culture. SitemapPropertyGridMobile reuses the base storage
' but hides the image URL from the grid. Every backing field starts as an empty string, so getters
' return "" until something is assigned.
Imports System.Globalization
Imports System.Resources

Namespace Designer
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class SitemapPropertyGrid

    ''' <summary>
    ''' The help texts are constants because attribute arguments must be compile-time constants; the
    ''' grid shows them in its description pane.
    ''' </summary>
    Private Const TITLE_HELP As String = "The text displayed for the menu item. Surround any text retrieved from a RESX file with {}. Ex: {Menu:Add} Categories"
    Private Const DESCRIPTION_HELP As String = "Tool tip displayed for the menu item. Surround any text retrieved from a RESX file with {}. Ex: {Menu:Add} Categories"
    Private Const URL_HELP As String = "The page displayed when the menu item is selected. URLs may be relative or absolute."
    ''' <summary>
    ''' Protected rather than Private so the mobile subclass can reuse the same help text in its
    ''' override's attributes.
    ''' </summary>
    Protected Const IMAGEURL_HELP As String = "The URL of the image displayed for the menu item. Ex: ../Images/MenuTopLevel.gif"
    Private Const ROLES_HELP As String = "A comma separated list of security role IDs or role names. See online help for details."

    Private Const TITLE_DESCRIPTION As String = ""

    ''' <summary>
    ''' The TypeConverter gives this property the TitleComboBox drop-down, and DefaultValue("") lets
    ''' the grid treat an empty title as unmodified and reset it to "".
    ''' </summary>
    <System.ComponentModel.TypeConverter(GetType(TitleComboBox)), _
        System.ComponentModel.Description(TITLE_HELP), _
        System.ComponentModel.DefaultValue(""), _
        System.ComponentModel.DisplayName("Title"), _
        System.ComponentModel.Category("Properties")> _
    Public Property NodeTitle() As String
        Get
            Return _nodeTitle

        End Get
        Set(ByVal Value As String)
            _nodeTitle = Value

        End Set
    End Property

    <System.ComponentModel.TypeConverter(GetType(TitleComboBox)), _
        System.ComponentModel.Description(DESCRIPTION_HELP), _
        System.ComponentModel.DefaultValue(""), _
        System.ComponentModel.DisplayName("Description"), _
         System.ComponentModel.Category("Properties")> _
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property
    <System.ComponentModel.Editor(GetType(URLPropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
       System.ComponentModel.DisplayName("URL"), _
       System.ComponentModel.Category("Properties"), _
       System.ComponentModel.Description(URL_HELP)> _
    Public Property Url() As String
        Get
            Return _url
        End Get
        Set(ByVal Value As String)
            _url = Value
        End Set
    End Property

    ''' <summary>
    ''' Overridable so a subclass can redeclare the property with different attributes while sharing
    ''' _imageurl.
    ''' </summary>
    <System.ComponentModel.Editor(GetType(ImageURLPropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
       System.ComponentModel.DisplayName("ImageURL"), _
       System.ComponentModel.Category("Properties"), _
       System.ComponentModel.Description(IMAGEURL_HELP)> _
    Public Overridable Property Imageurl() As String
        Get
            Return _imageurl
        End Get
        Set(ByVal Value As String)
            _imageurl = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object with an empty-string start, so the grid stores whatever value the roles editor
    ''' hands back rather than forcing a string.
    ''' </summary>
    <System.ComponentModel.Editor(GetType(HierarchicalMenuEditorRoles), GetType(System.Drawing.Design.UITypeEditor)), _
     System.ComponentModel.DisplayName("Roles"), _
     System.ComponentModel.Category("Properties"), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Description(ROLES_HELP)> _
    Public Property Roles() As Object
        Get
            Return _roles
        End Get
        Set(ByVal Value As Object)
            _roles = Value
        End Set
    End Property
    Private _nodeTitle As String = ""
    Private _description As String = ""
    Private _url As String = ""
    ''' <summary>
    ''' Protected so the mobile override reads and writes the same storage as the base property.
    ''' </summary>
    Protected _imageurl As String = ""
    Private _roles As Object = ""

End Class
End Namespace

Namespace Designer

''' <summary>
''' Returning True from GetStandardValuesSupported and False from GetStandardValuesExclusive makes
''' the grid show an editable combo box, so the user can pick a key or type free text such as
''' "{Menu:Add} Categories".
''' </summary>
Class TitleComboBox
    Inherits System.ComponentModel.StringConverter
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Rebuilt on every call, so keys added to the resource file appear the next time the drop-down
    ''' opens.
    ''' </summary>
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Dim titleList As Collections.ArrayList = New Collections.ArrayList()
        titleList = InitializeResourceList(Nothing)
        Return New System.ComponentModel.TypeConverter.StandardValuesCollection(titleList.ToArray())
    End Function

    ''' <summary>
    ''' Reads the culture name stored in session state and fetches the resource set already loaded
    ''' for exactly that culture. It keeps each key beginning with "Menu", wrapped in braces, in the
    ''' set's enumeration order. Any exception is wrapped with the application name and logged as a
    ''' warning instead of being rethrown.
    ''' </summary>
    Private Function InitializeResourceList(ByVal currentValue As Cdf.PassthroughValue) As Collections.ArrayList
        Dim resourceList As Collections.ArrayList
        Try
            resourceList = New Collections.ArrayList()
            Dim currId As String = ""
            Dim sortedList As Collections.SortedList = New Collections.SortedList()

            Dim resXResMgr As ResourceManager = CacheUtils.GetResxResourceManagerForCurrentApp()
            Dim designerUICulture As String = CType(SessionState.Item("DesignerUICulture"), String)
            If designerUICulture Is Nothing Then
                ' A missing culture entry is turned into an exception here so the catch below logs
                ' it with a clear message.
                Throw New ArgumentNullException("SessionState.Item:DesignerUICulture", "Cannot determine current culture: Designer internal error")
            End If
            Dim uiCultureInfo As New CultureInfo(designerUICulture)

            ' Get the resource set for the culture.
            Dim idSet As Resources.ResourceSet = resXResMgr.GetResourceSet(uiCultureInfo, False, False)

            ' Write out the CurrentLanguage first if any.
            Dim defCultureFileName As String = IO.Path.Combine( _
                GalvaVik.Designer.Globalization.ResxManager.GetResourceFolder(), _
                ApplicationFunctions.GetApplicationName() & "." & designerUICulture & ".resx")
            ' GetResourceSet was called with createIfNotExists and tryParents both False, so it
            ' returns only a set already loaded for this exact culture and never falls back to
            ' neutral resources; a Nothing result makes this call throw and lands in the catch.
            Dim idEnumerator As Collections.IDictionaryEnumerator = idSet.GetEnumerator()
            While idEnumerator.MoveNext()

                ' StartsWith is case-sensitive, so a key "Menu:Add" becomes "{Menu:Add}" while
                ' "menu:Add" is skipped.
                If CStr(idEnumerator.Key).StartsWith("Menu") Then
                    currId = "{"
                    currId &= CType(idEnumerator.Key, String)
                    currId &= "}"
                    resourceList.Add(currId)
                    currId = ""
                End If
            End While
            Return resourceList

        Catch e As Exception
            e = New Exception("Error initializing resource list for application " & ApplicationFunctions.GetApplicationName(), e)
            CommonUtils.LogException(e, "", "ResourcePickerDropDownList.InitializeResourceList()", System.Diagnostics.EventLogEntryType.Warning)
        End Try

    End Function

End Class


<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class SitemapPropertyGridMobile

    Inherits SitemapPropertyGrid

    ''' <summary>
    ''' ReadOnly plus Browsable(False) removes the image URL from the mobile grid, while the value
    ''' still lives in the shared _imageurl field.
    ''' </summary>
    <System.ComponentModel.Editor(GetType(ImageURLPropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
       System.ComponentModel.DisplayName("ImageURL"), _
       System.ComponentModel.Category("Properties"), _
       System.ComponentModel.Description(IMAGEURL_HELP), _
       System.ComponentModel.ReadOnly(True), _
       System.ComponentModel.Browsable(False)> _
    Public Overrides Property Imageurl() As String
        Get
            Return _imageurl
        End Get
        Set(ByVal Value As String)
            _imageurl = Value
        End Set
    End Property

End Class
End Namespace
