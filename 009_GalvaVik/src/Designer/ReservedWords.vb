' Loads reserved-word definitions from two XML files into one shared, lazily built instance, and
' turns names into final names using mappings, prefixes and suffixes. The Instance property builds
' the object once. The private constructor resolves the two file paths, then ParseXML reads the
' designer file followed by the application file, so the second can override global values and
' same-named words. Single values come through GetXMLElement and Word entries through
' CreateOrUpdateWordsList, all kept in one Hashtable keyed by upper-cased name. GetFinalName and
' IsReserved read that table, and RefreshList drops the instance so the next Instance call reloads
' both files.
#Region "Imports statements"

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Web.UI
Imports System.Xml
Imports System.IO
Imports BaseClasses.Resources
Imports BaseClasses.Utils

#End Region

Namespace Designer

Class ReservedWords

#Region "Properties"

    ''' <summary>
    ''' Keys are invariant upper-cased word names and values are Word objects, so lookups ignore
    ''' case.
    ''' </summary>
    Private _wordsList As Hashtable
    Friend Property WordList() As Hashtable
        Get
            Return _wordsList
        End Get
        Set(ByVal value As Hashtable)
            _wordsList = value
        End Set
    End Property
    Friend Shared ReadOnly Property Instance() As ReservedWords
        Get
            ' Double-checked lock: the outer test avoids locking once the instance is built, and
            ' the inner test stops two threads that both saw Nothing from parsing twice.
            If _instance Is Nothing Then
                SyncLock GetType(ReservedWords)
                    If _instance Is Nothing Then
                        Dim inst As New ReservedWords()
                        inst.ParseXML()
                        ' The barrier keeps the writes done by ParseXML ahead of publishing the
                        ' reference, so a thread that skips the lock never sees a half-filled
                        ' list.
                        Threading.Thread.MemoryBarrier()
                        _instance = inst
                    End If
                End SyncLock
            End If

            Return _instance
        End Get
    End Property

    Friend Shared ReadOnly ROOT_ELEMENT_NAME As String = "ReservedWords"
    Friend Shared ReadOnly WORD_ELEMENT_NAME As String = "Word"
    Friend Shared ReadOnly GLOBAL_PREFIX_ELEMENT_NAME As String = "GlobalPrefix"
    Friend Shared ReadOnly GLOBAL_SUFFIX_ELEMENT_NAME As String = "GlobalSuffix"

    Private Shared _instance As ReservedWords = Nothing
    Private _globalPrefix As String

    Friend Property GlobalPrefix() As String
        Get
            Return _globalPrefix
        End Get
        Set(ByVal value As String)
            _globalPrefix = value
        End Set
    End Property

    Private _globalSuffix As String
    Friend Property GlobalSuffix() As String
        Get
            Return _globalSuffix
        End Get
        Set(ByVal value As String)
            _globalSuffix = value
        End Set
    End Property

    Private _designerFilePath As String
    Private Property DesignerFilePath() As String
        Get
            Return _designerFilePath
        End Get
        Set(ByVal value As String)
            _designerFilePath = value
        End Set
    End Property

    Private _applicationPath As String
    Friend Property ApplicationPath() As String
        Get
            Return _applicationPath
        End Get
        Set(ByVal value As String)
            _applicationPath = value
        End Set
    End Property

