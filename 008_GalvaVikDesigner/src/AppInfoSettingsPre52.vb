Imports System.IO
Imports System.Xml

''' <summary>
''' The settings file of an application made before 5.2: an AppInfo.xml whose root holds every
''' option as a child element (name and text), read once to carry the options into the new
''' settings.
''' </summary>
Public Class AppInfoSettingsPre52

    Private ReadOnly _doc As XmlDocument

    Private Sub New(ByVal doc As XmlDocument)
        _doc = doc
    End Sub

    ''' <summary>
    ''' Reads the AppInfo.xml of the application in appPath (the copy in Source first). A folder
    ''' without one gives settings with no options. Reading never writes, whatever
    ''' canOverwriteReadOnlyFiles says.
    ''' </summary>
    Public Shared Function GetApplicationSettings(ByVal appPath As String, ByVal canOverwriteReadOnlyFiles As Boolean) As AppInfoSettingsPre52
        Dim fileName As String = AppInfoSettings.GetFilePath(appPath)
        If Not File.Exists(fileName) Then Return New AppInfoSettingsPre52(Nothing)
        Dim doc As New XmlDocument()
        doc.XmlResolver = Nothing
        doc.Load(fileName)
        Return New AppInfoSettingsPre52(doc)
    End Function

    ''' <summary>
    ''' The settings of the application folder in the session.
    ''' </summary>
    Public Shared Function GetApplicationSettings() As AppInfoSettingsPre52
        Return GetApplicationSettings(SharedUtils.GetApplicationDirectory(), False)
    End Function

    ''' <summary>
    ''' The options, one element each; Nothing when there is no file.
    ''' </summary>
    Public Function GetNodes() As XmlNodeList
        If _doc Is Nothing OrElse _doc.DocumentElement Is Nothing Then Return Nothing
        Return _doc.DocumentElement.SelectNodes("*")
    End Function

    ''' <summary>
    ''' The designer version that saved the file; Nothing when it names none.
    ''' </summary>
    Public ReadOnly Property Version() As Version
        Get
            Dim nodes As XmlNodeList = GetNodes()
            If nodes Is Nothing Then Return Nothing
            Dim v As Version = Nothing
            For Each node As XmlNode In nodes
                If node.Name = AppInfoConstants.o_Version AndAlso System.Version.TryParse(node.InnerText, v) Then Return v
            Next
            Return Nothing
        End Get
    End Property

End Class
