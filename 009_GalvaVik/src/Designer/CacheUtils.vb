Imports System.Collections.Generic
Imports System.Resources
Imports System.Xml

Imports BaseClasses.Utils

Namespace Designer

    ''' <summary>
    ''' The designer's caches in one place: files and component definitions (kept by
    ''' CacheUtilsCommon and CacheUtilsCdf), parsed layouts, table definition loaders, table
    ''' definitions while a build runs, panel types by style and the application's resx resources.
    ''' </summary>
    Friend NotInheritable Class CacheUtils

        Private Sub New()
        End Sub

        Private Shared ReadOnly Lock As New Object()
        Private Shared _layouts As New Dictionary(Of String, LayoutDefinitionCache.CacheEntry)(StringComparer.OrdinalIgnoreCase)
        Private Shared _loaders As New Dictionary(Of String, TableDefinitionLoader)(StringComparer.OrdinalIgnoreCase)
        Private Shared _dataAccessBuilderData As New Dictionary(Of String, DataAccessBuilder.CacheEntry)(StringComparer.OrdinalIgnoreCase)
        Private Shared _panelTypes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private Shared _tableDefinitions As Dictionary(Of String, SchemaManagement.XmlTableDefinition)
        Private Shared _resxManager As ResxFileResourceManager
        Private Shared _enabledCachingForBuild As Boolean
        Private Shared _enabledTableDefCaching As Boolean

        ''' <summary>
        ''' On while a build, compile or regeneration runs: loaders and per-table data are kept for
        ''' the run. Switching it either way drops them, so the next run reads the files again.
        ''' </summary>
        Friend Shared Property EnabledCachingForBuild() As Boolean
            Get
                Return _enabledCachingForBuild
            End Get
            Set(ByVal value As Boolean)
                SyncLock Lock
                    _enabledCachingForBuild = value
                    _loaders.Clear()
                    _dataAccessBuilderData.Clear()
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' On while an application is opened: the table definitions of its data access folder are
        ''' read once and shared through CachedTableDefinitions. Switching it drops them.
        ''' </summary>
        Friend Shared Property EnabledTableDefCaching() As Boolean
            Get
                Return _enabledTableDefCaching
            End Get
            Set(ByVal value As Boolean)
                SyncLock Lock
                    _enabledTableDefCaching = value
                    _tableDefinitions = Nothing
                End SyncLock
            End Set
        End Property

        Friend Shared ReadOnly Property CachedTableDefinitions() As Dictionary(Of String, SchemaManagement.XmlTableDefinition)
            Get
                SyncLock Lock
                    If _tableDefinitions Is Nothing Then
                        _tableDefinitions = ApplicationFunctions.GetTableDefinitionsFromFileSystem(False)
                    End If
                    Return _tableDefinitions
                End SyncLock
            End Get
        End Property

#Region "Files and component definitions"
        Friend Shared Function GetFile(ByVal filePath As String) As String
            Return CacheUtilsCommon.GetFile(filePath)
        End Function

        Friend Shared Sub RemoveFile(ByVal filePath As String)
            CacheUtilsCommon.RemoveFile(filePath)
        End Sub

        Friend Shared Function GetXmlDocument(ByVal xmlString As String, ByVal bGetClonedNode As Boolean) As XmlDocument
            Return CacheUtilsCommon.GetXmlDocument(xmlString, bGetClonedNode)
        End Function

        Friend Shared Function GetComponentDefinition(ByVal filePath As String) As Cdf.ComponentDefinition
            Return CacheUtilsCdf.GetComponentDefinition(filePath)
        End Function

        ''' <summary>A definition read from the file and not cached: the caller may change it freely.</summary>
        Friend Shared Function CreateComponentDefinition(ByVal filePath As String) As Cdf.ComponentDefinition
            Return New Cdf.ComponentDefinition(filePath)
        End Function

        Friend Shared Sub RemoveComponentDefinition(ByVal filePath As String)
            CacheUtilsCdf.RemoveComponentDefinition(filePath)
        End Sub
#End Region

#Region "Layouts"
        ''' <summary>
        ''' The parsed layout file: parsed on first use and again whenever the file's write time
        ''' differs from the one it was parsed at.
        ''' </summary>
        Friend Shared Function GetLayoutDefinition(ByVal layoutPath As String) As LayoutDefinitionCache.CacheEntry
            SyncLock Lock
                Dim entry As LayoutDefinitionCache.CacheEntry = Nothing
                If _layouts.TryGetValue(layoutPath, entry) AndAlso entry.IsValid(layoutPath) Then
                    Return entry
                End If
                Dim root As ImlParser.LanrodexRootElement = New ImlParser.FastImlParser().ParseFile(layoutPath)
                Dim dom As XmlElement = New ImlParser.LanrodexXmlSerializer().Visit(root)
                If entry Is Nothing Then
                    entry = New LayoutDefinitionCache.CacheEntry(layoutPath, root, dom)
                    _layouts(layoutPath) = entry
                Else
                    entry.Invalidate(layoutPath, root, dom)
                    entry.ResetCount()
                End If
                Return entry
            End SyncLock
        End Function

        Friend Shared Sub RemoveLayoutDefinition(ByVal layoutPath As String)
            SyncLock Lock
                _layouts.Remove(layoutPath)
            End SyncLock
            CacheUtilsCommon.RemoveFile(layoutPath)
        End Sub
#End Region