#End Region

    Private Sub New()
        DesignerFilePath = SharedUtils.GetDesignerPath("", "ReservedWords.XML")
        ApplicationPath = SharedUtils.GetApplicationPath("", "ReservedWords.XML", "")
        WordList = New Hashtable
    End Sub

    Friend Sub RefreshList()
        ' Only the shared reference is cleared; the current object keeps its list, and the next
        ' Instance call builds and parses a new one.
        _instance = Nothing
    End Sub

    'Load the XMLList and store it in the list
    Private Sub ParseXML()
        Try
            Dim xmlDoc As XmlDocument
            ' A missing designer file is logged as an error, while a missing application file is
            ' skipped silently.
            If File.Exists(DesignerFilePath) Then
                xmlDoc = New XmlDocument
                xmlDoc.Load(DesignerFilePath)

                GlobalPrefix = GetXMLElement(GLOBAL_PREFIX_ELEMENT_NAME, xmlDoc)
                GlobalSuffix = GetXMLElement(GLOBAL_SUFFIX_ELEMENT_NAME, xmlDoc)

                CreateOrUpdateWordsList(WORD_ELEMENT_NAME, xmlDoc)
            Else
                MiscUtils.LogApplicationEvent(DesignerFilePath & " does not exist", EventLogEntryType.Error, False)
            End If

            If File.Exists(ApplicationPath) Then
                xmlDoc = New XmlDocument
                xmlDoc.Load(ApplicationPath)
                Dim gPre As String = GetXMLElement(GLOBAL_PREFIX_ELEMENT_NAME, xmlDoc)
                Dim gSuf As String = GetXMLElement(GLOBAL_SUFFIX_ELEMENT_NAME, xmlDoc)

                ' An empty or absent global value in the application file keeps the designer value
                ' rather than clearing it.
                If Not gPre.Equals("") Then
                    GlobalPrefix = gPre
                End If

                If Not gSuf.Equals("") Then
                    GlobalSuffix = gSuf
                End If

                CreateOrUpdateWordsList(WORD_ELEMENT_NAME, xmlDoc)
            End If

        Catch ex As Exception
            ' Any failure is logged and swallowed, so the instance is still published with
            ' whatever was loaded before the error.
            MiscUtils.LogApplicationEvent(ex.Message, EventLogEntryType.Error, False)
        End Try
    End Sub

    Private Function GetXMLElement(ByVal elementName As String, ByVal xmlDoc As XmlDocument) As String
        Try
            Dim xnColumnName As XmlNode
            ' Only a direct child of the root matches, e.g. /ReservedWords/GlobalPrefix; "" is
            ' returned when it is absent or on error, which ParseXML treats as no override.
            Dim xpath As String = "/" + ROOT_ELEMENT_NAME + "/" + elementName

            xnColumnName = xmlDoc.SelectSingleNode(xpath)
            If (Not xnColumnName Is Nothing) Then
                Return xnColumnName.InnerText
            End If

            Return ""

        Catch ex As Exception
            MiscUtils.LogApplicationEvent(ex.Message, EventLogEntryType.Error, False)
            Return ""
        End Try
    End Function

    Private Sub CreateOrUpdateWordsList(ByVal elementName As String, ByVal xmlDoc As XmlDocument)
        Try

            Dim groupName As String = "Variable"
            Dim xn As XmlNode
            Dim xnl As XmlNodeList
            Dim i As Integer
            Dim xpath As String

            xpath = "/" & ROOT_ELEMENT_NAME & "/" & elementName
            xnl = xmlDoc.SelectNodes(xpath)

            For i = 0 To xnl.Count - 1
                xn = xnl.Item(i)
                ' A Word without a Name child leaves wordName Nothing, and reading its InnerText
                ' below throws, which ends the loop with the earlier words kept.
                Dim wordName As XmlNode = xn.SelectSingleNode("./Name")
                Dim mapToName As XmlNode = xn.SelectSingleNode("./MapTo")
                Dim localMapTo As String = Nothing
                If (mapToName IsNot Nothing) Then
                    localMapTo = mapToName.InnerText
                End If

                Dim prefixName As XmlNode = xn.SelectSingleNode("./Prefix")
                ' A word without its own Prefix or Suffix keeps Nothing and takes the global value
                ' when its final name is made.
                Dim localPrefix As String = Nothing
                If Not prefixName Is Nothing Then
                    localPrefix = prefixName.InnerText
                End If

                Dim suffixName As XmlNode = xn.SelectSingleNode("./Suffix")
                Dim localSuffix As String = Nothing
                If Not suffixName Is Nothing Then
                    localSuffix = suffixName.InnerText
                End If

                Dim w As New Global.GalvaVik.Word(wordName.InnerText, localMapTo, localPrefix, localSuffix)
                ' Hashtable.Add throws on a duplicate key, so an existing entry is removed first;
                ' this lets the application file replace a designer word of the same name in any
                ' casing.
                If WordList.ContainsKey(StringUtils.InvariantUCase(wordName.InnerText)) Then
                    WordList.Remove(StringUtils.InvariantUCase(wordName.InnerText))
                End If
                WordList.Add(StringUtils.InvariantUCase(wordName.InnerText), w)
            Next

        Catch ex As Exception
            MiscUtils.LogApplicationEvent(ex.Message, EventLogEntryType.Error, False)
        End Try
    End Sub

    Friend Function IsReserved(ByVal wordName As String) As Boolean
        ' The lookup uses the final name, prefix, suffix and mapping included, upper-cased,
        ' against the stored keys.
        If (WordList.ContainsKey(StringUtils.InvariantUCase(Me.GetFinalName(wordName)))) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The prefix and suffix are added to every name, reserved or not: a word's own Prefix and Suffix,
    ''' else the global ones. For example, with global prefix "x" and suffix "_", "class" mapped to
    ''' "Cls" gives "xCls_", and unmapped "Total" gives "xTotal_".
    ''' </summary>
    Friend Function GetFinalName(ByVal wordName As String) As String
        Dim newWordName As String = wordName
        If (WordList.ContainsKey(StringUtils.InvariantUCase(newWordName))) Then
            Dim foundWord As Global.GalvaVik.Word = CType(WordList.Item(StringUtils.InvariantUCase(newWordName)), Global.GalvaVik.Word)
            ' A blank or whitespace-only MapTo keeps the caller's name unchanged.
            If (Not foundWord.MapTo Is Nothing AndAlso foundWord.MapTo.Trim() <> "") Then
                newWordName = foundWord.MapTo
            End If
            ' If picks the global value only when the word's own Prefix or Suffix is Nothing; an
            ' empty element gives "" and suppresses the global one. With global suffix "_" and a
            ' word Prefix of "p", "Name" becomes "pName_".
            Return If(foundWord.Prefix, GlobalPrefix) & newWordName & If(foundWord.Suffix, GlobalSuffix)
        End If
        ' Unlisted names keep the caller's casing, since only the lookup key is upper-cased.
        Return GlobalPrefix & newWordName & GlobalSuffix
    End Function

End Class

End Namespace
