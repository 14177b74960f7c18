' Parses an XML definition string into an XmlDocument and answers lookups against it: the root's
' DocType, Type and Version attributes, child text found by tag or by InternalName, and child
' elements matched through XPath predicates. The constructor caches the root and its
' ColumnDefinition child, which the root-based getters read, so an empty or Nothing string leaves
' both Nothing and those getters return "" or Nothing. The Find methods wrap their search value
' with ToXPathLiteral, and GetInternalNameByPriority pairs the sorted list from GetAllPriorities
' with positional XPath to list names in priority order.
Imports System
Imports System.Xml
Imports System.Collections

Namespace Data

<CLSCompliant(False)> _
Public Class XmlReader

#Region "Constants"
    Public Const _DEFAULT_ROOT_NAME As String = "XMLDefinition"
    Public Const _DEFAULT_COLUMN_DEFINTION_NAME As String = "ColumnDefinition"
    Public Const _DEFAULT_DATA_DEFINTION_NAME As String = "DataDefinition"
    Public Const _FORM_COLUMN_PREFIX = "COLUMNXML"
    Public Const _FORM_MISC_PREFIX = "MISCXML"

    Public Const _DATA = "Data"
    Public Const _DATA_INTERNAL_NAME = "InternalName"
    Public Const _DATA_PRIORITY = "Priority"
    Public Const _DATA_ATTRIBUTE_UPDATE_RECORDS = "Update"
    Public Const _DATA_ATTRIBUTE_UPDATE_RECORDS_KEY_COLUMN = "UpdateKeyColumn"

    Public Const _GENERATOR = "Generator"
    Public Const _COMPANY = "Base Classes"

    Public Const _XMLVersion = "Version"

    Public Const _DOCTYPE As String = "DocType"
    Public Const _TABLETYPE As String = "Type"

    Public Enum DOCTYPES As Integer
        UI = 0
        TABLE = 1
        DASHBOARD = 2
        APPLICATION = 3
        MENU = 4
    End Enum
