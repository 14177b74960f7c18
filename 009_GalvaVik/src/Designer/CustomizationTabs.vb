Imports System.IO
Imports System.Xml.Serialization

Namespace Designer

    ''' <summary>
    ''' The code and formula tabs each kind of control offers, read once from CustomizationTabs.xml
    ''' in the designer folder (a list of Control entries, as DatabaseFormulaTab.xml lists them for
    ''' database fields), and the tab pages the block editor shows for a selected control.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True), XmlRoot("CustomizationTabs")> _
    Public Class CustomizationTabs

        Private Const customTabsFileName As String = "CustomizationTabs.xml"
        Private Shared customTabsFilePath As String = SharedUtils.GetDesignerPath("", customTabsFileName)

        Public Shared VBLang As New ActiproSoftware.SyntaxEditor.AdvanceVBSyntaxLanguage()

        Public Shared CSLang As New ActiproSoftware.SyntaxEditor.AdvanceCSharpSyntaxLanguage()

        ' is used to simply colour all tokens/errors
        Public Shared ErrorLang As New ActiproSoftware.SyntaxEditor.Addons.Dynamic.DynamicSyntaxLanguage()

        Private Shared _customTabs As CustomizationTabs = Nothing
        Private Shared _formulaTab As GalvaVik.DesignerUI.FormulaTabInPagesTab
        Private Shared _dataSourceTab As GalvaVik.DesignerUI.DataSourceTab
        Private Shared _codeTab As CodeTabs

        Private controlField() As ControlType
        ' tab list according to the control types
        Private _CodeTabList As New Hashtable

        <XmlElement("Control")> _
        Public Property Control() As ControlType()
            Get
                Return Me.controlField
            End Get
            Set(ByVal value As ControlType())
                Me.controlField = value
            End Set
        End Property

        Friend Shared ReadOnly Property CustomTabs() As CustomizationTabs
            Get
                ' The file is read once and cached; if reading or deserializing fails, Nothing is
                ' returned and the next call tries again.
                If _customTabs IsNot Nothing Then Return _customTabs
                Try
                    Dim mySerializer As New XmlSerializer(GetType(CustomizationTabs))
                    Using sr As New StreamReader(customTabsFilePath)
                        _customTabs = CType(mySerializer.Deserialize(sr), CustomizationTabs)
                    End Using
                Catch e As Exception
                End Try
                Return _customTabs
            End Get
        End Property

        ''' <summary>
        ''' The entry of a control type (or the type it is treated as): one naming its sub type is
        ''' preferred to one with none; an entry limited to inside or outside item templates
        ''' (InsideRecordGrid "true"/"false") only fits there.
        ''' </summary>
        Friend Shared Function GetCtrl(ByVal ctrlType As String, ByVal ctrlSubClass As String, ByVal insideItemTemplate As Boolean, ByVal treatAs As String) As ControlType
            Dim tabs As CustomizationTabs = CustomTabs
            If tabs Is Nothing OrElse tabs.Control Is Nothing Then Return Nothing
            Dim typeName As String = If(String.IsNullOrEmpty(treatAs), ctrlType, treatAs)
            Dim general As ControlType = Nothing
            For Each ctrl As ControlType In tabs.Control
                If Not String.Equals(ctrl.Type, typeName, StringComparison.InvariantCultureIgnoreCase) Then Continue For
                If ctrl.InsideRecordGrid <> "" AndAlso Not String.Equals(ctrl.InsideRecordGrid, insideItemTemplate.ToString(), StringComparison.InvariantCultureIgnoreCase) Then Continue For
                If String.Equals(ctrl.SubType, ctrlSubClass, StringComparison.InvariantCultureIgnoreCase) Then Return ctrl
                If ctrl.SubType = "" AndAlso general Is Nothing Then general = ctrl
            Next
            Return general
        End Function

        Friend Function GetTabList(ByVal uiType As String, ByVal subClass As String, ByVal insideItemTemplate As Boolean, ByVal treatAs As String) As CodeTabType()
            Dim key As String = BaseClasses.Utils.StringUtils.InvariantUCase(uiType & "_" & subClass & "_" & insideItemTemplate.ToString() & "_" & treatAs)
            If _CodeTabList.Contains(key) Then
                Return CType(_CodeTabList(key), CodeTabType())
            End If
            Dim ctrl As ControlType = GetCtrl(uiType, subClass, insideItemTemplate, treatAs)
            If ctrl Is Nothing Then Return Nothing
            ' Only found controls are cached, so a missing type is searched again on every call.
            _CodeTabList.Add(key, ctrl.CodeTab)
            Return ctrl.CodeTab
        End Function

        ''' <summary>The compositor of the block editor's current definition named controlName.</summary>
        Private Shared Function GetComp(ByVal controlName As String) As Cdf.ComponentAttributeGroup
            Dim page As GalvaVik.DesignerUI.DesignAndPreviewPage = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage
            If page Is Nothing OrElse page.blockEditor Is Nothing OrElse page.blockEditor.CompDef Is Nothing OrElse controlName = "" Then Return Nothing
            Return page.blockEditor.CompDef.GetCompositor(controlName, False)
        End Function

        ''' <summary>The formula tab, set to the control, when its kind has formulas; otherwise Nothing.</summary>
        Friend Shared Function GetFormulaTab(ByVal controlName As String) As GalvaVik.DesignerUI.FormulaTabInPagesTab
            Dim comp As Cdf.ComponentAttributeGroup = GetComp(controlName)
            If comp Is Nothing Then Return Nothing
            Dim ctrlSubClass As String = ""
            If comp.IsAttributePresent("FieldValueStyle") Then
                ctrlSubClass = comp.GetAttribute("FieldValueStyle")
            ElseIf comp.IsAttributePresent("FieldDisplayStyle") Then
                ctrlSubClass = comp.GetAttribute("FieldDisplayStyle")
            ElseIf comp.IsAttributePresent("ControlClass") Then
                ctrlSubClass = comp.GetAttribute("ControlClass")
            End If
            Dim insideItemTemplate As Boolean = BaseClasses.Utils.StringUtils.InvariantEquals(comp.GetAttribute("InsideItemTemplate", "false"), "true", True)
            Dim ctrl As ControlType = GetCtrl(comp.GetAttribute("Type", ""), ctrlSubClass, insideItemTemplate, comp.GetPropertyString("InternalUse:TreatAs", True, ""))
            If ctrl Is Nothing OrElse ctrl.FormulaTab Is Nothing Then Return Nothing
            ' Only one tab instance is kept; any earlier instance returned here is disposed.
            If _formulaTab IsNot Nothing Then _formulaTab.Dispose()
            _formulaTab = New GalvaVik.DesignerUI.FormulaTabInPagesTab
            _formulaTab.ResetOnNextVisit(comp)
            Return _formulaTab
        End Function

        ''' <summary>The data source tab, set to the control; Nothing when the name is no control of the page. One tab serves
        ''' every control: the tab the editor shows is the block editor's DataSourceTab, which the query wizard refreshes.</summary>
        Friend Shared Function GetDataSourceTab(ByVal controlName As String) As GalvaVik.DesignerUI.DataSourceTab
            Dim comp As Cdf.ComponentAttributeGroup = GetComp(controlName)
            If comp Is Nothing Then Return Nothing
            If _dataSourceTab Is Nothing OrElse _dataSourceTab.IsDisposed Then _dataSourceTab = New GalvaVik.DesignerUI.DataSourceTab
            _dataSourceTab.ResetOnNextVisit(comp, True)
            Return _dataSourceTab
        End Function

        ''' <summary>The code tab of the control (or of the page, for a page method name); Nothing when no code applies to it.</summary>
        Friend Shared Function GetCodeTab(ByVal controlName As String) As CodeTabs
            Dim page As GalvaVik.DesignerUI.DesignAndPreviewPage = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage
            If page Is Nothing OrElse page.blockEditor Is Nothing OrElse page.blockEditor.CompDef Is Nothing OrElse controlName = "" Then Return Nothing
            If _codeTab IsNot Nothing Then _codeTab.Dispose()
            _codeTab = New CodeTabs
            If Not _codeTab.InitializeTabs(page.blockEditor.CompDef, controlName) Then Return Nothing
            Return _codeTab
        End Function

    End Class

End Namespace
