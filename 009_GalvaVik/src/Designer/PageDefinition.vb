' Describes a designer page as an object that XmlSerializer can save and load: its self
' information, header, footer, menus, record panels and page buttons. The object is built in one
' of three ways: by the serializer (through the parameterless constructor), by copying a prototype
' page, or from a PageInfo and a ComponentDefinition. All three paths go through the Initialise
' overloads. A Hashtable of upper-cased names can be attached to the page, and GetUniqueName and
' GetUniqueOrderSortName consult it to hand out names that are not already used and are not
' reserved words. Lookup helpers then find panels and menus by ID, position or name.
Option Strict On
Option Explicit On

Imports System
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Collections
Imports System.IO

Imports GalvaVik.Designer.Cdf

Namespace Designer
    ''' <summary>
    ''' The XmlRoot attribute gives an empty namespace, so the root element is written as
    ''' PageDefinition with no namespace. Only public read/write properties are serialized, which
    ''' includes the flags, the arrays and LayoutDef.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlRootAttribute(Namespace:="", IsNullable:=true),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")>  _
    Public Class PageDefinition
        Private selfField As SelfControl
        
        ''' <summary>
        ''' Each Has* flag is kept apart from its matching object or array so that the flag reaches
        ''' the XML even when the object is Nothing.
        ''' </summary>
        Private hasSkipNavigationLinkField As Boolean = false
        
        Private hasMenuField As Boolean = false
        
        Private menusField() As MenuInfo
        
        Private hasHeaderField As Boolean = false
        
        Private headerField As HeaderFooterControl
        
        Private panelsField() As PanelControl
        
        Private hasFooterField As Boolean = false
        
        Private footerField As HeaderFooterControl
        
        Private pageButtonsField() As ButtonControl
        
        Private hasRecordPanelField As Boolean = false
        
        ''' <summary>
        ''' This is the default for pages created by the serializer or the copy constructor.
        ''' Initialise from PageInfo overwrites it with "Stacked", and the copy constructor does not
        ''' copy the value from the prototype.
        ''' </summary>
        Private childPanelLayoutStyleField As String = "Vertically stacked"
        
        ''' <summary>
        ''' This placeholder is searched for and replaced by ReplaceTableName.
        ''' </summary>
        Public Const SUBST_TABLENAME As String = "{TABLE_NAME}"
        
        ''' <summary>
        ''' The four HAS_* constants hold exactly the names of the matching Boolean properties, so
        ''' code can refer to those properties through a string.
        ''' </summary>
        Public Const HAS_SKIPNAVIGLINK As String = "HasSkipNavigationLink"
        
        Public Const HAS_HEADER As String = "HasHeader"
        
        Public Const HAS_MENU As String = "HasMenu"
        
        Public Const HAS_FOOTER As String = "HasFooter"
        
        Public Property Self() As SelfControl
            Get
                Return Me.selfField
            End Get
            Set
                Me.selfField = value
            End Set
        End Property
        
        Public Property HasSkipNavigationLink() As Boolean
            Get
                Return Me.hasSkipNavigationLinkField
            End Get
            Set
                Me.hasSkipNavigationLinkField = value
            End Set
        End Property
        
        Public Property HasMenu() As Boolean
            Get
                Return Me.hasMenuField
            End Get
            Set
                Me.hasMenuField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Serializes as a Menus element that wraps one Menu element for each entry. IsNullable
        ''' False means a Nothing entry is left out of the XML instead of being written with
        ''' xsi:nil.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Menu", IsNullable:=false)>  _
        Public Property Menus() As MenuInfo()
            Get
                Return Me.menusField
            End Get
            Set
                Me.menusField = value
            End Set
        End Property
        
        Public Property HasHeader() As Boolean
            Get
                Return Me.hasHeaderField
            End Get
            Set
                Me.hasHeaderField = value
            End Set
        End Property
        
        Public Property Header() As HeaderFooterControl
            Get
                Return Me.headerField
            End Get
            Set
                Me.headerField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Written as a Panels element that wraps Panel items. The array order is the order used by
        ''' GetPanelByOrder.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Panel", IsNullable:=false)>  _
        Public Property Panels() As PanelControl()
            Get
                Return Me.panelsField
            End Get
            Set
                Me.panelsField = value
            End Set
        End Property
        
        Public Property HasFooter() As Boolean
            Get
                Return Me.hasFooterField
            End Get
            Set
                Me.hasFooterField = value
            End Set
        End Property
        
        Public Property Footer() As HeaderFooterControl
            Get
                Return Me.footerField
            End Get
            Set
                Me.footerField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Filled by SetPageButtons, and set only from the first record that yields any buttons.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("PageButton", IsNullable:=false)>  _
        Public Property PageButtons() As ButtonControl()
            Get
                Return Me.pageButtonsField
            End Get
            Set
                Me.pageButtonsField = value
            End Set
        End Property
        
        Public Property HasRecordPanel() As Boolean
            Get
                Return Me.hasRecordPanelField
            End Get
            Set
                Me.hasRecordPanelField = value
            End Set
        End Property
        
        Public Property ChildPanelLayoutStyle() As String
            Get
                Return Me.childPanelLayoutStyleField
            End Get
            Set
                Me.childPanelLayoutStyleField = value
            End Set
        End Property
        
        'collection which stores all the unique variable names
        Private uniqueNameList As Hashtable = Nothing

        ''' <summary>
        ''' Sets hashtable containing all unique names.
        ''' </summary>
        ''' <param name="Hashlist">Hashtable required to generate the unique name.</param>
        ''' <remarks></remarks>
        Public Sub SetUniqueNameList(ByVal Hashlist As Hashtable)
            ' Stores the caller's Hashtable reference rather than a copy. Names that GetUniqueName
            ' adds therefore go into the caller's table and are shared with every other user of
            ' it. Pass Nothing to turn off uniqueness checks.
            uniqueNameList = Hashlist
        End Sub

        ''' <summary>
        ''' Gets hashtable containing all unique names.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Function GetUniqueNameList() As Hashtable
            Return uniqueNameList
        End Function
        ''' <summary>
        ''' Checks if the variable name name already exists on page - if yes find the unique variable name for OrderBy/SortExpression
        ''' Used to calculate the column names in CHM.
        ''' </summary>
        ''' <param name="name">Column name that has already been established</param>
        ''' <param name="TabName">Used to determine whether panel control exists - checks for this name in the processedPanelList</param>
        ''' <param name="ProcessedPanelList">List of processed panels in a layout having one or more panels</param>
        ''' <returns>Unique column name</returns>
        ''' <remarks></remarks>
        Public Function GetUniqueOrderSortName(ByVal name As String, ByVal TabName As String, ByVal ProcessedPanelList As Hashtable) As String
            ' With no name list, the result depends only on how many processed panels match the
            ' table. With a list, the method returns the first free candidate from the sequence
            ' name, name1, name2, and so on. It never adds that candidate to the list.
            Dim found As Boolean = False
            Dim DictionaryEntryName As DictionaryEntry
            Dim me_name As String = ""
            Dim temp_name As String = name
            Dim basename As String = name
            Dim Increment As Integer = 1

            While Not found
                If uniqueNameList Is Nothing Then
                    Dim ItemCnt As Integer = 0

                    ' Counts every key containing the upper-cased table name followed by
                    ' TABLECONTROL. The check is a substring test, so a key for a longer table
                    ' name that ends in the same text also counts. If ProcessedPanelList is
                    ' Nothing, this line throws.
                    For Each DictionaryEntryName In ProcessedPanelList
                        If DictionaryEntryName.Key.ToString().Contains(TabName.ToUpper() & "TABLECONTROL") Then
                            ItemCnt += 1
                        End If
                    Next

                    ' Example: name "SortExpression", TabName "Orders", and the keys
                    ' ORDERSTABLECONTROL and ORDERSTABLECONTROL1. That gives ItemCnt = 2, so the
                    ' result is "SortExpression1". With zero or one match the name is returned
                    ' unchanged.
                    If ItemCnt > 1 Then 'If the key name with TableControl occurs more than once in the panel list, then append the number
                        name = name & CStr(ItemCnt - 1)
                    End If
                    Return name
                Else
                    ' Lookups go through InvariantUCase, the same conversion GetUniqueName uses
                    ' when it stores keys. Example: if NAME and NAME1 are both taken, the loop
                    ' tries Name1 and then Name2, and Name2 is returned.
                    If uniqueNameList.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(temp_name)) OrElse ReservedWords.Instance.IsReserved(temp_name) Then
                        temp_name = basename & increment.ToString()
                        increment = increment + 1
                    Else
                        found = True
                    End If
                End If
            End While
            Return temp_name
        End Function

        ''' <summary>
        ''' This routine takes in a name and tries to find a unique name for the parameter by appending a counter
        ''' to the basename and checking if the name has already been used (exists in the list as a key) or if its
        ''' a reserved word (property function etc).
        ''' </summary>
        ''' <param name="name"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetUniqueName(ByVal name As String, Optional ByVal updateMD As Boolean = True) As String
            ' Starts the recursive search with the name itself as both the candidate and the base,
            ' and with a first suffix of 1.
            Return GetUniqueName(name, name, 1, updateMD)
        End Function
        ''' <summary>
        ''' Tail-recursive version of the suffix search. Each taken or reserved candidate causes a
        ''' retry with basename followed by the next index. The first free candidate is registered
        ''' when updateMD is True. Pass updateMD False to preview a name without reserving it.
        ''' </summary>
        Private Function GetUniqueName(ByVal name As String, ByVal basename As String, ByVal index As Integer, ByVal updateMD As Boolean) As String
            Dim result As String = name
            Try

                ' With no list attached, the name is returned as given, with no reserved-word
                ' check.
                If uniqueNameList IsNot Nothing Then

                    If uniqueNameList.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(result)) OrElse ReservedWords.Instance.IsReserved(result) Then
                        ' The suffix is always added to the original base, not to the last
                        ' candidate, so the tries are Name1, Name2, and so on rather than Name11.
                        result = basename & index.ToString()
                        index = index + 1
                        Return GetUniqueName(result, basename, index, updateMD)
                    Else
                        If updateMD = True Then
                            ' Stores the upper-cased key with an empty value. Later calls then
                            ' reject this name whatever its letter case, as far as InvariantUCase
                            ' makes cases match.
                            uniqueNameList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(result), "")
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Any exception during lookup or Add makes the method return the candidate reached
                ' so far. That candidate may not be registered in the list.
                Return result
            End Try
            Return result
        End Function

        
        ''' <summary>
        ''' This is used to replace the placeholder table name with the table name of the siteview.
        ''' </summary>
        ''' <param name="toBeReplacedString"></param>
        ''' <param name="tableName"></param>
        ''' <returns>the new replaced string.</returns>
        ''' <remarks></remarks>
        Public Function ReplaceTableName(ByVal toBeReplacedString As String, ByVal tableName As String) As String
            ' Example: "{TABLE_NAME}TableControl" with tableName "Orders" gives
            ' "OrdersTableControl". Input that is Nothing, blank, or without the placeholder is
            ' returned unchanged. The search is ordinal and case-sensitive, so "{table_name}" is
            ' not replaced.
            If toBeReplacedString IsNot Nothing AndAlso toBeReplacedString.Trim() <> "" _
               AndAlso toBeReplacedString.IndexOf(SUBST_TABLENAME) >= 0 Then
                Return toBeReplacedString.Replace(SUBST_TABLENAME, tableName)
            End If
            Return toBeReplacedString
        End Function

        'This function is used to deserialize XML representation of PageDefinition
        Public Shared Function GetFromString(ByVal str As String) As PageDefinition

            Dim typeString As System.Type = GetType(PageDefinition)
            Dim serializer As XmlSerializer = New XmlSerializer(typeString)

            Dim reader As StringReader = New StringReader(str)

            Dim deserializedObject As PageDefinition = CType(serializer.Deserialize(reader), PageDefinition)

            reader.Close()

            Return deserializedObject
        End Function

        'This function is used to deserialize XML representation of PageDefinition
        Public Shared Function GetFromXML(ByVal path As FileInfo) As PageDefinition

            Dim typeString As System.Type = GetType(PageDefinition)
            Dim serializer As XmlSerializer = New XmlSerializer(typeString)

            'Read the schema from the cache
            Dim output As String = CacheUtils.GetFile(path.FullName)
            Dim reader As StringReader = New StringReader(output)

            Dim deserializedObject As PageDefinition = CType(serializer.Deserialize(reader), PageDefinition)

            reader.Close()

            Return deserializedObject
        End Function

        ''' <summary>
        ''' Returns False without writing anything when PageUtils.IsWriteAllowed refuses the path.
        ''' Otherwise the StreamWriter creates or overwrites the file and the method returns True.
        ''' Serializer exceptions propagate to the caller.
        ''' </summary>
        Public Shared Function SaveToXML(ByVal path As String, ByVal myPage As PageDefinition) As Boolean
            If DesignerUI.PageBuilder.PageUtils.IsWriteAllowed(path, False, True, "saved", False) = False Then
                Return False
            End If

            Dim typeWrite As System.Type = GetType(PageDefinition)
            Dim serializerWrite As XmlSerializer = New XmlSerializer(typeWrite)

            Dim write As StreamWriter = New StreamWriter(path)
            serializerWrite.Serialize(write, myPage)
            write.Close()

            Return True
        End Function

        ''' <summary>
        ''' Produces the same XML as SaveToXML, but in memory. Because a StringWriter is used, the
        ''' XML declaration names UTF-16 as the encoding.
        ''' </summary>
        Public Shared Function SaveToXMLstring(ByVal myPage As PageDefinition) As String
            Dim typeWrite As System.Type = GetType(PageDefinition)
            Dim serializerWrite As XmlSerializer = New XmlSerializer(typeWrite)

            Dim write As StringWriter = New StringWriter()
            serializerWrite.Serialize(write, myPage)
            Dim output As String = write.ToString()
            write.Close()

            Return output
        End Function
        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor to create instances while
        ''' deserializing. Properties then keep their field defaults until the XML sets them.
        ''' </summary>
        Sub New() 'to allow for reflection.
        End Sub

        'This is the public constructor.
        Public Sub New(ByVal pgproto As PageDefinition)
            'begin to initialise from the proto object.
            Initialise(pgproto)
        End Sub

        ''' <summary>
        ''' The name list is attached before Initialise runs, so it is already in place when
        ''' Initialise passes this page to each new PanelControl.
        ''' </summary>
        Friend Sub New(ByVal pageInfo As GalvaVik.Designer.PageBuilder.PageInfo, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal MasterDictionary As Hashtable, ByVal deviceSize As Constants.DeviceSizeEnum)
            SetUniqueNameList(MasterDictionary)
            Initialise(pageInfo, compDefinition, deviceSize)
        End Sub

        ''' <summary>
        ''' Builds fresh SelfControl, HeaderFooterControl and MenuInfo objects and initialises each
        ''' from its counterpart in the prototype, so the copy does not share those objects with
        ''' pgproto. Panels and page buttons are reset to Nothing rather than copied. A Nothing
        ''' prototype leaves the page untouched.
        ''' </summary>
        Friend Sub Initialise(ByVal pgproto As PageDefinition)
            If IsNothing(pgproto) Then Exit Sub
            Me.Self = New SelfControl()
            If (Not IsNothing(pgproto.Self)) Then
                Me.Self.Initialise(pgproto.Self)
            End If
            Dim bRecordPanel As Boolean = pgproto.HasRecordPanel
            ' IsNothing on a boxed Boolean is False, so each of these flag copies runs for every
            ' prototype.
            If (Not IsNothing(bRecordPanel)) Then
                Me.HasRecordPanel = bRecordPanel
            End If
            Dim bskip As Boolean = pgproto.HasSkipNavigationLink
            If (Not IsNothing(bskip)) Then
                Me.HasSkipNavigationLink = bskip
            End If
            Dim bheader As Boolean = pgproto.HasHeader
            If (Not IsNothing(bheader)) Then
                Me.HasHeader = bheader
            End If

            Me.Header = Nothing
            If (Not IsNothing(pgproto.Header)) Then
                Me.Header = New HeaderFooterControl()
                Me.Header.Initialise(pgproto.Header)
            End If
            Dim bfooter As Boolean = pgproto.HasFooter
            If (Not IsNothing(bfooter)) Then
                Me.HasFooter = bfooter
            End If
            Me.Footer = Nothing
            If (Not IsNothing(pgproto.Footer)) Then
                Me.Footer = New HeaderFooterControl()
                Me.Footer.Initialise(pgproto.Footer)
            End If

            Me.Menus = Nothing
            If (Not IsNothing(pgproto.Menus)) Then
                ' An empty Menus array in the prototype becomes Nothing here, not an empty array.
                If (pgproto.Menus.Length <> 0) Then
                    Me.Menus = CType(Array.CreateInstance(GetType(MenuInfo), pgproto.Menus.Length), MenuInfo())
                    For idx As Integer = 0 To pgproto.Menus.Length - 1
                        Me.Menus(idx) = New MenuInfo()
                        Me.Menus(idx).Initialise(pgproto.Menus(idx))
                    Next
                End If
            End If

            Me.PageButtons = Nothing

            Me.Panels = Nothing
        End Sub

        Private _layoutDef As LayoutDefinition
        ''' <summary>
        ''' IsNullable True makes the serializer write a LayoutDef element with xsi:nil when the
        ''' value is Nothing, instead of leaving the element out.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("LayoutDef", IsNullable:=True)> Public Property LayoutDef As LayoutDefinition
            Get
                Return _layoutDef
            End Get
            Set
                _layoutDef = value
            End Set
        End Property

        ''' <summary>
        ''' Performs a linear scan on PanelControl.ID and returns at the first match. If Panels is
        ''' Nothing the result is False.
        ''' </summary>
        Public Function HasPanelID(ByVal id As Integer) As Boolean
            If IsNothing(Me.Panels) Then Return False
            For Each p As PanelControl In Me.Panels
                If p.ID = id Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Uses the same scan as HasPanelID but returns the first panel with that ID, or Nothing.
        ''' </summary>
        Public Function GetPanelByID(ByVal id As Integer) As PanelControl
            If IsNothing(Me.Panels) Then Return Nothing
            For Each p As PanelControl In Me.Panels
                If p.ID = id Then
                    Return p
                End If
            Next
            Return Nothing
        End Function
        ' This is the constructor that does initialisation from the page info classes.
        Friend Sub Initialise(ByVal pageInfo As GalvaVik.Designer.PageBuilder.PageInfo, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal deviceSize As Constants.DeviceSizeEnum)

            ' The whole build runs inside one Try. An exception at any step ends initialisation
            ' without notice, and the properties set before it remain on the page.
            If pageInfo Is Nothing Then
                Exit Sub
            End If

            Try
                Me.Self = New SelfControl()
                'here we fill in the self information.
                With Self

                    If (Not pageInfo.FullFilePath Is Nothing) Then
                        ' Keeps the last two path segments after turning forward slashes into
                        ' backslashes. Example: "C:\Site\Orders\ShowOrders.aspx" gives the Layout
                        ' "Orders\ShowOrders.aspx". A path with a single segment causes an index
                        ' of -1 to be read, and the outer Catch ends the build.
                        Dim filePaths As String = pageInfo.FullFilePath.Replace("/", "\")
                        Dim filePathArr As String() = filePaths.Split("\"c)
                        .Layout = CType(filePathArr.GetValue(filePathArr.Length - 2), String) + "\" + CType(filePathArr.GetValue(filePathArr.Length - 1), String)
                    End If

                    .Type = "Page"

                    ' The component's self Type decides the page type. Pagination, Header, Menu,
                    ' Footer and UserControl, matched without regard to case, all become
                    ' "UserControl". Any other value keeps "Page". If the attribute returns
                    ' Nothing, Equals throws and the outer Catch ends the build.
                    Dim sType As String = compDefinition.GetSelfAttribute("Type", Nothing)

                    If (sType.Equals("Pagination", StringComparison.InvariantCultureIgnoreCase)) Then
                        .Type = "UserControl"
                    ElseIf (sType.Equals("Header", StringComparison.InvariantCultureIgnoreCase)) Then
                        .Type = "UserControl"
                    ElseIf (sType.Equals("Menu", StringComparison.InvariantCultureIgnoreCase)) Then
                        .Type = "UserControl"
                    ElseIf (sType.Equals("Footer", StringComparison.InvariantCultureIgnoreCase)) Then
                        .Type = "UserControl"
                    ElseIf (sType.Equals("UserControl", StringComparison.InvariantCultureIgnoreCase)) Then
                        .Type = "UserControl"
                    End If
                    .RootLayout = .Type
                    ' The master-page options are always read with the Large device size,
                    ' whichever deviceSize was passed in. A layout is assigned only when the
                    ' option returns a value that is not Nothing.
                    If (Not AppInfoSettings.Current.GetOptionString("DefaultMasterPage", Nothing, "", Constants.DeviceSizeEnum.Large) Is Nothing) Then
                        .MasterLayout = AppInfoSettings.Current.GetOptionString("DefaultMasterPage", Nothing, "", Constants.DeviceSizeEnum.Large)
                    End If

                    ' Small devices get the mobile top-level master plus fixed popup and
                    ' new-window masters. Other sizes set only the top-level master.
                    If deviceSize = Constants.DeviceSizeEnum.Small Then
                        If (Not AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPageMobile", "NewPageOptions/MasterPages", "", Constants.DeviceSizeEnum.Large) Is Nothing) Then
                            .TopMasterLayout = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPageMobile", "NewPageOptions/MasterPages", "", Constants.DeviceSizeEnum.Large)
                        End If
                        .PopupMasterLayout = "../Master Pages/Popup.master"
                        .NewWindowMasterLayout = "../Master Pages/Blank.master"
                    Else
                        If (Not AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPage", "NewPageOptions/MasterPages", "", Constants.DeviceSizeEnum.Large) Is Nothing) Then
                            .TopMasterLayout = AppInfoSettings.Current.GetOptionString("DefaultTopLevelMasterPage", "NewPageOptions/MasterPages", "", Constants.DeviceSizeEnum.Large)
                        End If
                        'We do not set popup and newwindow master pages here
                        'anyway they will be at default values.
                    End If
                    If (Not IsNothing(compDefinition.GetVersion())) Then
                        .Version = compDefinition.GetVersion().ToString()
                    End If
                    ' Each descriptive self attribute is copied only when it exists, so any
                    ' attribute that is missing keeps the SelfControl default.
                    If compDefinition IsNot Nothing Then
                        If compDefinition.IsSelfAttributeExisting("Description") Then
                            .Description = compDefinition.GetSelfAttribute("Description", Nothing)
                        End If
                        If compDefinition.IsSelfAttributeExisting("DisplayName") Then
                            .DisplayName = compDefinition.GetSelfAttribute("DisplayName", Nothing)
                        End If

                        If compDefinition.IsSelfAttributeExisting("GenerateDirectory") Then
                            .GenerateDirectory = compDefinition.GetSelfAttribute("GenerateDirectory", Nothing)
                        End If

                        If compDefinition.IsSelfAttributeExisting("DeviceSize") Then
                            .DeviceSize = compDefinition.GetSelfAttribute("DeviceSize", Nothing)
                        End If
                        If compDefinition.IsSelfAttributeExisting("Name") Then
                            .Name = compDefinition.GetSelfAttribute("Name", Nothing)
                        End If
                    End If
                End With

                'This stores header information
                Dim pgHeader As New HeaderFooterControl
                ' The header counts as present only when InitializeHeader leaves it a non-blank
                ' Name. Otherwise Header keeps its earlier value and HasHeader becomes False.
                pgHeader.InitializeHeader(compDefinition)
                If (pgHeader.Name.Trim() <> "") Then
                    Me.Header = pgHeader
                    Me.HasHeader = True
                Else
                    Me.HasHeader = False
                End If

                'Now for Menus
                Try
                    If compDefinition IsNot Nothing Then
                        Dim menuArrayList As New ArrayList
                        ' Only compositors whose Type attribute is Menu, matched without regard to
                        ' case, become MenuInfo entries. HasMenu is set only when at least one is
                        ' found.
                        For Each cp As ComponentAttributeGroup In compDefinition.GetCompositors("")
                            If (cp.IsAttributePresent("Type") AndAlso cp.GetAttribute("Type", Nothing).Equals("Menu", StringComparison.InvariantCultureIgnoreCase)) Then
                                Dim pageMenu As New MenuInfo()
                                pageMenu.Initialize(cp)
                                menuArrayList.Add(pageMenu)
                            End If
                        Next
                        If menuArrayList.Count > 0 Then
                            Me.Menus = CType(menuArrayList.ToArray(GetType(MenuInfo)), MenuInfo())
                            Me.HasMenu = True
                        End If
                    End If
                Catch ex As Exception
                    'skipping it for now
                End Try

                
                Me.ChildPanelLayoutStyle = "Stacked"
                Dim pnlArrayList As New ArrayList
                ' Makes one PanelControl for each record that has a non-empty TableAlias, in the
                ' order of the records array. Each panel receives this page so it can work with
                ' the page during its own initialisation.
                If (pageInfo.NumberOfRecords <> 0) Then
                    Dim rList As ArrayList = pageInfo.GetRecordsArray()
                    For Each rec As DesignerUI.PageBuilder.RecordInfo In rList
                        If (rec.TableAlias <> "") Then 'Add only if its a table view
                            Dim pnlName As String = Nothing

                            If Not rec.ParentRecord Is Nothing Then
                                pnlName = rec.ParentRecord.Name
                            End If
                            Dim pnlCtl As New PanelControl()
                            pnlCtl.Initialise(rec, Me, compDefinition)
                            pnlArrayList.Add(pnlCtl)

                            If (Not rec.IsTablePanel) Then
                                ' Page buttons come from the first non-table record that yields
                                ' any buttons. Once PageButtons holds entries, later records are
                                ' skipped. Each call receives the device size of that record's
                                ' panel.
                                If Not (Me.PageButtons IsNot Nothing AndAlso Me.PageButtons.Length > 0) Then
                                    SetPageButtons(rec, compDefinition, pnlCtl.DeviceSizeEnum)
                                End If
                            End If
                        End If
                    Next
                End If
                ' Panels always becomes an array, which is empty when no record qualifies, so
                ' callers can tell "built with no panels" apart from Nothing.
                Me.Panels = CType(pnlArrayList.ToArray(GetType(PanelControl)), PanelControl())

                Dim pgFooter As New HeaderFooterControl
                pgFooter.InitializeFooter(compDefinition)
                ' Follows the same rule as the header: a footer whose Name is blank sets HasFooter
                ' False and leaves Footer unassigned.
                If (pgFooter.Name.Trim() <> "") Then
                    Me.Footer = pgFooter
                    Me.HasFooter = True
                Else
                    Me.HasFooter = False
                End If

            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Converts the shown buttons of one record into ButtonControl entries. It reads each
        ''' button's settings from the compositor with the same name in the component definition.
        ''' Buttons that were not originally shown, or that have no compositor, are dropped.
        ''' </summary>
        Friend Sub SetPageButtons(ByVal recInfo As GalvaVik.DesignerUI.PageBuilder.RecordInfo, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal deviceSize As Constants.DeviceSizeEnum)
            Dim strButtonSizeStr As String = ""
            ' Only the Small size changes the image file. Example: Small gives
            ' "..\Shared\ThemeButtonMobile.html", and every other size gives
            ' "..\Shared\ThemeButton.html".
            Select Case deviceSize
                Case Constants.DeviceSizeEnum.Small
                    strButtonSizeStr = "Mobile"
                Case Else
            End Select
            If recInfo Is Nothing Then Exit Sub
            Dim btnsArr As ArrayList = recInfo.GetButtonsArray()
            If btnsArr Is Nothing OrElse btnsArr.Count <= 0 Then
                Exit Sub
            End If
            Dim btnArrayList As New ArrayList

            For Each btn As DesignerUI.PageBuilder.ButtonInfo In btnsArr
                If (btn.WasOriginallyShown) Then
                    Dim btnInfo As GalvaVik.Designer.Cdf.ComponentAttributeGroup
                    If compDefinition.IsCompositorExisting(btn.Name) Then
                        btnInfo = compDefinition.GetCompositor(btn.Name, False)
                    Else
                        btnInfo = Nothing
                    End If
                    If btnInfo IsNot Nothing Then
                        Dim pageBtn As New ButtonControl
                        ' The action name is parsed into ButtonActionName without regard to case.
                        ' A name with no matching enum member throws ArgumentException.
                        pageBtn.ButtonActionType = CType([Enum].Parse(GetType(ButtonActionName), btn.ButtonActionType.ToString(), True), ButtonActionName)
                        ' Each setting first tries the plain property name and then the "Button-"
                        ' form. CausesValidation is converted by CType, so a value such as "yes"
                        ' that is not Boolean or numeric throws InvalidCastException.
                        If btnInfo.IsPropertyExists("CausesValidation", False) = True Then
                            pageBtn.CausesValidation = CType(btnInfo.GetPropertyString("CausesValidation", False, Nothing), Boolean)
                        ElseIf btnInfo.IsPropertyExists("Button-CausesValidation", False) = True Then
                            pageBtn.CausesValidation = CType(btnInfo.GetPropertyString("Button-CausesValidation", False, Nothing), Boolean)
                        End If

                        If btnInfo.IsPropertyExists("CommandName", False) Then
                            pageBtn.CommandName = btnInfo.GetPropertyString("CommandName", False, Nothing)
                        ElseIf btnInfo.IsPropertyExists("Button-CommandName", False) Then
                            pageBtn.CommandName = btnInfo.GetPropertyString("Button-CommandName", False, Nothing)
                        Else
                            ' When neither command property exists, the command defaults to
                            ' Redirect.
                            pageBtn.CommandName = "Redirect"
                        End If

                        If btnInfo.IsPropertyExists("Consumers", False) = True Then
                            pageBtn.Consumers = btnInfo.GetPropertyString("Consumers", False, Nothing)
                        ElseIf btnInfo.IsPropertyExists("Button-Consumers", False) = True Then
                            pageBtn.Consumers = btnInfo.GetPropertyString("Button-Consumers", False, Nothing)
                        End If
                        pageBtn.IsShown = True
                        pageBtn.Name = btn.Name

                        If btnInfo.IsPropertyExists("RedirectURL", False) = True Then
                            pageBtn.RedirectURL = btnInfo.GetPropertyString("RedirectURL", False, Nothing)
                        ElseIf btnInfo.IsPropertyExists("Button-RedirectURL", False) = True Then
                            pageBtn.RedirectURL = btnInfo.GetPropertyString("Button-RedirectURL", False, Nothing)
                        End If

                        If btnInfo.IsPropertyExists("ToolTip", False) Then
                            pageBtn.ToolTip = btnInfo.GetPropertyString("ToolTip", False, Nothing)
                        End If
                        ' When both exist, Button-Text replaces the ToolTip value read just above,
                        ' because it is assigned last.
                        If btnInfo.IsPropertyExists("Button-Text", False) Then
                            pageBtn.ToolTip = btnInfo.GetPropertyString("Button-Text", False, Nothing)
                        End If


                        pageBtn.ImageURL = "..\Shared\ThemeButton" + strButtonSizeStr + ".html"
                        btnArrayList.Add(pageBtn)
                    End If
                End If
            Next
            ' HasRecordPanel is set to True only when at least one button was built. A record that
            ' yields no buttons leaves PageButtons and HasRecordPanel as they were.
            If btnArrayList.Count <> 0 Then
                Me.PageButtons = CType(btnArrayList.ToArray(GetType(ButtonControl)), ButtonControl())
                Me.HasRecordPanel = True
            End If


        End Sub


        ''' <summary>
        ''' Returns the panel based on the idx thats passed.
        ''' </summary>
        ''' <param name="idx"></param>
        ''' <returns>Panel control object based on the index</returns>
        ''' <remarks></remarks>
        Public Function GetPanelByOrder(ByVal idx As Integer) As PanelControl
            ' Returns Nothing for a negative index, an index past the end, or missing panels,
            ' instead of throwing.
            If IsNothing(Me.Panels) OrElse idx < 0 OrElse idx >= Me.Panels.Length Then Return Nothing
            Return Me.Panels(idx)
        End Function

        ''' <summary>
        ''' Returns the first panel whose Name equals pname, using VB string equality. The search is
        ''' linear in array order.
        ''' </summary>
        Public Function GetPanel(ByVal pname As String) As PanelControl
            If IsNothing(Me.Panels) Then Return Nothing
            For Each p As PanelControl In Me.Panels
                If p.Name = pname Then
                    Return p
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the same first-match linear search as GetPanel, but over Menus by name.
        ''' </summary>
        Public Function GetMenu(ByVal mname As String) As MenuInfo
            If IsNothing(Me.Menus) Then Return Nothing
            For Each p As MenuInfo In Me.Menus
                If p.Name = mname Then
                    Return p
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Calling GetPanel with no argument binds to this overload and looks for panel ID 1.
        ''' Unlike HasPanelID, it also returns Nothing at once for an empty array.
        ''' </summary>
        Public Function GetPanel(Optional ByVal PanelId As Integer = 1) As PanelControl
            If IsNothing(Me.Panels) OrElse Me.Panels.Length = 0 Then Return Nothing
            For Each p As PanelControl In Me.Panels
                If p.ID = PanelId Then
                    Return p
                End If
            Next
            Return Nothing
        End Function
    End Class


End Namespace
