' Loads a list of excluded words from an Exclusions.xml file in the designer folder and hands it
' out as a string array through a single shared, lazily created instance. The first read of
' Instance runs the private constructor, which resolves the file path and then parses the file.
' RefreshList drops the instance so the next Instance read re-reads the file. A missing file or a
' load error is logged as an application event instead of being thrown, and WordList then returns
' Nothing.
Option Strict On

Imports System.Xml

Namespace Designer
    ' Singleton class
    Friend Class IMLExclusions

#Region " Constants "
        ' File and key name constants
        Friend Const EXCLUSIONS_FILE_NAME As String = "Exclusions"
        Friend Const ROOT_ELEMENT_NAME As String = "Exclusions"
        Friend Const WORD_ELEMENT_NAME As String = "Word"
        Friend Const NAME_ELEMENT_NAME As String = "Name"

        Friend Const WORD_COUNT As Integer = 30

#End Region

#Region " Private members "
        Private _wordsList() As String
#End Region

#Region " Private methods "
        ''' <summary>
        ''' Shared, so each new instance overwrites the path when it is created.
        ''' </summary>
        Private Shared _designerFilePath As String
        Private Shared _instance As IMLExclusions = Nothing
        Private Sub New()
            ' The path must be set before ParseXML runs, because ParseXML reads it through the
            ' property.
            DesignerFilePath = SharedUtils.GetDesignerPath("", EXCLUSIONS_FILE_NAME & ".xml")
            ParseXML()
        End Sub
#End Region

#Region " Friend properties "
        Friend ReadOnly Property WordList() As String()
            Get
                Return _wordsList
            End Get
        End Property

        Friend Shared ReadOnly Property Instance() As IMLExclusions
            Get
                If _instance Is Nothing Then
                    _instance = New IMLExclusions
                End If
                Return _instance
            End Get
        End Property

        Private Sub ParseXML()
            Dim wordsList As New ArrayList
            Dim doc As XmlDocument
            Dim rootNode As XmlElement
            Dim node As XmlElement

            Try
                If System.IO.File.Exists(DesignerFilePath) Then
                    doc = New XmlDocument
                    doc.Load(DesignerFilePath)

                    ' Collects every Name element under every Word element, in document order; for
                    ' example, a Word holding Name "a" and Name "b" adds both a and b to the list.
                    For Each rootNode In doc.GetElementsByTagName(WORD_ELEMENT_NAME)
                        For Each node In rootNode.GetElementsByTagName(NAME_ELEMENT_NAME)
                            wordsList.Add(node.InnerText)
                        Next
                    Next
                    ' The array is assigned only after the whole file has parsed, so an exception
                    ' partway through leaves WordList as Nothing.
                    _wordsList = CType(wordsList.ToArray(GetType(String)), String())
                Else
                    BaseClasses.Utils.MiscUtils.LogApplicationEvent(_designerFilePath & " does not exist", EventLogEntryType.Error, False)
                End If
            Catch ex As Exception
                BaseClasses.Utils.MiscUtils.LogApplicationEvent(ex.Message, EventLogEntryType.Error, False)
            Finally
                doc = Nothing
            End Try
        End Sub

        Private Property DesignerFilePath() As String
            Set(ByVal Value As String)
                _designerFilePath = Value
            End Set
            Get
                Return _designerFilePath
            End Get
        End Property

#End Region

#Region " Friend methods "
        ''' <summary>
        ''' Code that still holds the old instance keeps the old list; only later reads of Instance
        ''' see the reloaded file.
        ''' </summary>
        Friend Sub RefreshList()
            _instance = Nothing
        End Sub

#End Region

    End Class

End Namespace
