Namespace Designer.Globalization
    Friend Class ResourceObj
        Public Sub New(ByVal resName As String, ByVal isFile As Boolean)
            ' Parse elements of passed in resource name to set: 
            ' baseName, authorId, culture resource properties.
            ' The only valid resource name formats are: 
            '  baseName.languageCode.resx (no authorId, for OOTB resx)
            ' baseName.languageCode.authorId.resx (3rd party resx)
            Dim resCulture As System.Globalization.CultureInfo

            Dim resFile As System.IO.FileInfo
            Dim resNameOnly As String
            ' If passed in name includes path, strip off for parsing.
            If isFile Then
                resFile = New System.IO.FileInfo(resName)
                resNameOnly = resFile.Name
            Else
                resNameOnly = resName
            End If
            ' Always set text property as passed in, whether name or path.
            _text = resName
            ' Split the resource name into parts we need.
            Dim ss() As String = resNameOnly.Split(New Char() {"."c})
            Dim artifacts As Integer = ss.Length
            ' If the name is from a file, it must be a valid resx file.
            ' We return without processing properties if not valid file type.
            Dim i As Integer ' Counter for loop
            Dim start As Integer 'Start of loop
            ' Used in deriving author ID string
            Dim authorIdStringBuilder As String
            If isFile Then
                ' Fewer than three parts, as in "name.resx", leaves no language code.
                If artifacts < 3 Then
                    Return
                End If
                If Not System.IO.File.Exists(resName) Then
                    Return
                End If
                If ss(artifacts - 1).ToUpper(System.Globalization.CultureInfo.InvariantCulture) <> "RESX" Then
                    Return
                End If
                _baseName = ss(0)
                start = 1
            Else
                ' A bare name such as "fr-FR.acme" has no base name and no extension, so the code
                ' is the first part and BaseName stays Nothing.
                start = 0 ' name could start either at 0 (no base name or ")
            End If
            ' Apply the lang code in the name to create the culture.
            Try
                ' The part after the base name is always read as the language code, so a base name
                ' containing a dot would not parse. An unknown code throws, and we return with
                ' Culture left Nothing, which callers test for.
                resCulture = New System.Globalization.CultureInfo(ss(start))
            Catch ex As Exception
                Return
            End Try
            _culture = resCulture
            _xcultureName = resCulture.Name
            ' Derive author identifier. Author Id are composed of any artifacts beyond
            ' culture and until .resx extension.
            ' The author Id is optinal as far as we know what. So while a given culture
            ' may have several resource files with author ids, it can also have an OOTB
            ' resource file with no author id.
            authorIdStringBuilder = ""
            ' The upper bound drops the ".resx" part only for files.
            ' "ProjectTemplate.fr-FR.acme.resx" has 4 parts, start 1, so the loop runs 2 to 2 and
            ' gives "acme". A bare "fr-FR.acme" has 2 parts, start 0, so it runs 1 to 1 and gives
            ' the same "acme". Without a tag the loop runs zero times.
            For i = (start + 1) To (artifacts - 1 - start)
                If authorIdStringBuilder.Length > 0 Then
                    authorIdStringBuilder = authorIdStringBuilder & "."
                End If
                authorIdStringBuilder = authorIdStringBuilder & ss(i)
            Next
            _authorId = authorIdStringBuilder
            If _authorId <> "" Then
                _xcultureName = _xcultureName & "." & _authorId
            End If
        End Sub
        Private _text As String
        Friend ReadOnly Property Text() As String
            Get
                Text = _text
            End Get
        End Property

        Private _culture As System.Globalization.CultureInfo
        Friend ReadOnly Property Culture() As System.Globalization.CultureInfo
            Get
                Culture = _culture
            End Get
        End Property

        Private _baseName As String
        Friend ReadOnly Property BaseName() As String
            Get
                BaseName = _baseName
            End Get
        End Property
        Private _authorId As String
        Friend ReadOnly Property AuthorId() As String
            Get
                AuthorId = _authorId
            End Get
        End Property
        Private _xcultureName As String
        Friend ReadOnly Property ExtendedName() As String
            Get
                ExtendedName = _xcultureName
            End Get
        End Property

        ' The remaining properties are not set when name is created.
        ' They are read, on request, from the resource file contents.

        Private _authorName As String
        Private _companyName As String
        Private _authorCulture As String
        Private _defaultValue As String

        ' XmlDocument reference is cached for fast access of properties.
        Private _xmlDocument As System.Xml.XmlDocument

        ''' <summary>
        ''' Reads one named data entry from the file at Text. The file is loaded once and then
        ''' reused, and absent entries give "".
        ''' </summary>
        Private Function GetDataValue(ByVal attribute As String) As String
            Dim n As System.Xml.XmlElement
            Dim xpath As String
            Dim dataValue As String
            If IsNothing(_xmlDocument) Then
                Dim resFileName As String = _text
                ' A missing file is not cached, so every call checks the disk again and answers
                ' "".
                If Not System.IO.File.Exists(resFileName) Then
                    Return ""
                End If
                Try
                    _xmlDocument = CacheUtils.GetXmlDocument(CacheUtils.GetFile(resFileName), False)
                Catch ex As Exception
                    Dim msg = ex.Message
                    Return ""
                End Try
            End If
            ' The name is matched after trimming surrounding whitespace. It goes inside an
            ' apostrophe-quoted literal, so it must not contain an apostrophe itself.
            xpath = "/root/data[normalize-space(@name)='" & attribute & "']"
            n = _xmlDocument.DocumentElement.SelectSingleNode(xpath)
            If IsNothing(n) Then
                Return ""
            End If
            Dim node As System.Xml.XmlNode
            ' A resx entry keeps its text in a child value element, and this name test ignores
            ' case. If there is no such child, the whole entry's text is returned.
            For Each node In n.ChildNodes
                If node.Name.ToUpperInvariant = "VALUE" Then
                    dataValue = node.InnerText
                    Return dataValue
                End If
            Next
            Return n.InnerText
        End Function

        Friend Function GetAuthor() As String
            _authorName = GetDataValue("Translator:Name")
            GetAuthor = _authorName
        End Function
        Friend Function GetCompany() As String
            _companyName = GetDataValue("Translator:Company")
            GetCompany = _companyName
        End Function
        Friend Function GetAuthorCulture() As String
            _authorCulture = GetDataValue("Language")
            GetAuthorCulture = _authorCulture
        End Function
        Friend Function GetDefault() As String
            _defaultValue = GetDataValue("Default")
            GetDefault = _defaultValue
        End Function
    End Class

End Namespace
