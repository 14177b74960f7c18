Namespace Designer.Cdf

    ''' <summary>
    ''' Helpers the code generators and page panels share when they read component definitions:
    ''' the rich text editor settings with their built-in defaults, identifier encoding for query
    ''' text, and the sub type of a component read from its self attributes.
    ''' </summary>
    Friend Class ComponentDefinitionRoutines

        Private Shared _CurrentTablePanelStyle As String = ""

        ''' <summary>The panel style of the table panel the generator is working on.</summary>
        Friend Shared Property CurrentTablePanelStyle() As String
            Get
                Return _CurrentTablePanelStyle
            End Get
            Set(ByVal value As String)
                _CurrentTablePanelStyle = value
            End Set
        End Property

        ''' <summary>
        ''' The application's setting of a rich text editor option for the device size, or the
        ''' option's built-in default when the application leaves it blank.
        ''' </summary>
        Friend Shared Function getDefaultRTEValue(ByVal optionName As String, ByVal deviceSize As Constants.DeviceSizeEnum) As String
            Dim value As String = CStr(AppInfoSettings.Current.GetOptionValue(optionName, Nothing, deviceSize))
            If value Is Nothing OrElse value.Trim() = "" Then value = GetRTEBuiltInDefault(optionName)
            Return value
        End Function

        ''' <summary>The same for a phone (isMobile) or a web page.</summary>
        Friend Shared Function getDefaultRTEValue(ByVal optionName As String, ByVal isMobile As Boolean) As String
            If isMobile Then Return getDefaultRTEValue(optionName, Constants.DeviceSizeEnum.Small)
            Return getDefaultRTEValue(optionName, Constants.DeviceSizeEnum.Large)
        End Function

        Private Shared Function GetRTEBuiltInDefault(ByVal optionName As String) As String
            Select Case optionName
                Case "RichTextEditorType" : Return Constants.RichTextEditor.DefaultEditor
                Case Constants.RichTextEditor.RTELanguage : Return Constants.RichTextEditor.RTELanguageDefaultValue
                Case Constants.RichTextEditor.RTELanguageDirection : Return Constants.RichTextEditor.RETLanguageDirectionDefaultValue
                Case Constants.RichTextEditor.RTERecordDefaultWidth : Return Constants.RichTextEditor.RTERecordWidthDefaultValue
                Case Constants.RichTextEditor.RTERecordDefaultHeight : Return Constants.RichTextEditor.RTERecordHeightDefaultValue
                Case Constants.RichTextEditor.RTETableDefaultWidth : Return Constants.RichTextEditor.RTETableWidthDefaultValue
                Case Constants.RichTextEditor.RTETableDefaultHeight : Return Constants.RichTextEditor.RTETableHeightDefaultValue
                Case Constants.RichTextEditor.RTEShowRecordToolbar : Return Constants.RichTextEditor.RTEShowRecordToolbarDefaultValue
                Case Constants.RichTextEditor.RTEShowTableToolbar : Return Constants.RichTextEditor.RTEShowTableToolbarDefaultValue
                Case Constants.RichTextEditor.RTEAspDefaultHeight : Return Constants.RichTextEditor.RTEAspDefaultHeightValue
                Case Constants.RichTextEditor.RTEMaxWidth : Return Constants.RichTextEditor.RTEMaxWidthValue
                Case Constants.RichTextEditor.RTEMinWidth : Return Constants.RichTextEditor.RTEMinWidthValue
                Case Constants.RichTextEditor.RTEMaxHeight : Return Constants.RichTextEditor.RTEMaxHeightValue
                Case Constants.RichTextEditor.RTEMinHeight : Return Constants.RichTextEditor.RTEMinHeightValue
                Case Constants.RichTextEditor.RTEThreshold : Return Constants.RichTextEditor.RTEThresholdValue
                Case Constants.RichTextEditor.RTEHTMLThreshold : Return Constants.RichTextEditor.RTEHTMLThresholdValue
                Case Constants.RichTextEditor.RTEConfigFile : Return Constants.RichTextEditor.RTEConfigFileDefaultValue
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' Brackets each dot-separated part of a database identifier that is not bracketed yet:
        ''' "Orders.Id" gives "[Orders].[Id]", "[Order Lines].Id" gives "[Order Lines].[Id]".
        ''' </summary>
        Friend Shared Function EncodeEntity(ByVal name As String) As String
            If name Is Nothing OrElse name = "" Then Return name
            Dim parts As New List(Of String)
            Dim part As New System.Text.StringBuilder
            Dim inBrackets As Boolean = False
            For Each c As Char In name
                If c = "["c Then inBrackets = True
                If c = "]"c Then inBrackets = False
                If c = "."c AndAlso Not inBrackets Then
                    parts.Add(part.ToString())
                    part.Length = 0
                Else
                    part.Append(c)
                End If
            Next
            parts.Add(part.ToString())
            For i As Integer = 0 To parts.Count - 1
                Dim p As String = parts(i).Trim()
                If Not (p.StartsWith("[") AndAlso p.EndsWith("]")) Then p = "[" & p & "]"
                parts(i) = p
            Next
            Return String.Join(".", parts.ToArray())
        End Function

        ''' <summary>A sub type as a component definition writes it; Family when the text is unknown.</summary>
        Friend Shared Function ConvertToComponentSubType(ByVal subType As String) As Generated.ComponentSubType
            If subType IsNot Nothing Then
                For Each name As String In [Enum].GetNames(GetType(Generated.ComponentSubType))
                    If String.Equals(name, subType.Trim(), StringComparison.InvariantCultureIgnoreCase) Then
                        Return CType([Enum].Parse(GetType(Generated.ComponentSubType), name), Generated.ComponentSubType)
                    End If
                Next
            End If
            Return Generated.ComponentSubType.Family
        End Function

    End Class

End Namespace
