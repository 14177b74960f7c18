' Models one name=value pair of a redirect query string, where the value is either a constant or a
' braced expression naming what to take from the current record or page. Parse splits 'name=value'
' and marks the result constant. It reads the braces only when both appear in order and
' BaseRecord.ContainsKnownExpressionPrefix accepts the value. The expression is then read as an
' optional control name, an optional NoUrlEncode flag, a key and an optional key value, separated
' by ':'. ToString writes the same layout back, so a parsed parameter round-trips, except that key
' aliases come out under their canonical names.
Namespace Designer
    Friend Class RedirectUrlParameter
        ''' <summary>
        ''' Written and matched as the 'NoUrlEncode:' segment of an expression; Parse compares it
        ''' without regard to case.
        ''' </summary>
        Friend Const PREFIX_NO_ENCODE As String = "NoUrlEncode"

        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
        Friend Enum KeyType
            PK      'primary key from current record (uses only first PK if multi-column PK)
            DK      'display key (a column designated as the key to display the current record)
            FK      'foreign key in the current record
            FV      'filter value for a foreign key field
            FVS     'filtervalues structure for a foreign key field (a collection of FKs with the same name)
            FDV     'filter display value for a foreign key field
            PAGE    'current page number or value of Page Paramters on Panel
            PAGECOUNT   'total page count
            TNAME   'table name (report destination pages only)
            CONSTANT 'constant value
            TableName   'table name (report destination pages only)
        End Enum

        Private _name As String
        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Private _valueString As String
        Friend Property ValueString() As String
            Get
                Return _valueString
            End Get
            Set(ByVal Value As String)
                _valueString = Value
            End Set
        End Property

        Friend ReadOnly Property ConstantString() As String
            Get
                ' Returns the text after the first '=', unless there is no '=' or the value ends
                ' with one. Example: 'a=b' gives 'b', while 'a=' and 'abc' come back unchanged.
                Dim i As Integer = _valueString.IndexOf("=")
                If i >= 0 AndAlso Not _valueString.EndsWith("=") Then
                    Return _valueString.Substring(i + 1)
                Else
                    Return _valueString
                End If
            End Get
        End Property

        Friend ReadOnly Property IsConstantValue() As Boolean
            Get
                Return Key = KeyType.CONSTANT
            End Get
        End Property

        Private _controlName As String
        Friend Property ControlName() As String
            Get
                Return _controlName
            End Get
            Set(ByVal Value As String)
                _controlName = Value
            End Set
        End Property

        Private _noUrlEncode As Boolean
        Friend Property NoUrlEncode() As Boolean
            Get
                Return _noUrlEncode
            End Get
            Set(ByVal Value As Boolean)
                _noUrlEncode = Value
            End Set
        End Property

        Private _key As KeyType
        Friend Property Key() As KeyType
            Get
                Return _key
            End Get
            Set(ByVal Value As KeyType)
                _key = Value
            End Set
        End Property

        Private _keyValue As String
        Friend Property KeyValue() As String
            Get
                Return _keyValue
            End Get
            Set(ByVal Value As String)
                _keyValue = Value
            End Set
        End Property

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' Defaults to key PK with no control, no key value and no NoUrlEncode flag; Parse switches
        ''' the key to CONSTANT straight after calling this.
        ''' </summary>
        Friend Sub New(ByVal paramName As String, ByVal paramValue As String)
            _name = paramName
            _valueString = paramValue
            _controlName = Nothing
            _noUrlEncode = False
            _key = KeyType.PK
            _keyValue = Nothing
        End Sub

        Public Overrides Function ToString() As String
            Dim sb As New System.Text.StringBuilder

            sb.Append(Name)
            sb.Append("=")
            ' Constant values are written verbatim from ValueString, while expression values are
            ' rebuilt from the parsed fields rather than from ValueString.
            If IsConstantValue Then
                sb.Append(ValueString)
            Else
                sb.Append("{")
                If Not IsNothing(ControlName) Then
                    sb.Append(ControlName)
                    sb.Append(":")
                End If
                If NoUrlEncode Then
                    sb.Append(PREFIX_NO_ENCODE)
                    sb.Append(":")
                End If

                Select Case Key
                    Case KeyType.PK
                        sb.Append("PK")
                    Case KeyType.DK
                        sb.Append("DK")
                    Case KeyType.FK
                        sb.Append("FK")
                    Case KeyType.FV
                        sb.Append("FV")
                    Case KeyType.FVS
                        sb.Append("FVS")
                    Case KeyType.FDV
                        sb.Append("FDV")
                    Case KeyType.PAGE
                        sb.Append("PAGE")
                    Case KeyType.PAGECOUNT
                        sb.Append("PAGECOUNT")
                    Case KeyType.TNAME
                        sb.Append("TNAME")
                End Select

                If Not IsNothing(KeyValue) Then
                    sb.Append(":")
                    sb.Append(KeyValue)
                End If
                sb.Append("}")
            End If

            Return sb.ToString()
        End Function

        Friend Shared Function Parse(ByVal urlParam As String) As RedirectUrlParameter
            ' The '=' must exist and must not be the first character, so both '=x' and 'x' throw.
            If IsNothing(urlParam) OrElse urlParam.Length = 0 OrElse urlParam.IndexOf("=") <= 0 Then
                Throw New ArgumentException("Invalid URL parameter format.")
            End If

            Dim rup As RedirectUrlParameter
            Dim paramName As String
            Dim paramvalue As String
            Dim paramArr As String() = urlParam.Split("="c)
            ' Exactly one '=' is allowed: 'a=b=c' splits into three parts and throws, so a value
            ' can never contain '='.
            If paramArr.Length <> 2 Then Throw New ArgumentException("Invalid URL parameter format.")
            paramName = paramArr(0)
            paramvalue = paramArr(1)
            rup = New RedirectUrlParameter(paramName, paramvalue)
            ' Every parameter starts as CONSTANT and becomes an expression only if the checks
            ' below pass.
            rup.Key = KeyType.CONSTANT

            ' The value is constant when either brace is missing, or when the first '{' comes
            ' after the first '}', as in 'x}y{'.
            If paramvalue.IndexOf("{"c) < 0 Or paramvalue.IndexOf("}"c) < 0 _
            OrElse paramvalue.IndexOf("{"c) > paramvalue.IndexOf("}"c) Then
                ' this is a constant string.
                Return rup
            Else
                If Not BaseClasses.Data.BaseRecord.ContainsKnownExpressionPrefix(paramvalue) Then
                    ' this is a constant string.
                    Return rup
                End If

                ' extract the expression string
                Dim expressions As String = paramvalue.Substring(paramvalue.IndexOf("{"c) + 1)
                ' Keeps only the text between the first '{' and the first '}' after it; any text
                ' outside the braces is not carried into the parsed fields.
                expressions = expressions.Substring(0, expressions.IndexOf("}"c))

                Dim ctlName As String = Nothing
                ' A ':' at index 0 does not count, so an expression that starts with ':' has no
                ' control name.
                If expressions.IndexOf(":") > 0 Then
                    ctlName = expressions.Substring(0, expressions.IndexOf(":"))
                End If
                ' The leading segment becomes the control name only when it is not NoUrlEncode,
                ' PAGE, PAGECOUNT, TNAME or a known expression prefix; otherwise it stays in place
                ' to be read as the flag or the key, so 'PAGE:2' gives key PAGE with key value
                ' '2'.
                If Not IsNothing(ctlName) AndAlso ctlName.Length > 0 _
                AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(ctlName) <> BaseClasses.Utils.StringUtils.InvariantUCase(PREFIX_NO_ENCODE) _
                AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(ctlName) <> BaseClasses.Utils.StringUtils.InvariantUCase("PAGE") _
                AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(ctlName) <> BaseClasses.Utils.StringUtils.InvariantUCase("PAGECOUNT") _
                AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(ctlName) <> BaseClasses.Utils.StringUtils.InvariantUCase("TNAME") _
                AndAlso Not BaseClasses.Data.BaseRecord.IsKnownExpressionPrefix(ctlName) Then
                    rup.ControlName = ctlName
                    expressions = expressions.Substring(expressions.IndexOf(":") + 1)
                Else
                    expressions = expressions
                End If

                ' The prefix is compared in lower case and cut using the literal's length, 12,
                ' which is the 11 characters of PREFIX_NO_ENCODE plus the ':'.
                If BaseClasses.Utils.StringUtils.InvariantLCase(expressions).StartsWith(BaseClasses.Utils.StringUtils.InvariantLCase(PREFIX_NO_ENCODE) & ":") Then
                    rup.NoUrlEncode = True
                    expressions = expressions.Substring("NoUrlEncode:".Length)
                End If

                ' Everything after the first remaining ':' is the key value, colons included.
                ' Trace for '{Grid1:NoUrlEncode:FK:Col}' when Grid1 is not a known prefix:
                ' ControlName 'Grid1', NoUrlEncode True, KeyValue 'Col', key FK, and ToString
                ' writes the same text back.
                If expressions.IndexOf(":") > 0 Then
                    rup.KeyValue = expressions.Substring(expressions.IndexOf(":") + 1)
                    expressions = expressions.Substring(0, expressions.IndexOf(":"))
                End If

                ' Aliases ID, CV, CVS and CDV map to PK, FV, FVS and FDV, and ToString writes the
                ' canonical names. Any other key throws, and CONSTANT and TableName are never
                ' produced by this Select.
                Select Case BaseClasses.Utils.StringUtils.InvariantUCase(expressions)
                    Case "ID", "PK"
                        rup.Key = KeyType.PK
                    Case "DK"
                        rup.Key = KeyType.DK
                    Case "FK"
                        rup.Key = KeyType.FK
                    Case "FV", "CV"
                        rup.Key = KeyType.FV
                    Case "FVS", "CVS"
                        rup.Key = KeyType.FVS
                    Case "FDV", "CDV"
                        rup.Key = KeyType.FDV
                    Case "PAGE"
                        rup.Key = KeyType.PAGE
                    Case "PAGECOUNT"
                        rup.Key = KeyType.PAGECOUNT
                    Case "TNAME"
                        rup.Key = KeyType.TNAME
                    Case Else
                        Throw New ArgumentException("Invalid URL parameter format.")
                End Select
            End If

            Return rup
        End Function

    End Class
End Namespace
