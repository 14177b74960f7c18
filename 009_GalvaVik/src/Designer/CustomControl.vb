' Reads control entries from a code-customization XML document into CustomControl objects.
' GetControlsListFromXMLDocument finds the Controls node under the CodeCustomization root and
' builds one object per child entry that has children. It then stamps each object with the
' caller's container name and item-template flag. The constructor fills ControlClass and Name from
' the entry's child elements, replacing a {id} placeholder in the name with a value from the id
' map.
Namespace Designer

Friend Class CustomControl
    ''' <summary>
    ''' Element names used in the customization XML. The constructor matches child elements against
    ''' CONTROL_CLASS and CONTROL_NAME by exact node name.
    ''' </summary>
    Friend Const CONTROL_NAME As String = "Name"
    Friend Const CONTROL_INSIDE_CONTROL As String = "InsideControl"
    Friend Const CONTROL_CLASS As String = "ControlClass"
    Friend Const CONTROLS_ELEMENT_NAME As String = "Controls"
    Friend Const CONTROL_ELEMENT_NAME As String = "Control"

    Private _name As String
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Private _insideControl As String
    Public Property InsideControl() As String
        Get
            Return _insideControl
        End Get
        Set(ByVal value As String)
            _insideControl = value
        End Set
    End Property

    Private _controlClass As String
    Public Property ControlClass() As String
        Get
            Return _controlClass
        End Get
        Set(ByVal value As String)
            _controlClass = value
        End Set
    End Property

    Private _insideItemTemplate As Boolean
    Public Property InsideItemTemplate() As Boolean
        Get
            Return _insideItemTemplate
        End Get
        Set(ByVal value As Boolean)
            _insideItemTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' Only child elements named ControlClass and Name are read; all others are ignored, and a
    ''' repeated element overwrites the earlier value. InsideControl and InsideItemTemplate are
    ''' never read from XML and stay unset until the caller assigns them.
    ''' </summary>
    Friend Sub New(ByVal xNode As System.Xml.XmlNode, ByVal idMap As Hashtable)
        For Each xProperty As System.Xml.XmlNode In xNode.ChildNodes
            Select Case xProperty.Name
                Case CONTROL_CLASS
                    _controlClass = xProperty.InnerText
                Case CONTROL_NAME
                    _name = xProperty.InnerText
                    Try
                        ' Only the first "{" and the first "}" are examined. Example: "Grid{7}Row"
                        ' with idMap("7") = "Orders" becomes "GridOrdersRow"; if "7" is not a key,
                        ' or idMap is Nothing, all braces are removed instead, giving "Grid7Row".
                        Dim indexOpenBrace As Integer = _name.IndexOf("{")
                        Dim indexClosedBrace As Integer = _name.IndexOf("}")
                        ' At least one character must lie between the braces, so "A{}", or a "}"
                        ' that comes before the "{", leaves the name untouched with its braces.
                        If indexOpenBrace > -1 AndAlso indexClosedBrace > indexOpenBrace + 1 Then
                            Dim id As String = _name.Substring(indexOpenBrace + 1, indexClosedBrace - indexOpenBrace - 1)
                            If idMap IsNot Nothing AndAlso idMap.Contains(id) Then
                                ' Replace swaps every occurrence of the same {id} in the name, not
                                ' just the first one.
                                _name = _name.Replace("{" & id & "}", idMap.Item(id).ToString())
                            Else
                                _name = _name.Replace("{", "").Replace("}", "")
                            End If
                        End If
                    Catch ex As Exception
                        _name = xProperty.InnerText.Replace("{", "").Replace("}", "")
                    End Try
            End Select
        Next
    End Sub

    Friend Shared Function GetControlsListFromXMLDocument(ByVal xmlDoc As System.Xml.XmlDocument, _
                                                          ByVal insideControl As String, ByVal insideItemTemplate As Boolean, ByVal idMap As Hashtable) As List(Of CustomControl)
        ' This is an absolute XPath, so only a Controls element directly under a CodeCustomization
        ' document root is found. SelectSingleNode takes only the first match.
        Dim xpEvents As String = "/CodeCustomization/Controls"
        Dim eventsNode As System.Xml.XmlNode = xmlDoc.SelectSingleNode(xpEvents)
        Dim customControls As New List(Of CustomControl)
        ' A missing Controls node, or one without children, yields an empty list, never Nothing.
        If eventsNode IsNot Nothing Then
            If eventsNode.ChildNodes.Count > 0 Then
                For Each event1 As System.Xml.XmlNode In eventsNode.ChildNodes
                    ' Children with no child nodes, such as empty elements, text or comment nodes,
                    ' are skipped. Element names are not checked against CONTROL_ELEMENT_NAME.
                    If event1.ChildNodes.Count > 0 Then
                        Dim xcc As CustomControl = New CustomControl(event1, idMap)
                        ' Every control built from this document gets the same insideControl and
                        ' insideItemTemplate values.
                        xcc.InsideControl = insideControl
                        xcc.InsideItemTemplate = insideItemTemplate
                        customControls.Add(xcc)
                    End If
                Next
            End If
        End If
        Return customControls
    End Function

End Class

End Namespace
