' Shared helpers for the designer: a panel-style check, Web.Config upkeep for an editor upload
' module and an HTTP assembly reference, removal of the generated Controllers folder, a check that
' an editor DLL sits in the bin folder, and chart construction. The Web.Config routines share one
' pattern: load a WebConfigSettings object, ask PageUtils.IsWriteAllowed whether the file may be
' written, change one element and call Save. CreateChartControl copies two parallel arrays into a
' DataTable with X and Y columns and builds up a comma-separated custom property string. After
' DataBind it styles each data point, using GetLabelColorFromColor and GetLabelColorFromPalette to
' pick label text that contrasts with a fill.
Imports System.IO
Imports System.Xml

Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Data
Imports BaseClasses.Schema
Imports System.Web.UI.WebControls
Imports System.Windows.Forms

Namespace Designer
    Partial Friend Class CommonUtils

#Region "Common methods needed between various generators"

        ''' <summary>
        ''' Returns False for the eight listed styles and for any style name containing "AddRec" or
        ''' "Mobile", and True for everything else. For example, "ShowManyToMany_Record" gives
        ''' False, and any name with "Mobile" in it gives False through the substring test. All
        ''' comparisons are case-sensitive. panelStyle must not be Nothing, because Contains is
        ''' called on it once the equality tests fail.
        ''' </summary>
        Public Shared Function ValidatePanelForMTM(ByVal panelStyle As String) As Boolean

            ' The comparisons use the enum member names, so renaming a StyleNameEnum member
            ' changes which styles are rejected.
            If panelStyle = StyleNameEnum.ShowManyToMany_Child.ToString OrElse _
            panelStyle = StyleNameEnum.ShowManyToMany_EditRecord.ToString OrElse _
            panelStyle = StyleNameEnum.ShowManyToMany_GroupBy.ToString OrElse _
            panelStyle = StyleNameEnum.ShowManyToMany_EnhancedWithDetailBelow.ToString OrElse _
            panelStyle = StyleNameEnum.ShowManyToMany_Record.ToString OrElse _
            panelStyle = StyleNameEnum.ShowQuickSelectorTable.ToString OrElse _
            panelStyle = StyleNameEnum.EditTable.ToString OrElse _
            panelStyle = StyleNameEnum.EditRec_DTB_Child.ToString OrElse _
            panelStyle.Contains("AddRec") OrElse _
            panelStyle.Contains("Mobile") Then

                Return False
            Else
                Return True
            End If

        End Function

#End Region

#Region "Configure Application Generator updating Web.Config"
        ''' <summary>
        ''' Keeps the system.webServer upload-module entry in step with the editor DLL in the bin
        ''' folder. The entry is removed when the DLL is absent and added when the DLL is present
        ''' and the entry is missing; otherwise nothing changes. A write happens only when
        ''' IsWriteAllowed approves the Web.Config path. If it refuses, the file is left as it is
        ''' and no error is raised here.
        ''' </summary>
        Public Shared Sub UpdateWebConfigForCuteEditor()
            Dim dllPath As String = SharedUtils.GetApplicationPath(BIN_DIR, "CuteEditor.dll", "")
            Dim webConfigPath As String = SharedUtils.GetApplicationPath("", "Web.Config", "")
            Dim webConfig As WebConfigSettings = New WebConfigSettings(False)

            ' The presence of the DLL on disk decides whether the entry is removed or added.
            If Not System.IO.File.Exists(dllPath) Then ' we are removing the element if the dll has been deleted
                If webConfig.IsSystemWebServerElement("CuteEditor.UploadModule") Then
                    If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(webConfigPath, False, True, "saved", True) Then
                        webConfig.RemoveSystemWebServerElement("CuteEditor.UploadModule")
                        webConfig.Save(False)
                    End If
                End If
                ' With the DLL gone there is nothing to add, so the routine ends whether or not an
                ' entry was removed.
                Exit Sub
            Else ' dll exists
                If webConfig.IsSystemWebServerElement("CuteEditor.UploadModule") Then
                    ' The entry is already registered, so the file is left untouched instead of
                    ' being written again.
                    Exit Sub
                Else
                    If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(webConfigPath, False, True, "saved", True) Then
                        Dim xml As XmlDocument = New XmlDocument
                        ' The element is parsed as a standalone XML fragment so that its
                        ' DocumentElement can be handed over as the node to insert. Its name
                        ' attribute matches the key used by IsSystemWebServerElement and
                        ' RemoveSystemWebServerElement, which lets later runs find and remove it.
                        xml.LoadXml("<add name= ""CuteEditor.UploadModule"" type=""CuteEditor.UploadModule,CuteEditor"" />")
                        Dim newElement As XmlNode = xml.DocumentElement
                        webConfig.SetSystemWebServerElement("CuteEditor.UploadModule", newElement)
                        webConfig.Save(False)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Only WebSite projects are changed. isEnabled adds the System.Net.Http assembly reference
        ''' and False removes it. WebApplicationForDotNet and any other project type leave
        ''' Web.Config untouched. Both branches pass the same element text and the same lowercase
        ''' assembly name, so a removal targets exactly what an earlier add wrote.
        ''' </summary>
        Public Shared Sub UpdateWebConfigForRestFulReference(ByVal isEnabled As Boolean, _
                                                             ByVal apptype As SharedUtils.ApplicationProjectType)
            Dim webConfigPath As String = SharedUtils.GetApplicationPath("", "Web.Config", "")
            Dim webConfig As WebConfigSettings = New WebConfigSettings(False)

            If apptype = SharedUtils.ApplicationProjectType.WebSite Then

                ' If writing is not allowed, neither the add nor the remove happens, and the
                ' method returns silently.
                If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(webConfigPath, False, True, "saved", True) Then
                    If isEnabled Then
                        webConfig.AddAssemblyReference("<add assembly=""System.Net.Http, Version=4.0.0.0, Culture=neutral, PublicKeyToken=B03F5F7F11D50A3A""/>", "system.net.http")
                        webConfig.Save(False)
                    Else
                        webConfig.RemoveAssemblyReference(WebConfigSettings.HandlerType.add, "<add assembly=""System.Net.Http, Version=4.0.0.0, Culture=neutral, PublicKeyToken=B03F5F7F11D50A3A""/>", "system.net.http")
                        webConfig.Save(False)
                    End If
                End If

            ElseIf apptype = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                ' nothing  for now
            End If
        End Sub