#Region "Tables"
        ''' <summary>
        ''' The loader of the named set of table definitions. While a build runs one loader is kept
        ''' per name, so each table is read once a build; otherwise every call gets a fresh loader.
        ''' </summary>
        Friend Shared Function GetTableDefinitionLoader(ByVal name As String) As TableDefinitionLoader
            SyncLock Lock
                Dim loader As TableDefinitionLoader = Nothing
                If _loaders.TryGetValue(name, loader) Then
                    Return loader
                End If
                loader = New TableDefinitionLoader()
                If EnabledCachingForBuild Then
                    _loaders(name) = loader
                End If
                Return loader
            End SyncLock
        End Function

        Friend Shared Sub RemoveTableDefinitionLoader(ByVal name As String)
            SyncLock Lock
                _loaders.Remove(name)
                _dataAccessBuilderData.Clear()
            End SyncLock
        End Sub

        ''' <summary>The linked definition of a table, kept for the build like the loaders.</summary>
        Friend Shared Function GetDataAccessBuilderData(ByVal tableName As String) As DataAccessBuilder.CacheEntry
            SyncLock Lock
                Dim entry As DataAccessBuilder.CacheEntry = Nothing
                If _dataAccessBuilderData.TryGetValue(tableName, entry) Then
                    Return entry
                End If
                entry = New DataAccessBuilder.CacheEntry(SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName))
                If EnabledCachingForBuild Then
                    _dataAccessBuilderData(tableName) = entry
                End If
                Return entry
            End SyncLock
        End Function
#End Region

        ''' <summary>The panel type ("Show Gallery", "Edit Multiple Records"…) of the theme's panel template of this style.</summary>
        Friend Shared Function GetPanelType(ByVal panelStyle As String) As String
            If String.IsNullOrEmpty(panelStyle) Then
                Return ""
            End If
            SyncLock Lock
                Dim panelType As String = Nothing
                If Not _panelTypes.TryGetValue(panelStyle, panelType) Then
                    Dim template As PanelTemplate = PanelTemplateManager.GetTemplateByRelativePath(panelStyle)
                    panelType = ""
                    If template IsNot Nothing AndAlso template.PanelType IsNot Nothing Then
                        panelType = template.PanelType
                    End If
                    _panelTypes(panelStyle) = panelType
                End If
                Return panelType
            End SyncLock
        End Function

        ''' <summary>
        ''' The resources of the open application: its App_GlobalResources\&lt;name&gt;.&lt;culture&gt;.resx
        ''' files, one set per culture. A new manager is made when another application is opened.
        ''' </summary>
        Friend Shared Function GetResxResourceManagerForCurrentApp() As ResourceManager
            SyncLock Lock
                Dim folder As String = Globalization.ResxManager.GetResourceFolder()
                Dim appName As String = ApplicationFunctions.GetApplicationName()
                If _resxManager Is Nothing OrElse _resxManager.Folder <> folder OrElse _resxManager.AppName <> appName Then
                    _resxManager = New ResxFileResourceManager(folder, appName)
                End If
                Return _resxManager
            End SyncLock
        End Function

        ''' <summary>Drops every cached file, definition, layout, loader, panel type and resource set.</summary>
        Friend Shared Sub Flush()
            SyncLock Lock
                _layouts.Clear()
                _loaders.Clear()
                _dataAccessBuilderData.Clear()
                _panelTypes.Clear()
                _tableDefinitions = Nothing
                If _resxManager IsNot Nothing Then
                    _resxManager.ReleaseAllResources()
                    _resxManager = Nothing
                End If
            End SyncLock
            CacheUtilsCommon.Flush()
            CacheUtilsCdf.Flush()
        End Sub

        ''' <summary>Reads the resource set of a culture from &lt;folder&gt;\&lt;appName&gt;.&lt;culture&gt;.resx.</summary>
        Private Class ResxFileResourceManager
            Inherits ResourceManager

            Friend ReadOnly Folder As String
            Friend ReadOnly AppName As String
            Private ReadOnly _sets As New Dictionary(Of String, ResourceSet)

            Friend Sub New(ByVal folder As String, ByVal appName As String)
                Me.Folder = folder
                Me.AppName = appName
            End Sub

            Protected Overrides Function InternalGetResourceSet(ByVal culture As System.Globalization.CultureInfo, ByVal createIfNotExists As Boolean, ByVal tryParents As Boolean) As ResourceSet
                Dim c As System.Globalization.CultureInfo = culture
                SyncLock _sets
                    Do
                        Dim resSet As ResourceSet = Nothing
                        If Not _sets.TryGetValue(c.Name, resSet) Then
                            Dim path As String = System.IO.Path.Combine(Folder, AppName & If(c.Name = "", "", "." & c.Name) & ".resx")
                            If Folder <> "" AndAlso System.IO.File.Exists(path) Then
                                resSet = New ResXResourceSet(path)
                                _sets(c.Name) = resSet
                            End If
                        End If
                        If resSet IsNot Nothing OrElse Not tryParents OrElse c.Equals(System.Globalization.CultureInfo.InvariantCulture) Then
                            Return resSet
                        End If
                        c = c.Parent
                    Loop
                End SyncLock
            End Function

            Public Overrides Sub ReleaseAllResources()
                SyncLock _sets
                    For Each resSet As ResourceSet In _sets.Values
                        resSet.Close()
                    Next
                    _sets.Clear()
                End SyncLock
            End Sub
        End Class

    End Class

End Namespace
