' Answers a page-generation template's questions about one PageDefinition and the schema it is
' bound to: table and column names, text box sizes, filters, child panels, menus and the
' serialized page XML. Each constructor stores the page definition and schema manager, creates
' empty lookup tables and registers itself as the shared Instance, so Instance returns the most
' recently built object. Panel state carries across calls: SetCurrentPanel selects a panel once
' and records it in ProcessedPanelList, ReturnToPanel reselects a recorded panel, and IsMobile,
' GetPanelOptions and MultiLineAttribute read whichever panel is current. Some calls work in pairs
' whose order matters: SetSearchFields collects names that GetSearchFields returns and then
' clears, and ConvertPanelToDelimiter fills the table that GetChildPanelNameFromList reads later.
Imports System.IO
Imports System.Web
Imports System.Runtime.InteropServices
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Security.Cryptography
Imports GalvaVik.Parser
Imports System.Web.UI.WebControls

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

<System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
Public Class MigrationNewPageTransformCodeGen
#Region "Fields"

    Private Enum SelfAttributeName
        Name
        Type
        GenerateDirectory
        Layout
        DisplayName
        Description
    End Enum

#End Region

#Region "Properties"

    Friend Property PageDef() As PageDefinition

    Friend Property SchemaMgr() As SchemaManagement.SchemaManager

    ''' <summary>
    ''' Cached XML form of PageDef. The second constructor can supply it, and
    ''' GetSeriliazedPageDefInst builds it on first use while it is still Nothing.
    ''' </summary>
    Private _pageDefSerInst As String
    Public Property PageDefSerInst() As String
        Get
            Return _pageDefSerInst
        End Get
        Set(ByVal Value As String)
            _pageDefSerInst = Value
        End Set
    End Property

    Private _panelIndex As Integer = 0
    Public Property PanelIndex() As Integer
        Get
            Return _panelIndex
        End Get
        Set(ByVal Value As Integer)
            _panelIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' The panel chosen by SetCurrentPanel or ReturnToPanel. It stays Nothing until one of them
    ''' succeeds, and members that read it without a check throw until then.
    ''' </summary>
    Friend Property CurrentPanel() As PanelControl = Nothing

    ''' <summary>
    ''' Reads the backing field of the CurrentPanel auto-property, so it throws a
    ''' NullReferenceException while no panel is current.
    ''' </summary>
    Public Function GetCurrentPanelName() As String
        Return _currentPanel.Name
    End Function

    ''' <summary>
    ''' A comma-terminated list built by SetSearchFields, such as "A,B,", and emptied by
    ''' GetSearchFields.
    ''' </summary>
    Private _searchField As String = ""
    Public Property SearchField() As String
        Get
            Return _searchField
        End Get
        Set(ByVal value As String)
            _searchField = value
        End Set
    End Property

    Private _isTabContainerSet As Boolean = False
    Public Property IsTabContainerSet() As Boolean
        Get
            Return _isTabContainerSet
        End Get
        Set(ByVal value As Boolean)
            _isTabContainerSet = value
        End Set
    End Property

    Private _tabContainerHashTab As Hashtable
    Public Property TabContainerHashTab() As Hashtable
        Get
            Return _tabContainerHashTab
        End Get
        Set(ByVal value As Hashtable)
            _tabContainerHashTab = value
        End Set
    End Property

    ''' <summary>
    ''' Maps each selected panel's name, upper-cased with the invariant culture, to its
    ''' PanelControl. A panel that is already in this table cannot be selected again through
    ''' SetCurrentPanel.
    ''' </summary>
    Private _processedPanelList As Hashtable = Nothing

    Public Property ProcessedPanelList() As Hashtable
        Get
            Return _processedPanelList
        End Get
        Set(ByVal value As Hashtable)
            _processedPanelList = value
        End Set
    End Property

    Private _currentContainer As String = ""

    Public Property CurrentContainer() As String
        Get
            Return _currentContainer
        End Get
        Set(ByVal value As String)
            _currentContainer = value
        End Set
    End Property

    Private _aboveTableFilterCount As Integer = 0

    ''' <summary>
    ''' Default indexed property that counts the panel's filters whose Format is AboveTable. A
    ''' Nothing panel or a missing Filters array gives 0, and the count is recomputed on every read.
    ''' </summary>
    Default Friend ReadOnly Property AboveTableFilterCount(ByVal pnl As PanelControl) As Integer
        Get
            Dim filterCount As Integer = 0
            If (Not pnl Is Nothing) Then
                If (Not pnl.Filters Is Nothing) Then
                    For Each fc As FilterControl In pnl.Filters
                        If (fc.Format = FilterFormatType.AboveTable) Then
                            filterCount += 1
                        End If
                    Next
                End If

            End If
            Return filterCount
        End Get
    End Property

#End Region

#Region "Member Function"

    ''' <summary>
    ''' Each key joins controlName, RowIndex, ColumnIndex and a per-cell counter with no separator,
    ''' and each value is a child panel name. ConvertPanelToDelimiter writes it and
    ''' GetChildPanelNameFromList reads it.
    ''' </summary>
    Private _layoutChildPanelList As Hashtable
    Public Property LayoutChildPanelList() As Hashtable
        Get
            Return _layoutChildPanelList
        End Get
        Set(ByVal Value As Hashtable)
            _layoutChildPanelList = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates empty panel, tab-container and layout tables and registers this object as the shared
    ''' Instance, which any later construction replaces.
    ''' </summary>
    Friend Sub New(ByVal pageDef As PageDefinition, ByVal SchemaManager As SchemaManagement.SchemaManager)
        Me.PageDef = pageDef
        Me.SchemaMgr = SchemaManager
        Me.ProcessedPanelList = New Hashtable
        Me.TabContainerHashTab = New Hashtable
        Me.LayoutChildPanelList = New Hashtable
        _instance = Me
    End Sub

    ''' <summary>
    ''' Returns the most recently constructed object, or Nothing before any has been built.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As MigrationNewPageTransformCodeGen
        Get
            Return _instance
        End Get
    End Property


    ''' <summary>
    ''' Works like the two-argument constructor but seeds PageDefSerInst, so
    ''' GetSeriliazedPageDefInst returns the supplied XML instead of serializing PageDef.
    ''' </summary>
    Friend Sub New(ByVal pageDef As PageDefinition, ByVal SchemaManager As SchemaManagement.SchemaManager, ByVal PageDefInst As String)
        Me.PageDef = pageDef
        Me.SchemaMgr = SchemaManager
        Me.PageDefSerInst = PageDefInst
        Me.ProcessedPanelList = New Hashtable
        Me.TabContainerHashTab = New Hashtable
        Me.LayoutChildPanelList = New Hashtable
        _instance = Me
    End Sub

    Public Function CurrentDateFormat() As String
        Return AppWizardUtils.CurrentCultureDateFormat
    End Function

    ''' <summary>
    ''' Copies the PDF report template next to the page's layout file under a name that includes the
    ''' button, unless that target already exists. It does nothing when PageDef.Self is Nothing or
    ''' the layout path does not end in ".html", and it returns "" whenever it completes. Cutting
    ''' four characters keeps the dot, so "Orders.html" with button "Print" becomes
    ''' "Orders.Print.report".
    ''' </summary>
    Public Function CopyButtonSpecificReportsFile(ByVal button As String) As String
        Dim pdfreport As String = ""
        Dim pdftemplate As String = SharedUtils.GetCombinedPath("ProjectTemplates", "Reports", "PDF.ButtonSpecific.report")
        If Not PageDef.Self Is Nothing Then
            pdfreport = GalvaVik.Designer.SharedUtils.GetApplicationPath(PageDef.Self.Layout, "", "")
        End If
        If pdfreport.EndsWith(".html") Then
            pdfreport = pdfreport.Substring(0, pdfreport.Length - 4) & button & ".report"
            If File.Exists(pdftemplate) And Not File.Exists(pdfreport) Then
                File.Copy(pdftemplate, pdfreport)
                FileUtils.SetFileReadOnly(pdfreport, False)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Follows the same steps as CopyButtonSpecificReportsFile with the Word template and a ".word"
    ''' extension. For example, "Orders.html" with button "Print" becomes "Orders.Print.word".
    ''' </summary>
    Public Function CopyButtonSpecificWordReportsFile(ByVal button As String) As String
        Dim pdfreport As String = ""

        Dim wordtemplate As String = SharedUtils.GetCombinedPath("ProjectTemplates", "Reports", "WordReport.ButtonSpecific.word")
        If Not PageDef.Self Is Nothing Then
            pdfreport = GalvaVik.Designer.SharedUtils.GetApplicationPath(PageDef.Self.Layout, "", "")
        End If
        If pdfreport.EndsWith(".html") Then
            pdfreport = pdfreport.Substring(0, pdfreport.Length - 4) & button & ".word"
            If File.Exists(wordtemplate) And Not File.Exists(pdfreport) Then
                File.Copy(wordtemplate, pdfreport)
                FileUtils.SetFileReadOnly(pdfreport, False)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns '$' for .NET 3, .NET3.5 and .NET 4.0 and ':' when they push back and use older version
    ''' Used to fill in the binder for the ENTERKEY changes
    ''' </summary>
    ''' <returns></returns>
    Public Function GetEnterKeyBinder() As String
        Dim enterkeybind As String = "$"
        Dim enterkeybind_1_1 As String = "$"
        Dim enterKeyBindPrevious As String = ":"

        ' Version 1.1 and versions 3.5, 4.0 and 4.5 all yield "$". Any other framework value falls
        ' through to ":".
        Dim wichframework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
        Select Case wichframework
            Case DesignerSettings.WhichFrameworkVersion.v1_1
                Return enterkeybind_1_1
            Case DesignerSettings.WhichFrameworkVersion.v3_5, DesignerSettings.WhichFrameworkVersion.v4_0, DesignerSettings.WhichFrameworkVersion.v4_5
                Return enterkeybind
            Case Else
                Return enterKeyBindPrevious
        End Select

    End Function

    ''' <summary>
    ''' Gets the number of field labels in the specified panel.
    ''' </summary>
    ''' <param name="panelName"></param>
    ''' <returns></returns>
    Public Function GetFieldLabelCount(ByVal panelName As String) As Integer
        ' GetCurrentPanel resolves panels that have not been processed yet, so this works before
        ' SetCurrentPanel is called. An unknown panel or a missing FieldLabels array gives 0.
        Dim panel As PanelControl = Me.GetCurrentPanel(panelName)
        If (Not panel Is Nothing) Then
            If (Not panel.FieldLabels Is Nothing) Then
                Return panel.FieldLabels.Length
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Gets the number of field values in the specified panel.
    ''' </summary>
    ''' <param name="panelName"></param>
    ''' <returns></returns>
    Public Function GetFieldValueCount(ByVal panelName As String) As Integer
        ' An unknown panel or a missing FieldValues array gives 0.
        Dim panel As PanelControl = Me.GetCurrentPanel(panelName)
        If (Not panel Is Nothing) Then
            If (Not panel.FieldValues Is Nothing) Then
                Return panel.FieldValues.Length
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Gets the child count whose default location is AltRow.
    ''' </summary>
    ''' <param name="panelName">The name of the parent panel.</param>
    ''' <returns>The child count whose default location is AltRow.</returns>	
    Public Function GetNumberOfAltRowChildPanel(ByVal panelName As String) As Integer
        Dim number As Integer = 0
        ' parentPanel is not checked, so an unknown name throws on parentPanel.Name. The location
        ' test reads the parent rather than pnl, so it is the same on every pass. The result is
        ' therefore 0 when the parent's child default location is not AltRow, and otherwise it is
        ' the number of panels whose InsideControl equals the parent's name.
        Dim parentPanel As PanelControl = Me.GetCurrentPanel(panelName)
        For Each pnl As PanelControl In Me.PageDef.Panels
            If pnl.InsideControl = parentPanel.Name And PanelTemplateManager.GetChildDefaultLocation(parentPanel) = PanelsLocationType.AltRow Then
                number += 1
            End If
        Next
        Return number
    End Function

    ''' <summary>
    ''' Gets the filter count based on the format in the specified panel.
    ''' </summary>
    ''' <param name="filterformat">The format for which to return the filter count.</param>
    ''' <param name="panelName">The name of the panel for which to return the filter count.</param>
    ''' <returns>The filter count.</returns>
    Public Function GetFilterCount(ByVal filterformat As String, ByVal panelName As String) As Integer

        ' Only two formats are counted: "AboveTable" through the default indexer, and "None" as
        ' the length of the whole filter array. Any other format string gives 0, as does "None"
        ' for a missing panel.
        Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
        If (filterformat = FilterFormatType.AboveTable.ToString()) Then
            Return Me.AboveTableFilterCount(pnl)
        ElseIf (filterformat.ToString() = FilterFormatType.None.ToString() AndAlso Not pnl Is Nothing AndAlso Not pnl.Filters Is Nothing) Then
            Return pnl.Filters.Length
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns '$_' for .NET 3, .NET3.5 and .NET 4.0 and ':' when they push back and use older version
    ''' Used to fill in the binder for the ENTERKEY changes for page buttons
    ''' </summary>
    ''' <returns></returns>
    Public Function GetPageButtonEnterKeyBinder() As String
        Dim enterKeyBind As String = "$_"
        Dim enterKeyBind1x As String = "$_"
        Dim enterKeyBind_Previous As String = ":"

        ' Uses the same framework switch as GetEnterKeyBinder. Versions 1.1, 3.5, 4.0 and 4.5 give
        ' "$_", and every other value gives ":".
        Dim wichframework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
        Select Case wichframework
            Case DesignerSettings.WhichFrameworkVersion.v3_5, DesignerSettings.WhichFrameworkVersion.v4_0, DesignerSettings.WhichFrameworkVersion.v4_5
                Return enterKeyBind
            Case DesignerSettings.WhichFrameworkVersion.v1_1
                Return enterKeyBind1x
            Case Else
                Return enterKeyBind_Previous
        End Select

    End Function

    ''' <summary>
    ''' For all the strings that makes the Page Title this method will generate the GetResourceValue function
    ''' </summary>
    ''' <param name="pageTitle">The complete string from the pagedef basic tab which can have multiple resource values</param>
    ''' <returns></returns>
    Public Function GetPageTitle(ByVal pageTitle As String) As String
        ' Only the first "{" and the first "}" split the title into pieces. A brace after
        ' position 0 splits before it and after the first "}" that follows it, when any text
        ' remains; one at position 0 splits after the first "}". Braced pieces
        ' become GetResourceValue calls and the others become quoted literals, joined with commas.
        ' "Welcome {Title}" gives "Welcome ",GetResourceValue("Title", "<app name>"). "{Title}"
        ' gives GetResourceValue("Title", "<app name>"),"" because the empty tail is still
        ' emitted. A null title gives "".
        Dim retString As String = ""
        Dim arrStrings As New ArrayList
        If Not pageTitle Is Nothing Then
            If pageTitle.Contains("{") Then
                Dim findIndenxOne As Integer = pageTitle.IndexOf("{"c)
                Dim findIndexTow As Integer = pageTitle.IndexOf("}"c)
                If findIndenxOne > 0 Then
                    arrStrings.Add(pageTitle.Substring(0, findIndenxOne))
                    If findIndexTow > findIndenxOne Then
                        arrStrings.Add(pageTitle.Substring(findIndenxOne, findIndexTow - findIndenxOne + 1))
                        If findIndexTow + 1 < pageTitle.Length Then arrStrings.Add(pageTitle.Substring(findIndexTow + 1))
                    Else
                        arrStrings.Add(pageTitle.Substring(findIndenxOne, pageTitle.Length - findIndenxOne))
                    End If
                Else
                    arrStrings.Add(pageTitle.Substring(0, findIndexTow + 1))
                    arrStrings.Add(pageTitle.Substring(findIndexTow + 1, pageTitle.Length - (findIndexTow + 1)))
                End If
                If arrStrings.Count > 0 Then
                    Dim needToAddComma As Boolean = False
                    Dim str As String = ""
                    For Each str In arrStrings
                        If needToAddComma Then retString &= ","
                        If str.StartsWith("{") Then
                            Dim getString As String = "GetResourceValue(""" & str.Substring(1, str.Length - 2) & """, """ & GetCurrentAppName() & """)"
                            retString &= getString
                            needToAddComma = True
                        Else
                            Dim getString As String = """" & str & """"
                            retString &= getString
                            needToAddComma = True
                        End If
                    Next
                End If
            Else
                retString = """" & pageTitle & """"
            End If
        End If
        Return retString
    End Function


    Public Function GetCurrentAppName() As String
        ' Reads the "Name" option of the current application settings for the Large device size,
        ' whatever size the current panel uses.
        Return AppInfoSettings.Current.GetOptionString("Name", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
    End Function

    Public Function GetPanelOptions(ByVal optionname As String) As String
        ' Calls ToString on the option value, so it throws when no panel is current or the option
        ' is Nothing.
        Return Me.CurrentPanel.GetOption(optionname).ToString
    End Function

    ''' <summary>
    ''' Appends the name and a trailing comma, skips Nothing, and returns True in every case.
    ''' </summary>
    Public Function SetSearchFields(ByVal fldName As String) As Boolean
        If Not fldName Is Nothing Then
            Me.SearchField &= fldName & ","
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the collected names without the trailing comma and then clears the list, so each
    ''' batch is read once. After SetSearchFields("A") and SetSearchFields("B") it returns "A,B",
    ''' and a second call returns "".
    ''' </summary>
    Public Function GetSearchFields() As String

        If Not Me.SearchField Is Nothing Then
            Dim rettemp As String = Me.SearchField.TrimEnd(New Char() {","c})
            Me.SearchField = ""
            Return rettemp

        End If
        Return ""

    End Function

    ''' <summary>
    ''' Resolves the table through the schema manager's currently linked definitions. An unknown
    ''' table gives "". A lookup error is rethrown as a plain Exception whose message is the full
    ''' text of the inner exception, or of the original one if there is no inner exception.
    ''' </summary>
    Public Function GetTableCodeName(ByVal TableName As String) As String
        Try
            Dim tbl As SchemaManagement.XmlTableDefinition
            tbl = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
            If Not tbl Is Nothing Then
                Return tbl.TableCodeName()
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception(If(ex.InnerException, ex).ToString)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same lookup and error handling as GetTableCodeName. The directory name comes
    ''' from PredefinedPageManger, and the error message gets a prefix.
    ''' </summary>
    Public Function GetTableDirectoryName(ByVal TableName As String) As String
        Try
            Dim tbl As SchemaManagement.XmlTableDefinition
            tbl = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
            If Not tbl Is Nothing Then
                Return PredefinedPageManger.GetFinalDirectoryName(tbl)
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception("Failed to get the TableDirectory Name. " & If(ex.InnerException, ex).ToString)
        End Try
    End Function

    Public Function GetTableAliasName(ByVal TableName As String) As String
        Try
            Dim tbl As SchemaManagement.XmlTableDefinition
            tbl = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
            If Not tbl Is Nothing Then
                Return tbl.TableAliasName()
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw New Exception(If(ex.InnerException, ex).ToString)
        End Try
    End Function


    Public Function GetUIName(ByVal TableName As String) As String
        Return CommonUtils.ConvertDBNameToUIName(TableName, True)
    End Function

    Public Function IsMobile() As Boolean
        ' A panel counts as mobile when its device size is Small. This throws when no panel is
        ' current.
        If Me.CurrentPanel.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
            Return True
        End If
        Return False
    End Function

    Public Function IsMobile(ByVal masterLayout As String) As Boolean
        ' Only the layout name "Small" counts as mobile.
        If (masterLayout = "Small") Then Return True
        Return False
    End Function

    Public Function IsModernFamily() As Boolean
        Return SharedUtils.IsModernFamily()
    End Function

    ''' <summary>
    ''' Var picks the output: "Boolean" gives "true" or "false" for a multiline box, "Columns" gives
    ''' the width, "Rows" gives the height, and anything else gives "". Width and height start at 0
    ''' and change only for string types that have a LengthSet, so other types give "0" for Columns
    ''' and Rows. Any exception returns "", including an unknown table or column or a LengthSet that
    ''' is not numeric.
    ''' </summary>
    Public Function MultiLineAttribute(ByVal columnName As String, ByVal tableName As String, ByVal Var As String, ByVal panelType As String) As String

        Try
            ' If either name is empty, there is no schema column to inspect.
            If tableName.Equals("") OrElse columnName.Equals("") Then
                Return "false"
            End If
            Dim width As Integer = 0
            Dim height As Integer = 0
            Dim isMultiLine As String = "false"
            Dim tbl As SchemaManagement.XmlTableDefinition = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            Dim fieldDef As SchemaManagement.ColumnDefinition = tbl.GetColumnByAnyName(columnName)
            ' Password fields on Small devices, and Web Url or Email fields, return "false" for
            ' every Var, including Columns and Rows.
            If IsMobile() AndAlso fieldDef.Type = "Password" Then
                Return "false"
            End If
            ' No multiline for the URL field type.
            Select Case fieldDef.Type
                Case "Web Url", "Email"
                    Return "false"
            End Select
            If AppWizardUtils.isStringOrVeryLargeString(fieldDef.Type) AndAlso fieldDef.LengthSet IsNot Nothing AndAlso fieldDef.LengthSet.Trim <> "" Then
                Dim length As Decimal = Decimal.Parse(fieldDef.LengthSet)

                If IsModernFamily() Then
                    ' Width is 1.5 times the declared length, with the length capped at 33 in the
                    ' modern family or 40 otherwise. CType rounds a Decimal half to even, so
                    ' length 33 gives 49.5, which rounds to 50, and length 40 gives 60.
                    width = CType((1.5D * Math.Min(length, 33)), Integer)
                Else
                    width = CType((1.5D * Math.Min(length, 40)), Integer)
                End If

                If IsMobile() AndAlso width > 20 Then width = 20

                ' Worked examples for a non-modern desktop: length 100 gives width 60, multiline
                ' "true" and height min(ceil(100/60), 6) = 2, while length 50 gives width 75 but
                ' stays single-line with height 0. A Very Large String with length 0 has width 0,
                ' so the division throws and the method returns "".
                If length >= 80 OrElse fieldDef.Type = "Very Large String" Then

                    'We want to have at least two rows of multiline text boxes to differentiate it from
                    'a single line textbox.
                    isMultiLine = "true"
                    height = CType(Math.Min(Math.Ceiling(length / width), 6), Integer)
                    If fieldDef.Type = "Very Large String" Then

                        'We want a multiline text box to have a fixed width no matter what the
                        'DB specification on length may say to accomodate the long length of VL Strings.
                        'We have a minimum "width" of 60 characters and fixed number of 6 rows for a
                        'multiline text area for a very large string.
                        If IsModernFamily() Then
                            width = 50
                        Else
                            width = 60
                        End If

                        height = 6
                    End If

                    'The width is maxed at 120 for a field being displayed as a WideBody.
                    If Not IsMobile() AndAlso AppWizardUtils.isWideBodyField(fieldDef) Then
                        If panelType = "Edit Multiple Records" Then
                            width = CType(Math.Min(length, 60), Integer)
                        Else
                            width = CType(Math.Min(length, 120), Integer)
                        End If
                    End If
                End If
            End If

            ' Small devices cap the width at 20 and the height at 10, whatever the earlier steps
            ' produced.
            If IsMobile() AndAlso width > 20 Then
                width = 20
            End If

            If IsMobile() AndAlso height > 10 Then
                height = 10
            End If

            ' Desktop table panels that are not editable, and whose style puts field labels in the
            ' repeater, are also narrowed to width 20.
            If width > 20 Then
                If SharedUtils.DoFieldLabelsGoInRepeater(Me.CurrentPanel.StyleName.ToString) AndAlso Not IsMobile() AndAlso PanelTemplateManager.IsTablePanel(Me.CurrentPanel.PanelType) AndAlso Not PanelTemplateManager.IsPanelEditable(Me.CurrentPanel.PanelType) Then
                    width = 20
                End If
            End If

            Select Case Var
                Case "Boolean"
                    Return isMultiLine
                Case "Columns"
                    If IsMobile() AndAlso width > 20 Then
                        width = 20
                    End If
                    Return width.ToString()
                Case "Rows"
                    Return height.ToString()
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            Return ""
        End Try

    End Function

    Public Function IsNumeric(ByVal columnType As String) As Boolean
        If AppWizardUtils.isNumber(columnType) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Any failure reads as not required, including an unknown table or column.
    ''' </summary>
    Public Function IsColumnRequired(ByVal tablename As String, ByVal fieldName As String) As Boolean
        Try
            Dim tbl As SchemaManagement.XmlTableDefinition
            tbl = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(tablename)
            Dim fieldDef As SchemaManagement.ColumnDefinition = tbl.GetColumnByAnyName(fieldName)
            Return fieldDef.Required
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function IsDate(ByVal columnType As String) As Boolean
        If AppWizardUtils.isDate(columnType) Then
            Return True
        End If
        Return False
    End Function

    Public Function IsRowButton(ByVal ActionType As String) As Boolean
        Return GalvaVik.DesignerUI.PageDefinitionPopulator.IsRowButton(ActionType)
    End Function

    Public Function IsPanelButton(ByVal ActionType As String) As Boolean
        Return GalvaVik.DesignerUI.PageDefinitionPopulator.IsPanelButton(ActionType)
    End Function

    Public Function IsRightAligned(ByVal tableName As String, ByVal fieldName As String) As Boolean
        ' Edit Multiple Records panels and an empty field name are never right-aligned. Otherwise
        ' the column's justification from AppWizardUtils is lower-cased before comparing, so
        ' "Right" and "RIGHT" both count. Lookup failures rethrow with only the field name in the
        ' message.
        If Not Me.CurrentPanel Is Nothing AndAlso Me.CurrentPanel.PanelType.Equals("Edit Multiple Records") Then
            'Dont process right-align for Edit Multiple Records
            Return False
        ElseIf fieldName = "" Then
            Return False
        End If

        Try
            Dim tbl As SchemaManagement.XmlTableDefinition
            tbl = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If tbl Is Nothing Then
                Return False
            End If
            Dim fieldJustification As String = StringUtils.InvariantLCase(AppWizardUtils.GetJustification(tbl, fieldName, Me.SchemaMgr).ToString)
            If fieldJustification.Equals("right") Then
                Return True
            End If
        Catch ex As Exception
            Throw New Exception("Failed to get the Justification for in " & fieldName)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Replaces every occurrence of ToReplace. For example, "Orders for {Name}" with "{Name}" and
    ''' "Widgets" gives "Orders for Widgets". A Nothing or blank header yields "", and so does any
    ''' exception from Replace, such as one caused by an empty ToReplace.
    ''' </summary>
    Public Function ParsePanelHeaderText(ByVal HeaderText As String, ByVal ToReplace As String, ByVal ReplacingString As String) As String
        Try
            If Not HeaderText Is Nothing AndAlso HeaderText.Trim.Equals("") = False Then
                Dim str As String = HeaderText.Replace(ToReplace, ReplacingString)
                Return str
            End If
        Catch ex As Exception
            Return ""
        End Try

        Return ""
    End Function


    ''' <summary>
    ''' Selects each panel at most once. A name that is already in ProcessedPanelList, or that is
    ''' not on the page, returns False and leaves CurrentPanel unchanged. Names match ignoring case
    ''' through invariant upper-casing, and errors also return False.
    ''' </summary>
    Public Function SetCurrentPanel(ByVal panelName As String) As Boolean
        Try
            If ProcessedPanelList.Contains(StringUtils.InvariantUCase(panelName)) Then
                Return False
            End If

            For i As Integer = 0 To Me.PageDef.Panels.Length - 1
                Dim pnl As PanelControl = CType(Me.PageDef.Panels.GetValue(i), PanelControl)
                If StringUtils.InvariantUCase(panelName).Equals(StringUtils.InvariantUCase(pnl.Name)) Then
                    Me.ProcessedPanelList.Add(StringUtils.InvariantUCase(pnl.Name), pnl)
                    Me.CurrentPanel = pnl
                    Return True
                End If
            Next

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reselects a panel that SetCurrentPanel has already recorded, skipping the once-only check.
    ''' An unrecorded name throws, and success returns "".
    ''' </summary>
    Public Function ReturnToPanel(ByVal panelName As String) As String
        If ProcessedPanelList.Contains(StringUtils.InvariantUCase(panelName)) Then
            Me.CurrentPanel = CType(ProcessedPanelList.Item(StringUtils.InvariantUCase(panelName)), PanelControl)
        Else
            Throw New Exception("Panel not render yet.")
        End If
        Return ""
    End Function

    Public Function IsPanelProcessed(ByVal panelName As String) As Boolean
        If ProcessedPanelList.Contains(StringUtils.InvariantUCase(panelName)) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A ChildPanelLayoutStyle of Nothing or "" falls back to "Tabbed", because VB treats an empty
    ''' string as equal to Nothing. The result is "" only when PageDef itself is Nothing.
    ''' </summary>
    Public Function GetChildPanelLayoutStyle() As String
        If Not PageDef Is Nothing Then
            If PageDef.ChildPanelLayoutStyle = Nothing Then
                Return "Tabbed"
            Else
                Return PageDef.ChildPanelLayoutStyle
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Serializes PageDef on the first call, caches it in PageDefSerInst and wraps it in a CDATA
    ''' section. Once the XML is cached, later changes to PageDef do not appear in it.
    ''' </summary>
    Public Function GetSeriliazedPageDefInst() As String
        If Me.PageDefSerInst Is Nothing Then
            Me.PageDefSerInst = PageDefinition.SaveToXMLstring(Me.PageDef)
        End If
        If Not PageDefSerInst Is Nothing Then
            Return "<![CDATA[" + Me.PageDefSerInst + "]]>"
        End If
        Return ""
    End Function

    'This function is used to generate the linkbuttonurlquerystring for all link buttons made using the || relationship
    Public Function GetLinkButtonURLQueryString(ByVal LinkRedirectURL As String, ByVal TableName As String, ByVal TableAlias As String, ByVal ColumnName As String, ByVal InsideItemTemplate As String, ByVal ParentControl As String) As String
        Dim QueryString As String

        Try
            ' A column with explicit foreign keys and a display column yields "?<FK table
            ' class>={<ParentControl>Row:FK:<FK name>}" when InsideItemTemplate is "true" in any
            ' case, and the same text without "Row" otherwise. Every other column yields "?<table
            ' class>={<ParentControl>Row:FV:<unique name>}". Any exception returns the URL
            ' unchanged, including one caused by an unknown table.
            Dim TableDef As SchemaManagement.XmlTableDefinition = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
            Dim QueryFieldValue As String = ""
            Dim ColumnDef As SchemaManagement.ColumnDefinition = TableDef.GetColumnByAnyName(ColumnName)

            'This checks for any virtual tables and gets the column definition object, using table alias
            If TableDef.Type = Definition.TABLETYPES.VIRTUAL And Not TableAlias.Trim = "" Then
                ColumnDef = TableDef.GetColumn(ColumnName, TableAlias)
            End If

            If ColumnDef IsNot Nothing AndAlso ColumnDef.GetForeignKeys(False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 AndAlso ColumnDef.ForeignKeyColumnDisplay IsNot Nothing Then
                Dim FKTableDef As SchemaManagement.XmlTableDefinition = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(ColumnDef.TableDef.Connection.DatabaseServer, ColumnDef.TableDef.Connection.DatabaseName, ColumnDef.ForeignKeyTable)
                Dim FKTable As String = FKTableDef.TableName
                Dim FKColumnDef As String = ColumnDef.ForeignKeyName
                ' If the foreign key name is Nothing, QueryString is never assigned. Concatenating
                ' Nothing adds no text, so the URL comes back unchanged.
                If FKColumnDef IsNot Nothing Then
                    If StringUtils.InvariantUCase(InsideItemTemplate).Equals("TRUE") Then
                        QueryString = "?" & NamingPolicy.GetClassName(FKTable) & "={" & ParentControl & "Row:FK:" & FKColumnDef & "}"
                    Else
                        QueryString = "?" & NamingPolicy.GetClassName(FKTable) & "={" & ParentControl & ":FK:" & FKColumnDef & "}"
                    End If
                End If
            Else
                QueryFieldValue = GetTableAliasFieldValue(TableName, TableAlias, ColumnName)
                QueryString = "?" & NamingPolicy.GetClassName(TableName) & "={" & ParentControl & "Row:FV:" & QueryFieldValue & "}"
            End If
            Return LinkRedirectURL & QueryString
        Catch ex As Exception
            Return LinkRedirectURL
        End Try
    End Function

    ''' <summary>
    ''' Returns the column's UniqueName, or the given name when no column matches. An empty name or
    ''' an unknown table gives "". For virtual tables, a non-blank alias picks the aliased column.
    ''' Errors are rethrown as a plain Exception that carries the inner exception's text.
    ''' </summary>
    Public Function GetTableAliasFieldValue(ByVal TableName As String, ByVal TableAlias As String, ByVal ColumnName As String) As String
        Dim TableDef As SchemaManagement.XmlTableDefinition
        Try

            If ColumnName Is Nothing OrElse ColumnName.Trim = "" Then
                Return ""
            End If

            TableDef = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(TableName)
            If TableDef Is Nothing Then Return ""

            Dim ColumnDef As SchemaManagement.ColumnDefinition = TableDef.GetColumnByAnyName(ColumnName)

            'This checks for any virtual tables and gets the column definition object, using table alias
            If TableDef.Type = Definition.TABLETYPES.VIRTUAL And Not TableAlias.Trim = "" Then
                ColumnDef = TableDef.GetColumn(ColumnName, TableAlias)
            End If

            If (Not ColumnDef Is Nothing) Then
                Return ColumnDef.UniqueName
            Else
                Return ColumnName
            End If
        Catch ex As Exception
            Throw New Exception(If(ex.InnerException, ex).ToString)
        End Try
    End Function


    ''' <summary>
    ''' Returns whether the column is readonly or not
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <param name="columnName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsReadOnlyColumn(ByVal tableName As String, ByVal columnName As String) As Boolean
        Try
            Dim tbl As SchemaManagement.XmlTableDefinition
            ' Uses the shared SchemaManagement.Common.SchemaMgr rather than this object's
            ' SchemaMgr. An unknown table gives False, while an unknown column throws with the
            ' table and column named in the message.
            tbl = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If tbl Is Nothing Then Return False
            Dim fieldDef As SchemaManagement.ColumnDefinition = tbl.GetColumnByAnyName(columnName)
            Return fieldDef.ReadOnlyColumn
        Catch ex As Exception
            Throw New Exception("Failed to get the IsReadOnlyColumn flag for " & tableName & "." & columnName & ".")
        End Try
    End Function

    Public Function GetParentContainer() As String
        If Not Me.CurrentContainer Is Nothing Then
            Return Me.CurrentContainer
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Follows the column's ForeignKeyTable on the same server and database and returns that
    ''' table's name. Empty input gives "", while an unknown column or parent table throws.
    ''' </summary>
    Public Function GetParentDatabaseTableName(ByVal childTable As String, ByVal fieldName As String) As String

        If (childTable = "" OrElse fieldName = "") Then

            Return ""

        End If
        Dim fielddef As SchemaManagement.ColumnDefinition = Me.SchemaMgr.GetCurrentlyLinkedColumnDefinition(childTable, fieldName)
        Dim parentTableDef As SchemaManagement.XmlTableDefinition = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(fielddef.TableDef.Connection.DatabaseServer, fielddef.TableDef.Connection.DatabaseName, fielddef.ForeignKeyTable)
        Return parentTableDef.TableName

    End Function

    ''' <summary>
    ''' Set by SetGenerateEnterKeyCaptureBeginTagCreated and never cleared in this class, so it
    ''' stays True for the rest of this object's life.
    ''' </summary>
    Private _isGenerateEnterKeyCaptureBeginTagCreated As Boolean = False
    Public Function IsGenerateEnterKeyCaptureBeginTagCreated() As Boolean
        Return _isGenerateEnterKeyCaptureBeginTagCreated
    End Function
    Public Function SetGenerateEnterKeyCaptureBeginTagCreated() As String
        _isGenerateEnterKeyCaptureBeginTagCreated = True
        Return ""
    End Function


    Public Function HasChildPanelIn(ByVal parentControlName As String, ByVal panelsLocation As String) As Boolean
        ' The parent must exist on the page, otherwise the result is False. A panel counts when
        ' its driver control is the parent and its own child default location equals
        ' panelsLocation parsed as a PanelsLocationType name. An unknown location name makes
        ' Enum.Parse throw.
        Dim ParentPanel As PanelControl = PageDef.GetPanel(parentControlName)
        If ParentPanel Is Nothing Then
            Return False
        End If

        For Each Pnl As PanelControl In PageDef.Panels
            If Pnl.GetDriverControlName(Nothing) = parentControlName AndAlso PanelTemplateManager.GetChildDefaultLocation(Pnl) = CType(System.Enum.Parse(GetType(PanelsLocationType), panelsLocation), PanelsLocationType) Then
                Return True
            End If
        Next

        Return False
    End Function


    Public Function HasChildPanel(ByVal parentControlName As String) As Boolean

        ' Works like HasChildPanelIn without the location test and without checking that the
        ' parent exists. Panels without a driver are skipped.
        For Each Pnl As PanelControl In PageDef.Panels
            If Pnl.HasDriver AndAlso Pnl.GetDriverControlName(Nothing) = parentControlName Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function GetTabContainerName(ByVal controlName As String) As String

        ' Throws when the panel is not on the page.
        Dim panel As PanelControl = Me.PageDef.GetPanel(controlName)
        Return panel.TabContainerName

    End Function


    Public Function HasDriver(ByVal controlName As String) As Boolean
        ' A panel has a driver when its Querys array is not empty. GetDriverControlName applies
        ' the same test and returns the prefix of the first query's right-side content.
        Dim pnl As PanelControl = Me.PageDef.GetPanel(controlName)
        If Not IsNothing(pnl.Querys) Then
            If pnl.Querys.Length > 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function IsPanelGeneratedYet(ByVal controlName As String) As Boolean
        'Check if the panels driver panel is present in the ProcessedPanelList
        If ProcessedPanelList.Contains(StringUtils.InvariantUCase(controlName)) Then
            Return True
        End If

        Return False
    End Function

    Public Function GetDriverControlName(ByVal controlName As String) As String
        Dim pnl As PanelControl = Me.PageDef.GetPanel(controlName)
        If Not IsNothing(pnl.Querys) Then
            If pnl.Querys.Length > 0 Then
                Return pnl.Querys(0).RightQueryContent.Prefix
            End If
        End If
        Return ""
    End Function

    Public Function HasVerticalMenu() As Boolean
        ' Orientation is upper-cased before comparing, so "Vertical" and "vertical" both match. A
        ' page with no menus gives False.
        If Not Me.PageDef.Menus Is Nothing Then
            For Each mnu As MenuInfo In Me.PageDef.Menus
                If StringUtils.InvariantUCase(mnu.Orientation).Equals("VERTICAL") Then
                    Return True
                End If
            Next
        Else
            Return False
        End If

        Return False
    End Function

    Public Function HasHorizontalMenu() As Boolean
        If Not Me.PageDef.Menus Is Nothing Then
            For Each mnu As MenuInfo In Me.PageDef.Menus
                If StringUtils.InvariantUCase(mnu.Orientation).Equals("HORIZONTAL") Then
                    Return True
                End If
            Next
        Else
            Return False
        End If

        Return False
    End Function

    Public Function GetString(ByVal input As String) As String
        ' Throws on Nothing because ToString is called on the input.
        Dim str As String = input.ToString()
        Return str
    End Function

    Public Function IsRecordPanel(ByVal panelType As String) As Boolean
        Return PanelTemplateManager.IsRecordPanel(panelType)
    End Function

    Public Function GetFieldValueName(ByVal fieldVal As String) As String
        ' Returns the Name attribute of the first FieldValue tag that has one. Parse errors, or
        ' markup without such a tag, give "".
        Dim name As String = ""
        Try

            Dim pageParser As New ASPXParser()
            pageParser.Parse(fieldVal)
            Dim tagList As ArrayList = pageParser.GetTagByName("FieldValue")
            For Each fieldTag As Parser.Tag In tagList
                Dim tagName As String = fieldTag.GetAttribute("Name")
                If Not IsNothing(tagName) Then
                    Return tagName
                End If
            Next

        Catch ex As Exception

        End Try

        Return name
    End Function

    ''' <summary>
    ''' Backing field for Instance, overwritten by each constructor.
    ''' </summary>
    Private Shared _instance As MigrationNewPageTransformCodeGen

    ''' <summary>
    ''' Each named GEN:RECORD or GEN:TABLE tag at the current DOM level is replaced by a
    ''' LANRODEX_PANEL_DELIMITER marker. Its name is stored under controlName &amp; RowIndex &amp;
    ''' ColumnIndex &amp; i, where i counts only named panels. "Layout1", row "0", column "2",
    ''' second panel gives key "Layout1021". GetChildPanelNameFromList must build the key in the
    ''' same row-then-column order. Converting the same cell twice makes Hashtable.Add throw on the
    ''' repeated key.
    ''' </summary>
    Public Function ConvertPanelToDelimiter(ByVal Value As String, ByVal controlName As String, ByVal ColumnIndex As String, ByVal RowIndex As String) As String
        Dim currentValue As String = Value
        Try

            Dim pageParser As New ASPXParser()
            pageParser.Parse(Value)

            Dim delTag As Parser.Tag = pageParser.ConvertToTag("LANRODEX_PANEL_DELIMITER")
            Dim tagList As ArrayList = pageParser.GenAndAspInCurrentDomLevel
            ' The counter restarts on every call, so the keys for one cell run 0, 1, 2 in the
            ' order the named panels appear at the current DOM level.
            Dim i As Integer = 0
            For Each panelTag As Parser.Tag In tagList
                If panelTag.Name.Equals("GEN:RECORD", StringComparison.InvariantCultureIgnoreCase) OrElse panelTag.Name.Equals("GEN:TABLE", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not IsNothing(panelTag.GetAttribute("Name")) Then
                        LayoutChildPanelList.Add(controlName & RowIndex & ColumnIndex & i, panelTag.GetAttribute("Name"))
                        pageParser.InsertAbove(panelTag.GetAttribute("Name"), "LANRODEX_PANEL_DELIMITER")
                        pageParser.Remove(panelTag, True)

                        i = i + 1
                    End If
                End If
            Next
            currentValue = pageParser.ConvertToString()
        Catch ex As Exception
            Throw ex
        End Try
        Return currentValue
    End Function

    Public Function GetChildPanelNameFromList(ByVal index As Integer, ByVal controlName As String, ByVal ColumnIndex As String, ByVal RowIndex As String) As String
        ' Rebuilds the key the same way ConvertPanelToDelimiter built it, row before column. A
        ' missing key or an empty table gives "".
        Try
            If Not LayoutChildPanelList Is Nothing AndAlso LayoutChildPanelList.Count > 0 AndAlso LayoutChildPanelList.ContainsKey(controlName & RowIndex & ColumnIndex & index) Then
                Return CStr(LayoutChildPanelList(controlName & RowIndex & ColumnIndex & index))
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Public Function IsSearchFilter(ByVal Value As String) As Boolean
        ' Returns True when the markup has at least one SEARCHFILTER tag. Parse errors give False.
        Try

            Dim pageParser As New ASPXParser()
            pageParser.Parse(Value)
            Dim tagList As ArrayList = pageParser.GetTagByName("SEARCHFILTER")
            If tagList.Count > 0 Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function IsDropDownFilter(ByVal Value As String) As Boolean
        ' Returns True when the markup has at least one FIELDFILTER tag. Parse errors give False.
        Try

            Dim pageParser As New ASPXParser()
            pageParser.Parse(Value)
            Dim tagList As ArrayList = pageParser.GetTagByName("FIELDFILTER")
            If tagList.Count > 0 Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function IsSurroundedWithHtmlTag(ByVal Value As String) As Boolean

        ' Value is trimmed before the Try block, so Nothing throws instead of returning False. The
        ' whole value is converted to a tag and checked for a leading "<td" or "<th", ignoring
        ' case, and blank input gives False.
        If Value.Trim = "" Then
            Return False
        End If

        Try
            Dim pageParser As New ASPXParser()
            pageParser.Parse(Value)
            Dim valueTag As Parser.Tag = pageParser.ConvertToTag(Value)
            If valueTag.Value.StartsWith("<td", StringComparison.InvariantCultureIgnoreCase) OrElse valueTag.Value.StartsWith("<th", StringComparison.InvariantCultureIgnoreCase) Then
                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

    Public Function ProcessFilters(ByVal Value As String, ByVal panelName As String) As String
        ' Each FIELDFILTER tag that names a filter of the panel, by its Name, FromFilterName or
        ' ToFilterName, is replaced by a padded block. The block holds enter-key capture tags
        ' around the filter markup and a ThemeButton for AboveColumnFilterButtonName. Tags found
        ' by the button, to-filter, from-filter and range-text ids are then removed. If anything
        ' throws, the markup as changed so far is returned.
        If (Value Is Nothing OrElse Value.Trim() = "") Then
            Return ""
        End If

        Dim pageParser As ASPXParser = New ASPXParser()
        pageParser.Parse(Value.Trim())
        Dim currentValue As String
        Try
            Dim tagList As ArrayList = pageParser.GetTagByName("FIELDFILTER")
            For Each filterTag As Parser.Tag In tagList
                Dim attr As String = filterTag.GetAttribute("Name")
                Dim filter As FilterControl = Me.GetFilter(attr, panelName)

                If (Not filter Is Nothing) Then

                    ' Add the html text of the fieldfilter, label if it is a rangefilter and the filter button.
                    Dim buttonName As String = panelName & Me.GetEnterKeyBinder() & filter.AboveColumnFilterButtonName

                    Dim htmlText As String = "<Br>" & _
                                             "<div class=""columnHeaderFilterPadding"">" & vbCrLf + _
                                             "<%= SystemUtils.GenerateEnterKeyCaptureBeginTag(FindControl(""" + buttonName + """)) %>" + vbCrLf + _
                                             Me.GetFilterText(filterTag.Value, filter) & vbCrLf + _
                                             "<%= SystemUtils.GenerateEnterKeyCaptureEndTag(FindControl(""" + buttonName + """)) %>" + vbCrLf + _
                                             "<GEN:Button FILE=""../Shared/ThemeButton.html"" NAME=""" & filter.AboveColumnFilterButtonName & """ />" & vbCrLf + _
                                             "</div>"

                    pageParser.InsertAbove(attr, htmlText)
                    pageParser.Remove(filterTag, True)

                    ' Removing the filter button control and the backing filter methods for ability button.
                    Dim buttonTag As Parser.Tag = pageParser.GetTagById(filter.AboveColumnFilterButtonName)
                    If Not buttonTag Is Nothing Then
                        pageParser.Remove(buttonTag, True)
                    End If
                    Dim toFilterTag As Parser.Tag = pageParser.GetTagById(filter.ToFilterName)
                    If Not toFilterTag Is Nothing Then
                        pageParser.Remove(toFilterTag, True)
                    End If
                    Dim fromFilterTag As Parser.Tag = pageParser.GetTagById(filter.FromFilterName)
                    If Not fromFilterTag Is Nothing Then
                        pageParser.Remove(fromFilterTag, True)
                    End If
                    Dim filterTextTag As Parser.Tag = pageParser.GetTagById(filter.RangeFilterText)
                    If Not filterTextTag Is Nothing Then
                        pageParser.Remove(filterTextTag, True)
                    End If
                End If
            Next
            currentValue = pageParser.ConvertToString()
        Catch ex As Exception
            Return pageParser.ConvertToString()
        End Try
        Return currentValue
    End Function

    Friend Function GetFilter(ByVal filterName As String, ByVal panelName As String) As FilterControl
        ' Returns the first filter whose Name, FromFilterName or ToFilterName equals the given
        ' name exactly. A panel with no filters gives Nothing, while an unknown panel throws on
        ' pnl.Filters.
        Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
        If Not pnl.Filters Is Nothing AndAlso pnl.Filters.Length > 0 Then
            For Each f As FilterControl In pnl.Filters
                If f.Name.Equals(filterName) OrElse f.FromFilterName.Equals(filterName) OrElse f.ToFilterName.Equals(filterName) Then
                    Return f
                End If
            Next
        End If
        Return Nothing
    End Function

    Friend Function GetFilterText(ByVal filterText As String, ByVal filter As FilterControl) As String
        ' A range filter is rewritten as the From filter, then the range label inside an "rft"
        ' span, then the To filter, separated by BR tags. Other filters keep their original
        ' markup.
        If filter.IsRangeFilter Then
            filterText = "<GEN:FIELDFILTER NAME=""" & filter.FromFilterName & """/>" & _
                         "<BR>" & _
                         "<span class=""rft"">" & _
                         "<GEN:LABEL NAME=""" & filter.RangeFilterText & """/></span>" & _
                         "<BR>" & _
                         "<GEN:FIELDFILTER NAME=""" & filter.ToFilterName & """/>"
        End If

        Return filterText
    End Function

    Public Function ShouldGenerateTabContainer(ByVal TabContainer As String, ByVal panelName As String) As Boolean
        ' Returns False when the panel already lists a tab container with this name, ignoring
        ' case. An unknown panel, or one with no containers, gives True.
        Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
        If (Not pnl Is Nothing AndAlso Not pnl.TabContainersList Is Nothing AndAlso pnl.TabContainersList.Length > 0) Then
            For Each tab As GalvaVik.Designer.TabContainer In pnl.TabContainersList
                If (tab.Name.Equals(TabContainer, StringComparison.InvariantCultureIgnoreCase)) Then
                    Return False
                End If
            Next
        End If

        Return True
    End Function


    Public Function Contains(ByVal toBeVerified As String, ByVal against As String) As Boolean
        ' A Nothing string is treated as containing nothing.
        If (toBeVerified Is Nothing) Then
            Return False
        End If
        Return toBeVerified.Contains(against)
    End Function

    Public Function HasRowCellContent(ByVal LayoutRegion As String, ByVal panelName As String) As Boolean
        ' Looks only at layout regions named LayoutRegion and returns True at the first cell whose
        ' value is not blank. Missing panels, layouts, rows or cells give False, and so does any
        ' exception.
        Try
            Dim pnl As PanelControl = Me.GetCurrentPanel(panelName)
            If (Not pnl Is Nothing AndAlso Not pnl.LayoutDef Is Nothing) Then
                Dim layoutDef As LayoutDefinition = pnl.LayoutDef

                For Each dl As DataLayout In layoutDef.Layout
                    If (dl.Name = LayoutRegion AndAlso Not dl.Row Is Nothing) Then
                        For Each rc As RowControl In dl.Row
                            If (Not rc.Cell Is Nothing) Then
                                For Each cc As ColumnControl In rc.Cell
                                    If (Not cc.Value Is Nothing AndAlso cc.Value.Trim() <> "") Then
                                        Return True
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

    Friend Function GetCurrentPanel(ByVal panelName As String) As PanelControl
        ' Looks first at the current panel, then at ProcessedPanelList, then at the page's Panels
        ' array, ignoring case each time. The result is not added to ProcessedPanelList, so
        ' SetCurrentPanel can still select it later. Unknown names give Nothing.
        If Not Me.CurrentPanel Is Nothing AndAlso Me.CurrentPanel.Name.Equals(panelName, StringComparison.InvariantCultureIgnoreCase) Then
            Return Me.CurrentPanel
        End If

        If ProcessedPanelList.Contains(StringUtils.InvariantUCase(panelName)) Then
            Dim pnl As PanelControl = CType(ProcessedPanelList.Item(StringUtils.InvariantUCase(panelName)), PanelControl)
            Return pnl
        End If

        For i As Integer = 0 To Me.PageDef.Panels.Length - 1
            Dim pnl As PanelControl = CType(Me.PageDef.Panels.GetValue(i), PanelControl)
            If StringUtils.InvariantUCase(panelName).Equals(StringUtils.InvariantUCase(pnl.Name)) Then
                Return pnl
            End If
        Next

        Return Nothing
    End Function

#End Region

End Class