#End Region


        ''' <summary>
        ''' Unregisters every top-level file in the Controllers folder from the project file, then
        ''' deletes the folder. Directory.GetFiles lists only top-level files, so files inside
        ''' subfolders are deleted from disk without being unregistered. When projFile is Nothing
        ''' the folder is still deleted and the project is not touched. Directory.GetFiles throws if
        ''' the folder does not exist, but only when projFile is given.
        ''' </summary>
        Public Shared Sub RemoveControllers(ByVal projFile As VS2005ProjectFile)
            Dim controllersDirPath As String = GetPathForFolders("Controllers", "", "", "")
            If Not projFile Is Nothing Then
                Dim s As String
                Dim controllerList() As String = System.IO.Directory.GetFiles(controllersDirPath)
                For Each s In controllerList
                    projFile.RemoveFileReference(s, False)
                Next
            End If
            ' The delete runs outside the Nothing check, so it happens even when there is no
            ' project file to update.
            BaseClasses.Utils.FileUtils.DeleteDirectory(controllersDirPath, True, True)
        End Sub

        '/* Feature 2505 The function is used to check if the appropriate dlls are added to the application folder*/
        Public Shared Function CheckDLLForEditor(ByVal editorName As String) As Boolean
            ' Select Case matches the editor name exactly, including case. Only the two listed
            ' names lead to a file check; any other name falls through and the method returns True
            ' without looking at the disk.
            Dim msg As String = ""
            Dim caption As String = ""
            Dim dllPath As String = ""
            Dim showDialog As Boolean = False
            Select Case editorName
                Case "CKEditor"
                    caption = "CKEditor.NET.dll not found"
                    msg = "In order to generate code for CKEditor, CKEditor.NET.dll is required"
                    dllPath = SharedUtils.GetApplicationPath(BIN_DIR, "CKEditor.NET.dll", "")
                    showDialog = True
                Case "Cute Editor"
                    caption = "CuteEditor.dll not found"
                    msg = "In order to generate code for Cute Editor, CuteEditor.dll is required"
                    dllPath = SharedUtils.GetApplicationPath(BIN_DIR, "CuteEditor.dll", "")
                    showDialog = True
            End Select

            If showDialog Then
                ' When the DLL is missing, a modal dialog shows the message, a help link and the
                ' buttons, and the method returns False whichever button is pressed. The result
                ' therefore reports only that the DLL is absent.
                If Not System.IO.File.Exists(dllPath) Then
                    Dim buttonConfiguration() As String = {"OK", "", _
                                                           "Cancel"}
                    Dim overwriteAllowed As ButtonsForOverwriteMessageBox = New ButtonsForOverwriteMessageBox(buttonConfiguration)
                    ' The help topic URL is resolved through HelpMenuHandler so that the dialog's
                    ' "See Online Help" link points at the application-type topic.
                    Dim helpUrl As String = DesignerUI.HelpMenuHandler.GetTopicUrl("ApplicationType", True)
                    Dim ob As OverwriteMessageBox = New OverwriteMessageBox(msg, "See Online Help", _
                            helpUrl, caption, overwriteAllowed)
                    ' TopMost keeps the dialog above the designer's other windows so that it
                    ' cannot open hidden behind them.
                    ob.TopMost = True
                    Dim overwriteDR As DialogResult = ob.ShowDialog
                    If overwriteDR = DialogResult.Cancel Then
                        Return False
                    End If
                    Return False
                Else
                    Return True
                End If

            End If

            ' Reached for unrecognised editor names, which need no DLL.
            Return True
        End Function


#Region "Create Chart"
        ''' <summary>
        ''' Returns one of three results: a "No data available" placeholder chart, Nothing when
        ''' either array is Nothing on the main path, or a fully built chart. Rows come from
        ''' indexArray (labels) and valueArray (values), truncated to the shorter array. The
        ''' caller's customProperties is read and merged with defaults in a local copy; the caller's
        ''' variable is not reassigned. chartType is compared with the exact strings "Bar",
        ''' "Column", "Line" and "Pie", and any other value gets no series type set here.
        ''' </summary>
        Public Shared Function CreateChartControl(ByVal barThickness As Integer, ByVal chartType As String, ByVal usePalette As Boolean, ByVal palette As DataVisualization.Charting.ChartColorPalette, ByVal color As Color, ByVal fontFamily As String, ByVal fontColor As Color, ByVal backGroundColor As Color, ByVal gridColor As Color, ByVal title As String, ByVal indexAxisTitle As String, ByVal valueAxisTitle As String, ByVal indexArray() As String, ByVal valueArray() As Decimal, ByVal labelAngle As Integer, ByVal showValueAtEdge As Boolean, ByVal showLabelInside As Boolean, ByVal SetIndexLabelBold As Boolean, ByVal SetValueIndexInBold As Boolean, ByVal showValuesAsPercentage As Boolean, ByVal labelFormat As String, ByRef customProperties As String) As DataVisualization.Charting.Chart

            ' A title of "select!" in any case skips the empty-data check, and the data is drawn
            ' as given.
            If Not String.Equals(indexAxisTitle, "select!", StringComparison.InvariantCultureIgnoreCase) Then
                ' display becomes True only when at least one index label is non-empty and, if
                ' values exist, at least one value is non-zero. For example, labels {"", ""} give
                ' False, and labels {"A","B"} with values {0,0} also give False. Labels {"A"} with
                ' valueArray Nothing stay True.
                Dim display As Boolean = False
                If indexArray IsNot Nothing AndAlso indexArray.Length > 0 Then
                    For Each s As String In indexArray
                        If Not String.IsNullOrEmpty(s) Then
                            display = True
                            Exit For
                        End If
                    Next
                    If display AndAlso valueArray IsNot Nothing Then
                        display = False
                        For Each d As Decimal In valueArray
                            If d <> 0 Then
                                display = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' Empty content message. Data in the chart is incomplete.
                If (indexArray IsNot Nothing AndAlso indexArray.Length = 0) OrElse (Not display AndAlso chartType = "Pie") Then
                    ' The placeholder path is taken for an empty (not Nothing) index array of any
                    ' chart type, or for a pie with nothing to show. A pie whose indexArray is
                    ' Nothing also lands here, because display stays False.
                    Dim chart1 As DataVisualization.Charting.Chart
                    chart1 = New DataVisualization.Charting.Chart

                    'Populate the chart with it's Chart Area.
                    Dim chartAreax As DataVisualization.Charting.ChartArea = chart1.ChartAreas.Add("ChartArea1")

                    ' Palette None stops automatic slice colours, so the colours assigned to each
                    ' point below take effect.
                    Dim palette2 As DataVisualization.Charting.ChartColorPalette = DataVisualization.Charting.ChartColorPalette.None

                    'Set Chart Area Properties
                    chartAreax.AxisX.MajorGrid.LineColor = Color.LightGray
                    chartAreax.AxisY.MajorGrid.LineColor = Color.LightGray
                    chartAreax.AxisX.LineColor = gridColor
                    chartAreax.AxisY.LineColor = gridColor
                    chartAreax.AxisX.MajorTickMark.LineColor = gridColor
                    chartAreax.AxisY.MajorTickMark.LineColor = gridColor
                    chartAreax.BackColor = backGroundColor

                    'Create a Series and populate it.
                    Dim seriesx As DataVisualization.Charting.Series = chart1.Series.Add("Series1")
                    seriesx.ChartArea = "ChartArea1"
                    chart1.Series("Series1").Points.Clear()
                    chart1.Series("Series1").Palette = palette2
                    chart1.Series("Series1").BorderColor = Color.LightGray
                    chart1.Series("Series1").BorderWidth = 1
                    chart1.Series("Series1").SmartLabelStyle.AllowOutsidePlotArea = DataVisualization.Charting.LabelOutsidePlotAreaStyle.Yes
                    ' The title carries the only visible content of the placeholder chart.
                    chart1.Titles.Add("Title").Text = "No data available to display"
                    chart1.Titles(0).ForeColor = fontColor
                    chart1.Titles(0).Font = New Font(fontFamily, chartAreax.AxisY.TitleFont.Size)
                    seriesx.ChartType = DataVisualization.Charting.SeriesChartType.Pie


                    Dim _data As DataSet = New DataSet()
                    Dim _dt As DataTable = New DataTable()

                    'Specifying the column mapping on the table.
                    _dt.Columns.Add(New DataColumn("X", GetType(String)))
                    _dt.Columns.Add(New DataColumn("Y", GetType(Double)))

                    ' The loop runs from 0 to 2, adding three rows with empty labels and Y = 2.
                    ' Equal values give a full pie of three slices, which are later painted in the
                    ' background colour so that only the light gray borders and the title show.
                    Dim dataArray As Integer = 2

                    For indexArrayx As Integer = 0 To dataArray
                        _dt.Rows.Add("", Convert.ToDouble(dataArray))
                    Next

                    ' Legends are cleared so the dummy rows produce no legend entries.
                    chart1.Legends.Clear()
                    chart1.Series("Series1").XValueMember = "X"
                    chart1.Series("Series1").YValueMembers = "Y"
                    _data.Tables.Add(_dt)
                    seriesx.BorderWidth = 2
                    chart1.DataSource = _data
                    chart1.DataBind()


                    ' The point colours can only be set after DataBind, because the points are
                    ' created by the bind.
                    For Each pointx As DataVisualization.Charting.DataPoint In chart1.Series("Series1").Points
                        pointx.Color = backGroundColor
                        pointx.BackSecondaryColor = backGroundColor
                    Next
                    Return chart1
                End If
            End If

            ' Main path: real data is drawn, or Nothing is returned further down when an array is
            ' Nothing.
            Dim chart As DataVisualization.Charting.Chart
            chart = New DataVisualization.Charting.Chart

            'Populate the chart with it's Chart Area.
            Dim chartArea As DataVisualization.Charting.ChartArea = chart.ChartAreas.Add("ChartArea1")
            chartArea.AxisX.TitleForeColor = fontColor
            chartArea.AxisY.TitleForeColor = fontColor
            chartArea.AxisY.TitleFont = New Font(fontFamily, chartArea.AxisY.TitleFont.Size)
            chartArea.AxisX.TitleFont = New Font(fontFamily, chartArea.AxisX.TitleFont.Size)
            ' Setting the minimum and maximum to the same value fixes auto-fitted axis labels at 7
            ' points, so auto-fit can wrap or angle them but not resize them.
            chartArea.AxisX.LabelAutoFitMinFontSize = 7
            chartArea.AxisX.LabelAutoFitMaxFontSize = 7
            chartArea.AxisY.LabelAutoFitMinFontSize = 7
            chartArea.AxisY.LabelAutoFitMaxFontSize = 7
            chartArea.AxisY.IsLabelAutoFit = True
            chartArea.AxisX.IsLabelAutoFit = True
            chartArea.AxisX.MajorGrid.LineColor = Color.LightGray
            chartArea.AxisY.MajorGrid.LineColor = Color.LightGray
            chartArea.AxisX.LabelStyle.ForeColor = fontColor
            chartArea.AxisY.LabelStyle.ForeColor = fontColor
            chartArea.AxisX.LabelStyle.Font = New Font(fontFamily, chartArea.AxisX.LabelStyle.Font.Size)
            ' An interval of 1 gives every category its own axis label instead of letting the axis
            ' skip some.
            chartArea.AxisX.Interval = 1
            chartArea.AxisY.LabelStyle.Format = labelFormat
            ' The percentage format replaces labelFormat for the Y axis labels only. Point labels
            ' further down still format with labelFormat.
            If showValuesAsPercentage Then
                chartArea.AxisY.LabelStyle.Format = "0%"
            End If
            ' The Y label font deliberately reuses the X label font size, so both axes match.
            chartArea.AxisY.LabelStyle.Font = New Font(fontFamily, chartArea.AxisX.LabelStyle.Font.Size)
            chartArea.BackColor = backGroundColor

            'Create a Series and populate it.
            Dim series As DataVisualization.Charting.Series = chart.Series.Add("Series1")
            series.ChartArea = "ChartArea1"
            chart.Series("Series1").Points.Clear()
            chart.Series("Series1").BackGradientStyle = DataVisualization.Charting.GradientStyle.None
            chart.Series("Series1").BackHatchStyle = DataVisualization.Charting.ChartHatchStyle.None
            chart.Series("Series1").Font = New Font(fontFamily, 6)
            chart.Series("Series1").LabelForeColor = fontColor
            ' Pie charts always take the palette so that slices differ. Other types use the single
            ' colour unless usePalette is set.
            If usePalette OrElse chartType = "Pie" Then
                chart.Series("Series1").Palette = palette
            Else
                chart.Series("Series1").Color = color
            End If
            chart.AntiAliasing = DataVisualization.Charting.AntiAliasingStyles.All

            ' i ends up as the index of the title about to be added: Count - 1 and then + 1 equals
            ' the old Count. On a new chart this goes from -1 to 0.
            Dim i As Integer = chart.Titles.Count - 1

            chart.Titles.Add("Title").Text = title
            i = i + 1
            chart.Titles(i).ForeColor = fontColor
            chart.Titles(i).Font = New Font(fontFamily, chartArea.AxisY.TitleFont.Size)

            Dim data As DataSet = New DataSet()
            Dim dt As DataTable = New DataTable()
            ' The local copy collects the caller's properties plus the defaults added below.
            ' Nothing is turned into "" so that the later string calls cannot fail.
            Dim chartCustomProperty = customProperties
            If String.IsNullOrEmpty(chartCustomProperty) Then
                chartCustomProperty = ""
            End If
            ' Assigning the caller's string first tests whether the chart accepts it. If it is
            ' rejected, the caller's part is dropped and only the generated defaults are kept. The
            ' final merged string is applied later, after the chart type is set.
            Try
                chart.Series("Series1").CustomProperties = chartCustomProperty
            Catch ex As Exception
                chartCustomProperty = ""
            End Try

            'Specifying the column mapping on the table.
            dt.Columns.Add(New DataColumn("X", GetType(String)))
            dt.Columns.Add(New DataColumn("Y", GetType(Double)))

            'sets the x and y axis gridline color
            chartArea.AxisX.LineColor = gridColor
            chartArea.AxisY.LineColor = gridColor
            chartArea.AxisX.MajorTickMark.LineColor = gridColor
            chartArea.AxisY.MajorTickMark.LineColor = gridColor
            chartArea.AxisX.LabelStyle.Enabled = True
            chartArea.AxisY.LabelStyle.Enabled = True

            ' 18665-Feature - HTML5 Charts Enhancement : Contemporay look for charts

            ' Chart has a border around it
            If Not chartCustomProperty.ToLower.Contains(("DrawingStyle").ToLower) Then
                ' Each default is appended only when the string does not already mention that
                ' property, tested as a case-insensitive substring, so values from the caller win.
                ' A comma is added only when the string is non-empty and does not already end with
                ' one. For example, "" becomes "DrawingStyle = Emboss", and "PointWidth=0.5"
                ' becomes "PointWidth=0.5,DrawingStyle = Emboss". A caller's "PieDrawingStyle"
                ' also contains "DrawingStyle", so it suppresses this default too.
                If Not String.IsNullOrEmpty(chartCustomProperty) AndAlso Not chartCustomProperty.EndsWith(",") Then
                    chartCustomProperty = chartCustomProperty + ","
                End If
                chartCustomProperty = chartCustomProperty + "DrawingStyle = Emboss"
            End If

            ' if chart type is not pie chart
            If showLabelInside AndAlso chartType <> "Pie" Then
                ' Non-pie charts with inside labels get BarLabelStyle Center by default, which
                ' centres each label within its bar.
                If Not chartCustomProperty.ToLower.Contains(("BarLabelStyle").ToLower) Then
                    If Not String.IsNullOrEmpty(chartCustomProperty) AndAlso Not chartCustomProperty.EndsWith(",") Then
                        chartCustomProperty = chartCustomProperty & ","
                    End If
                    chartCustomProperty = chartCustomProperty & "BarLabelStyle = Center"
                End If
            End If ' chart type is Pie
            If chartType = "Pie" Then
                ' The pie label position follows showValueAtEdge: Outside when set, Inside
                ' otherwise, in both cases unless the caller supplied PieLabelStyle.
                If showValueAtEdge Then
                    If Not chartCustomProperty.ToLower.Contains(("PieLabelStyle").ToLower) Then
                        If Not String.IsNullOrEmpty(chartCustomProperty) AndAlso Not chartCustomProperty.EndsWith(",") Then
                            chartCustomProperty = chartCustomProperty & ","
                        End If
                        chartCustomProperty = chartCustomProperty & "PieLabelStyle = Outside"
                    End If
                Else
                    If Not chartCustomProperty.ToLower.Contains(("PieLabelStyle").ToLower) Then
                        If Not String.IsNullOrEmpty(chartCustomProperty) AndAlso Not chartCustomProperty.EndsWith(",") Then
                            chartCustomProperty = chartCustomProperty & ","
                        End If
                        chartCustomProperty = chartCustomProperty & "PieLabelStyle = Inside"
                    End If
                End If
                ' The concave slice look is the pie default and is added independently of the
                ' label style.
                If Not chartCustomProperty.ToLower.Contains(("PieDrawingStyle").ToLower) Then
                    If Not String.IsNullOrEmpty(chartCustomProperty) AndAlso Not chartCustomProperty.EndsWith(",") Then
                        chartCustomProperty = chartCustomProperty & ","
                    End If
                    chartCustomProperty = chartCustomProperty & "PieDrawingStyle = Concave"
                End If
            End If

            ' if index array or value array is null, return nothing.
            If indexArray Is Nothing OrElse valueArray Is Nothing Then
                ' Reached for non-pie charts, or for "select!" titles, with a Nothing array. Pies
                ' with a Nothing index array already returned the placeholder above.
                Return Nothing
            End If
            ' limit is the last index shared by both arrays, so extra entries in the longer array
            ' are ignored. For example, 5 labels and 3 values add rows 0 to 2.
            Dim limit As Integer = indexArray.Length - 1
            If limit > valueArray.Length - 1 Then
                limit = valueArray.Length - 1
            End If
            ' Bar rows are added from last to first, so the point order is the reverse of the
            ' arrays. The inside-label loop further down walks indexArray backwards to match.
            If chartType = "Bar" Then
                For indexArrayx As Integer = limit To 0 Step -1
                    dt.Rows.Add(indexArray(indexArrayx), Convert.ToDouble(valueArray(indexArrayx)))
                Next
            Else
                For indexArrayx As Integer = 0 To limit
                    dt.Rows.Add(indexArray(indexArrayx), Convert.ToDouble(valueArray(indexArrayx)))
                Next
            End If
            data.Tables.Add(dt)
            series.BorderWidth = 2
            chart.Series("Series1").XValueMember = "X"
            chart.Series("Series1").YValueMembers = "Y"
            chartArea.AxisX.Title = indexAxisTitle
            chartArea.AxisY.Title = valueAxisTitle

            'Choosing chart Type
            Select Case chartType
                Case "Bar"
                    ' For Bar charts the angle is applied to the Y axis labels, while Column and
                    ' Line apply it to the X axis labels.
                    chartArea.AxisY.LabelStyle.Angle = labelAngle
                    series.ChartType = DataVisualization.Charting.SeriesChartType.Bar
                    If Not chartCustomProperty.ToLower.Contains(("PixelPointWidth").ToLower) Then
                        ' barThickness becomes a pixel width. For example, 20 gives
                        ' "PixelPointWidth = 20", unless the caller's string already set
                        ' PixelPointWidth.
                        Dim pixelPointWidth = "PixelPointWidth = " & barThickness
                        If Not String.IsNullOrEmpty(chartCustomProperty) AndAlso Not chartCustomProperty.EndsWith(",") Then
                            chartCustomProperty = chartCustomProperty & ","
                        End If
                        chartCustomProperty = chartCustomProperty & pixelPointWidth
                    End If
                    If SetIndexLabelBold Then
                        ' this code is used to bolden the label
                        Dim indexLabel As System.Drawing.Font = New Font(chartArea.AxisX.TitleFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                        chartArea.AxisX.TitleFont = indexLabel
                        chartArea.AxisX.TitleForeColor = fontColor
                    End If
                    If SetValueIndexInBold Then
                        Dim valueLabel As System.Drawing.Font = New Font(chartArea.AxisY.TitleFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                        chartArea.AxisY.TitleFont = valueLabel
                        chartArea.AxisY.TitleForeColor = fontColor
                    End If

                Case "Column"
                    chartArea.AxisX.LabelStyle.Angle = labelAngle
                    series.ChartType = DataVisualization.Charting.SeriesChartType.Column
                    If Not chartCustomProperty.ToLower.Contains(("PixelPointWidth").ToLower) Then
                        Dim pixelPointWidth = "PixelPointWidth = " & barThickness
                        If Not String.IsNullOrEmpty(chartCustomProperty) AndAlso Not chartCustomProperty.EndsWith(",") Then
                            chartCustomProperty = chartCustomProperty & ","
                        End If
                        chartCustomProperty = chartCustomProperty & pixelPointWidth
                    End If
                    If SetIndexLabelBold Then
                        ' this code is used to bolden the label
                        Dim indexLabel As System.Drawing.Font = New Font(chartArea.AxisX.TitleFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                        chartArea.AxisX.TitleFont = indexLabel
                        chartArea.AxisX.TitleForeColor = fontColor
                    End If
                    If SetValueIndexInBold Then
                        Dim valueLabel As System.Drawing.Font = New Font(chartArea.AxisY.TitleFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                        chartArea.AxisY.TitleFont = valueLabel
                        chartArea.AxisY.TitleForeColor = fontColor

                    End If
                ' Line charts receive the same PixelPointWidth default and bold-title handling as
                ' Bar and Column.
                Case "Line"
                    chartArea.AxisX.LabelStyle.Angle = labelAngle
                    series.ChartType = DataVisualization.Charting.SeriesChartType.Line
                    If Not chartCustomProperty.ToLower.Contains(("PixelPointWidth").ToLower) Then
                        Dim pixelPointWidth = "PixelPointWidth = " & barThickness
                        If Not String.IsNullOrEmpty(chartCustomProperty) AndAlso Not chartCustomProperty.EndsWith(",") Then
                            chartCustomProperty = chartCustomProperty & ","
                        End If
                        chartCustomProperty = chartCustomProperty & pixelPointWidth
                    End If
                    If SetIndexLabelBold Then
                        ' this code is used to bolden the label
                        Dim indexLabel As System.Drawing.Font = New Font(chartArea.AxisX.TitleFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                        chartArea.AxisX.TitleFont = indexLabel
                        chartArea.AxisX.TitleForeColor = fontColor
                    End If
                    If SetValueIndexInBold Then
                        Dim valueLabel As System.Drawing.Font = New Font(chartArea.AxisY.TitleFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                        chartArea.AxisY.TitleFont = valueLabel
                        chartArea.AxisY.TitleForeColor = fontColor
                    End If
                Case "Pie"
                    chart.Series("Series1").BorderColor = Color.LightGray
                    chart.Series("Series1").BorderWidth = 1
                    series.ChartType = DataVisualization.Charting.SeriesChartType.Pie
                    ' Pie charts show no category axis, so the legend carries the index axis title
                    ' instead. It is styled bold when SetIndexLabelBold is set and otherwise
                    ' copies the axis title font.
                    Dim legend As DataVisualization.Charting.Legend = chart.Legends.Add("Legend")
                    legend.Title = indexAxisTitle
                    If SetIndexLabelBold Then
                        ' this code is used to bolden the label
                        Dim indexLabel As System.Drawing.Font = New Font(chartArea.AxisX.TitleFont.FontFamily, 10, FontStyle.Bold, GraphicsUnit.Point)
                        legend.TitleFont = indexLabel
                        legend.TitleForeColor = fontColor
                    Else
                        legend.TitleFont = chartArea.AxisX.TitleFont
                        legend.TitleForeColor = fontColor
                    End If
                    legend.ForeColor = fontColor
                    legend.Font = New Font(fontFamily, legend.Font.Size)
            End Select

            ' The merged string is applied here, after the chart type is set. Unlike the earlier
            ' test assignment, this one is not wrapped in a Try.
            chart.Series("Series1").CustomProperties = chartCustomProperty
            chart.DataSource = data

            If chart.DataSource Is Nothing Then
                ' This will happen if we are using data source as a stored procedure
                Return Nothing
            End If
            ' DataBind turns each DataTable row into a point of Series1, so every loop that styles
            ' points has to run after this call.
            chart.DataBind()

            ' this code is used to set label color to white and to set the Text to Append the Category name
            If chartType = "Pie" AndAlso Not SetIndexLabelBold Then
                'Code for pie chart labels

                For Each point As DataVisualization.Charting.DataPoint In chart.Series("Series1").Points
                    ' The label is displayed in the legend
                    If showValueAtEdge Then
                        ' Pie label styling runs only when SetIndexLabelBold is off. Labels
                        ' outside the pie sit on the background and use fontColor, while labels
                        ' inside sit on the slices and take a contrasting colour from the palette.
                        point.LabelForeColor = fontColor
                    Else
                        point.LabelForeColor = GetLabelColorFromPalette(palette)
                    End If
                    point.Font = New Font(fontFamily, point.Font.Size)
                    ' YValues(0) holds the single Y value bound from the Y column. The slice label
                    ' shows that value in labelFormat, while "#AXISLABEL" makes the legend entry
                    ' show the point's X text.
                    Dim value As Double = point.YValues(0)
                    point.Label = value.ToString(labelFormat)
                    point.LegendText = "#AXISLABEL"
                Next
            End If

            ' This branch is for non-pie charts with values at the bar ends. Every label is placed
            ' outside in fontColor, and on Bar charts the longer bars then get their label moved
            ' inside.
            If showValueAtEdge AndAlso chartType <> "Pie" Then
                ' for bar and column charts
                For Each point As DataVisualization.Charting.DataPoint In chart.Series("Series1").Points
                    ' The label is displayed in the legend
                    point.MarkerStyle = DataVisualization.Charting.MarkerStyle.None
                    point.CustomProperties = "BarLabelStyle = Outside"
                    point.Font = New Font(fontFamily, point.Font.Size)
                    point.LabelForeColor = fontColor
                    Dim value As Double = point.YValues(0)
                    point.Label = value.ToString(labelFormat)
                Next

                ' Get the max value
                Dim maxValue As Decimal = Decimal.MinValue
                ' The maximum is taken over the whole valueArray, including entries past limit.
                ' Starting from Decimal.MinValue keeps all-negative arrays correct; for example,
                ' {3, 10, 7} gives 10.
                For Each d As Decimal In valueArray
                    If maxValue < d Then
                        maxValue = d
                    End If
                Next

                For Each point As DataVisualization.Charting.DataPoint In chart.Series("Series1").Points
                    ' The label is displayed in the legend
                    point.MarkerStyle = DataVisualization.Charting.MarkerStyle.None
                    Dim yval As Double = point.YValues(0)
                    point.Label = yval.ToString(labelFormat)
                    point.Font = New Font(fontFamily, point.Font.Size)
                    point.LabelForeColor = fontColor
                    point.CustomProperties = "BarLabelStyle = Outside"

                    If chartType = "Bar" Then
                        ' For Bar charts, a bar longer than half the maximum has room for its
                        ' label inside its right end, so the label moves there in a colour that
                        ' contrasts with the bar fill. With a maximum of 10 the threshold is 5: a
                        ' bar of 7 gets an inside label, and a bar of 3 keeps its outside label in
                        ' fontColor.
                        If Convert.ToDouble(maxValue / 2) < yval Then
                            Dim labelColor As Color = GetLabelColorFromColor(backGroundColor)
                            If usePalette Then
                                labelColor = GetLabelColorFromPalette(palette)
                            Else
                                labelColor = GetLabelColorFromColor(color)
                            End If
                            point.LabelForeColor = labelColor
                            point.CustomProperties = "BarLabelStyle = Right"
                        End If
                    End If
                Next
            Else
                ' Inside labels for non-pie charts put the category names on the bars themselves,
                ' so the X axis labels are turned off to avoid showing them twice.
                If Not showValueAtEdge Then
                    If showLabelInside AndAlso chartType <> "Pie" Then
                        'code for bar and column charts
                        If chart.Series("Series1").Points.Count = indexArray.Length Then
                            ' This runs only when the bound point count equals the number of
                            ' labels, which means both arrays had the same length. With 4 labels
                            ' and 3 values the step is skipped, because indexing by position would
                            ' no longer line up.
                            Dim pointCount As Integer = 0
                            Dim loopValue As Integer = 1
                            ' Column and Line labels contrast with the background. Bar labels
                            ' contrast with the bar fill, which comes from the palette or the
                            ' single colour.
                            Dim labelColor As Color = GetLabelColorFromColor(backGroundColor)
                            chartArea.AxisX.LabelStyle.Enabled = False
                            If chartType = "Bar" Then
                                ' This walks indexArray backwards to match the reversed Bar rows.
                                ' With 3 labels, point 0 gets indexArray(2), point 1 gets
                                ' indexArray(1) and point 2 gets indexArray(0).
                                pointCount = indexArray.Length - 1
                                loopValue = -1
                                If usePalette Then
                                    labelColor = GetLabelColorFromPalette(palette)
                                Else
                                    labelColor = GetLabelColorFromColor(color)
                                End If
                            End If

                            For Each point As DataVisualization.Charting.DataPoint In chart.Series("Series1").Points
                                'code for bar and column charts
                                ' The label is displayed in the legend
                                point.MarkerStyle = DataVisualization.Charting.MarkerStyle.None
                                point.CustomProperties = "BarLabelStyle = Center" ' make this changes according to change of index axis
                                point.LabelForeColor = labelColor
                                point.Font = New Font(fontFamily, point.Font.Size)
                                'For column charts , we place the label inside the chart
                                point.Label = indexArray(pointCount)
                                pointCount = pointCount + loopValue
                            Next
                        End If
                    End If
                End If
            End If
            Return chart
        End Function

#Region "Get label Color"

        ''' <summary>
        ''' Looks up a colour name among the KnownColor names, ignoring case; for example, "navy"
        ''' resolves to Navy. An unknown name or Nothing falls back to White, which the Color
        ''' overload turns into Black text.
        ''' </summary>
        Public Shared Function GetLabelColorFromColor(ByVal baseColor As String) As Color
            Dim namesArray As String() = System.Enum.GetNames(GetType(KnownColor))
            ' GetNames and GetValues both list the enum members in the same order, so the same
            ' index refers to the same member in both arrays.
            Dim intValues As Integer() = CType(System.Enum.GetValues(GetType(KnownColor)), Integer())
            Dim baseColorX As Color
            Dim found As Boolean = False
            For index As Integer = 0 To namesArray.Length - 1
                If String.Equals(baseColor, namesArray(index), StringComparison.InvariantCultureIgnoreCase) Then
                    baseColorX = Color.FromKnownColor(CType(intValues(index), KnownColor))
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                baseColorX = Color.White
            End If
            Return GetLabelColorFromColor(baseColorX)
        End Function

        ''' <summary>
        ''' Chooses black or white text for a fill colour from three measures. The white flag is
        ''' cleared when R and G, or B and G, both exceed 100, or when R and B are both below 20.
        ''' range is |B-R| + |B-G| + |G-R|, the spread between channels. mag is R+G+B, from 0 to
        ''' 765.
        ''' </summary>
        Public Shared Function GetLabelColorFromColor(ByVal baseColor As Color) As Color

            Dim white As Boolean = True
            If (baseColor.R > 100 AndAlso baseColor.G > 100) OrElse _
                (baseColor.B > 100 AndAlso baseColor.G > 100) OrElse _
                (baseColor.R < 20 AndAlso baseColor.B < 20) _
                Then
                white = False
            End If

            Dim range As Integer
            If Math.Abs(CInt(baseColor.B) - CInt(baseColor.R)) > Math.Abs(CInt(baseColor.R) - CInt(baseColor.B)) Then
                range = CByte(Math.Abs(CInt(baseColor.B) - CInt(baseColor.R)))
            Else
                range = CByte(Math.Abs(CInt(baseColor.R) - CInt(baseColor.B)))
            End If

            ' Each channel difference is at most 255, so the CByte conversions cannot overflow,
            ' and range stays at or below 510.
            If Math.Abs(CInt(baseColor.B) - CInt(baseColor.G)) > Math.Abs(CInt(baseColor.G) - CInt(baseColor.B)) Then
                range += CByte(Math.Abs(CInt(baseColor.B) - CInt(baseColor.G)))
            Else
                range += CByte(Math.Abs(CInt(baseColor.G) - CInt(baseColor.B)))
            End If

            If Math.Abs(CInt(baseColor.G) - CInt(baseColor.R)) > Math.Abs(CInt(baseColor.R) - CInt(baseColor.G)) Then
                range += CByte(Math.Abs(CInt(baseColor.G) - CInt(baseColor.R)))
            Else
                range += CByte(Math.Abs(CInt(baseColor.R) - CInt(baseColor.G)))
            End If

            ' find the brightness
            Dim mag As Integer
            mag = CInt(baseColor.B)
            mag += CInt(baseColor.G)
            mag += CInt(baseColor.R)

            ' Very dark fills always get white text. For example, Navy (0,0,128) has mag 128.
            If mag < 250 Then
                Return Color.White
            End If
            ' Mid-dark fills get white text only if the flag survived. Orange (255,165,0) has mag
            ' 420 but the flag is cleared by R and G.
            If mag < 450 AndAlso white Then
                Return Color.White
            End If
            ' Greyish mid-tone fills also get white text. Gray (128,128,128) has range 0 and mag
            ' 384, so it returns White. Orange has range 510 and falls through to Black.
            If range < 150 AndAlso mag < 450 Then
                Return Color.White
            End If

            Return Color.Black

        End Function

#End Region

#End Region

    End Class

End Namespace