#End Region

    Protected adjustment As Integer = 999
    Protected doc As XmlDocument = Nothing
    Protected root As XmlElement = Nothing
    Protected columnDefinition As XmlElement = Nothing

    ''' <summary>
    ''' The argument is XML text, not a path; LoadXml throws on malformed input, so the exception
    ''' leaves the constructor and no reader is created.
    ''' </summary>
    Public Sub New(ByVal definitionString As String)
        Dim fileName As String = definitionString
        doc = New XmlDocument
        If (Not IsNothing(fileName)) AndAlso Not (fileName = "") Then
            doc.LoadXml(fileName)
            ' The root is the document element, so a leading declaration or comment is skipped.
            root = doc.DocumentElement
        End If

        If Not IsNothing(root) Then
            ' Item returns the first child element with this name, or Nothing when the root has
            ' none.
            columnDefinition = root.Item(_DEFAULT_COLUMN_DEFINTION_NAME)
        End If
    End Sub

    Public Function GetDocType() As String
        Dim Type As String = ""
        If Not IsNothing(root) Then
            ' GetAttribute yields "" for a missing attribute, so a root without DocType reads the
            ' same as no root at all.
            Type = root.GetAttribute(_DOCTYPE)
        End If

        Return Type
    End Function

    Public Function GetTableType() As String
        Dim Type As String = ""
        ' Compares against the enum member's name, so only a DocType of exactly "TABLE" qualifies;
        ' when root is Nothing, GetDocType returns "" and GetXMLRoot is never dereferenced.
        If GetDocType() = XmlReader.DOCTYPES.TABLE.ToString Then
            Type = GetXMLRoot.GetAttribute(_TABLETYPE)
        End If

        Return Type
    End Function

    Public Function GetXMLVersion() As String
        Dim version As String = ""
        If Not IsNothing(root) Then
            version = root.GetAttribute(XmlReader._XMLVersion)
        End If

        Return version
    End Function

    Public Function GetXml() As String
        If IsNothing(doc) Then
            Return ""
        Else
            Return doc.InnerXml
        End If
    End Function

    Public Function GetXMLRoot() As XmlElement
        Return root
    End Function

    Public Function GetXMLColumnDefinition() As XmlElement
        Return columnDefinition
    End Function

    ''' <summary>
    ''' rootNode must not be Nothing; it is never reassigned despite ByRef, and the text of its
    ''' first child named tag is returned, or "" if there is none.
    ''' </summary>
    Public Function GetMiscValue(ByRef rootNode As XmlElement, ByVal tag As String) As String
        Dim node As XmlElement
        Dim text As String
        text = ""
        node = CType(rootNode.Item(tag), XmlElement)
        If Not (IsNothing(node)) Then
            text = node.InnerText
        End If

        Return text
    End Function

    Public Function GetDataValue(ByVal rootNode As XmlElement, ByVal tag As String, ByVal internalName As String) As String
        Dim node As XmlElement
        Dim search As String

        ' Selects the first direct child whose InternalName attribute equals internalName.
        search = "./*[@InternalName='" & internalName & "']"

        node = CType(rootNode.SelectSingleNode(search), XmlElement)
        Dim text As String
        text = ""
        If Not (IsNothing(node)) Then
            ' Priority is read as an attribute of the matched element, while any other tag names a
            ' child element whose text is returned, so <Col InternalName="a" Priority="3"> gives
            ' "3" for Priority.
            If tag = XmlReader._DATA_PRIORITY Then
                text = CType(node.GetAttribute(tag), String)
            ElseIf Not (IsNothing(node.Item(tag))) Then
                text = CType(node.Item(tag), XmlElement).InnerText
            End If
        End If

        Return text
    End Function

    Public Function FindColumnByAttribute(ByVal rootNode As XmlElement, ByVal attribute As String, ByVal value As String) As XmlElement
        If Not (IsNothing(rootNode)) Then
            ' The attribute name goes into the expression verbatim and must be a valid XML name;
            ' the first matching direct child is returned, or Nothing.
            Return CType(rootNode.SelectSingleNode("./*[@" & attribute & "=" & ToXPathLiteral(value) & "]"), XmlElement)
        End If
        Return Nothing
    End Function

    Public Function FindColumnsByAttribute(ByVal rootNode As XmlElement, ByVal attribute As String, ByVal value As String) As XmlNodeList
        If Not (IsNothing(rootNode)) Then
            Return rootNode.SelectNodes("./*[@" & attribute & "=" & ToXPathLiteral(value) & "]")
        End If
        Return Nothing
    End Function

    Public Function FindColumnByValue(ByVal rootNode As XmlElement, ByVal tag As String, ByVal value As String) As XmlElement
        If Not (IsNothing(rootNode)) Then
            ' The predicate holds when any child element named tag has text equal to value.
            Return CType(rootNode.SelectSingleNode("./*[" & tag & "=" & ToXPathLiteral(value) & "]"), XmlElement)
        End If
        Return Nothing
    End Function

    Public Function FindColumnsByValue(ByVal rootNode As XmlElement, ByVal tag As String, ByVal value As String) As XmlNodeList
        If Not (IsNothing(rootNode)) Then
            Return rootNode.SelectNodes("./*[" & tag & "=" & ToXPathLiteral(value) & "]")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' XPath 1.0 has no escape for quotes inside a literal, so one quote style is chosen, or concat
    ''' is used when both occur: a'b"c becomes concat('a',"'",'b"c').
    ''' </summary>
    Private Function ToXPathLiteral(ByVal value As String) As String
        If IsNothing(value) Then value = ""
        If value.IndexOf("'"c) < 0 Then Return "'" & value & "'"
        If value.IndexOf(""""c) < 0 Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

    Protected Function GetAllPriorities(ByVal rootNode As XmlElement) As ArrayList
        Dim node As XmlElement
        ' Only direct children carrying a Priority attribute count; CInt throws on a non-numeric
        ' value, and the integers sort numerically, so "10","2" gives 2,10.
        Dim nodes As XmlNodeList = rootNode.SelectNodes("./*[@" & _DATA_PRIORITY & "]")
        Dim count As Integer = nodes.Count
        Dim priorities As New ArrayList(count)
        Dim value As Integer

        For Each node In nodes
            value = CInt(node.GetAttribute(_DATA_PRIORITY))
            priorities.Add(value)
        Next node

        priorities.Sort()

        Return priorities
    End Function

    ''' <summary>
    ''' Returns InternalName values in ascending priority order, with elements sharing a priority
    ''' kept in document order.
    ''' </summary>
    Public Function GetInternalNameByPriority(ByVal rootNode As XmlElement) As ArrayList
        Dim priorities As ArrayList = GetAllPriorities(rootNode)
        Dim count As Integer = priorities.Count
        Dim internalNames As New ArrayList(count)
        Dim priority As Integer
        Dim node As XmlElement
        Dim internalName As String
        Dim occurrence As Integer = 0
        Dim lastPriority As Integer = 0

        For Each priority In priorities
            ' With a duplicate priority, each entry selects the next element with that value.
            If occurrence > 0 AndAlso priority = lastPriority Then
                occurrence += 1
            Else
                occurrence = 1
            End If
            lastPriority = priority
            ' The trailing positional predicate picks the nth element among those with this
            ' priority.
            node = CType(rootNode.SelectSingleNode("./*[@" & _DATA_PRIORITY & "='" & priority & "'][" & occurrence & "]"), XmlElement)
            internalName = node.GetAttribute(_DATA_INTERNAL_NAME)
            internalNames.Add(internalName)
        Next priority

        Return internalNames
    End Function

End Class

End Namespace
