' Reads and writes one table's definition as XML on top of XmlDefinition. Table-wide settings are
' named child elements of Root, some carrying a data-source attribute. Each column is an element
' under ColumnDefinition, found by its InternalName or ColumnNum attribute, and foreign keys are
' foreignKey groups inside a column. An optional query element hangs off Root. Enum members become
' element or attribute names through GetTag, which indexes parallel string arrays. Form posts flow
' through ExtractName into CreateOrUpdateColumn. The shared startingColumn affects every instance,
' and SetTableName overwrites the alias, so a custom alias must be set after it.
Option Explicit On 

Imports System.Xml

Namespace Designer
    Class Definition
        Inherits XmlDefinition

        ''' <summary>
        ''' Sentinel that UpdateXml stores in place of a UI name equal to the one derived from the
        ''' column's stored name, so a stored value can be told apart from the derived default.
        ''' </summary>
        Friend Const UseDefaultDisplayName As String = "%LANRODEX_DEFAULT%"
        ''' <summary>
        ''' Holds the same sentinel text as UseDefaultDisplayName, so code testing for either one
        ''' matches both.
        ''' </summary>
        Friend Const UseDefaultVisibleWidth As String = "%LANRODEX_DEFAULT%"

#Region " XML Structure "
#Region " Column Definition "

        ''' <summary>
        ''' Attribute on Root holding the table type. _TABLEFUNCTIONTYPE and the literal in
        ''' GetTableFunctionType name the same attribute, so SetTableType and SetTableFunctionType
        ''' overwrite each other and the last call wins.
        ''' </summary>
        Friend Const _TABLETYPE As String = "Type"
        ''' <summary>
        ''' Attribute on each column element that GetValue(row, ...), GetLastColumnNum and
        ''' RemoveColumn look columns up by; every column write path sets it to the column's count.
        ''' </summary>
        Friend Const _COLUMN_NUM As String = "ColumnNum"
#End Region

#Region " Queries "



#End Region
#End Region

#Region "Structure Tags"

        ''' <summary>
        ''' Indexed by the parentTags ordinal in GetTag, so its order and length must match that
        ''' enum; GetTag(parentTags.COLUMN) returns the column element name that
        ''' CreateOrUpdateColumn also uses directly.
        ''' </summary>
        Private Shared ReadOnly parentTagsArr() As String = { _
            _DEFAULT_COLUMN_TAG_NAME}
        'Database Function Tags
        Friend Const _TABLEFUNCTIONTYPE As String = "Type"

        ''' <summary>
        ''' Indexed by the columnTags ordinal, so entry order must stay in step with the enum. For
        ''' example, DISPLAY_NAME (ordinal 1) maps to "columnName", DEFAULT_UI_NAME (2) to
        ''' "columnUIName", FK (15) to "foreignKey" and REQUIRED (27) to "columnRequired". Inserting
        ''' a name here without inserting a member at the same place in the enum shifts every later
        ''' tag.
        ''' </summary>
        Private Shared ReadOnly columnTagsArr() As String = { _
            _DATA_INTERNAL_NAME, _
            "columnName", _
            "columnUIName", _
            "columnType", _
            "columnDBType", _
            "columnLengthSet", _
            "columnDefault", _
            "columnDBDefault", _
            "columnConstraint", _
            "columnIndex", _
            "columnUnique", _
            "columnFunction", _
            "columnFormat", _
            "columnDBFormat", _
            "columnPK", _
            "foreignKey", _
            "columnFKTable", _
            "columnFKOwner", _
            "columnFKColumn", _
            "columnFKName", _
            "columnFKLinked", _
            "columnFKColumnDisplay", _
            "foreignKeyType", _
            "columnPermanent", _
            "columnComputed", _
            "columnIdentity", _
            "columnReadOnly", _
            "columnRequired", _
            "columnNotNull", _
            "columnCaseSensitive", _
            "columnCollation", _
            "columnFullText", _
            "columnVisibleWidth", _
            "columnTableAliasName", _
            "columnTableClassName", _
            "columnCodeName", _
            "columnVirtualPK", _
            "applyInitializeReadingRecord", _
            "applyInitializeInsertingRecord", _
            "applyInitializeUpdatingRecord", _
            "readingRecordFormula", _
            "insertingRecordFormula", _
            "updatingRecordFormula", _
            "applyValidateInsertingRecord", _
            "applyValidateUpdatingRecord", _
            "insertingFormula", _
            "updatingFormula", _
            "excludeFromPage", _
            "applyLabelText", _
            "applyDefaultValue", _
            "applyDFKA"}

        ''' <summary>
        ''' Indexed by the miscTags ordinal; each entry is the name of a child element of Root, and
        ''' the order must match miscTags member for member.
        ''' </summary>
        Private Shared ReadOnly miscTagsArr() As String = { _
            _DEFAULT_COLUMN_DEFINTION_NAME, _
            "AppShortName", _
            "ConcurrencyMethod", _
            "Owner", _
            "TableName", _
            "TableCodeName", _
            "TableAliasName", _
            "TableStoredProcPrefix", _
            _XMLVersion, _
            "ConnectionName", _
            "canCreateRecords", _
            "canEditRecords", _
            "canDeleteRecords", _
            "canViewRecords", _
            "IsUserTable", _
            "UserUserIDField", _
            "UserEmailField", _
            "UserUserNameField", _
            "UserPassword", _
            "IsRoleTable", _
            "RoleUserID", _
            "RoleRoleID", _
            "TableStatus", _
            "PagingMethod", _
            "InUse", _
            "FolderName", _
            "MenuName", _
            "QSPath"}

#End Region

        ''' <summary>
        ''' Table kinds stored by name in the Type attribute. The String overloads below compare
        ''' upper-cased text against these member names, so renaming a member changes what older
        ''' definitions parse to.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum TABLETYPES
            GENERIC
            VIEW
            USER
            WORKFLOW
            WORKFLOWJOURNAL
            NAVMENU
            VIRTUAL
            USERVIEW
        End Enum

        ''' <summary>
        ''' Written by name into the same Type attribute that TABLETYPES uses.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum TABLEFUNCTIONTYPE
            NORMAL
            USER
            USER_ROLE
        End Enum

        ''' <summary>
        ''' Its single member selects the column element name from parentTagsArr.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum parentTags
            [COLUMN]
        End Enum

        ''' <summary>
        ''' Member order is the index into columnTagsArr. Add new members only together with the
        ''' array entry at the same position.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum columnTags
            [INTERNAL_NAME]
            [DISPLAY_NAME]
            [DEFAULT_UI_NAME]
            [TYPE]
            [DB_TYPE]
            [LENGTH_SET]
            [DEFAULT_]
            [DB_DEFAULT]
            [CONSTRAINT]
            [INDEX]
            [UNIQUE]
            [FUNCTION_]
            [FORMAT]
            [DB_FORMAT]
            [PK]
            [FK]
            [FKTABLE]
            [FKOWNER]
            [FKCOLUMN]
            [FKNAME]
            [FKLINKED]
            [FKCOLUMN_DISPLAY]
            [FK_TYPE]
            [PERMANENT]
            [COMPUTED_IN_DB]
            [IDENTITY]
            [READ_ONLY]
            [REQUIRED]
            [NOT_NULL]
            [CASE_SENSITIVE]
            [COLLATION]
            [FULL_TEXT]
            [VISIBLE_WIDTH]
            [TABLE_ALIAS_NAME]
            [TABLE_CLASS_NAME]
            [CODE_NAME]
            [PK_VIRTUAL]
            [APPLY_INITIALIZE_READING_RECORD]
            [APPLY_INITIALIZE_INSERTING_RECORD]
            [APPLY_INITIALIZE_UPDATING_RECORD]
            [READING_RECORD_FORMULA]
            [INSERTING_RECORD_FORMULA]
            [UPDATING_RECORD_FORMULA]
            [APPLY_VALIDATE_INSERTING_RECORD]
            [APPLY_VALIDATE_UPDATING_RECORD]
            [INSERTING_FORMULA]
            [UPDATING_FORMULA]
            [EXCLUDE_FROM_PAGE]
            [APPLY_LABELTEXT]
            [APPLY_DEFAULTVALUE]
            [APPLY_DFKA]
        End Enum

        ''' <summary>
        ''' Member order is the index into miscTagsArr, so both must change together.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum miscTags
            [COLUMN_DEFINITION]
            [APP_SHORT_NAME]
            [CONCURRENCY_METHOD]
            [OWNER]
            [TABLE_NAME]
            [TABLE_CODE_NAME]
            [TABLE_ALIAS_NAME]
            [TABLE_STORED_PROC_PREFIX]
            [VERSION]
            [CONNECTION_NAME]
            [CAN_CREATE_RECORDS]
            [CAN_EDIT_RECORDS]
            [CAN_DELETE_RECORDS]
            [CAN_VIEW_RECORDS]
            [IS_USER_TABLE]
            [USER_ID_FIELD]
            [USER_EMAIL_FIELD]
            [USER_NAME_FIELD]
            [USER_PASSWORD_FIELD]
            [IS_ROLE_TABLE]
            [ROLE_USER_ID_FIELD]
            [ROLE_ROLE_ID]
            [TABLE_STATUS]
            [PAGING_METHOD]
            [INUSE]
            [FOLDER_NAME]
            [MENU_NAME]
            QS_PATH
        End Enum

        ''' <summary>
        ''' Shared by every Definition. Columns whose count is below it get REQUIRED forced to "Y"
        ''' on each write and are never removed by RemoveColumn; at 0 neither rule applies to
        ''' non-negative counts. Typed Object, so the comparisons with Integer are late-bound.
        ''' </summary>
        Friend Shared startingColumn As Object = 0

        ''' <summary>
        ''' After the base constructor sets up the document, the table name and version just read
        ''' are written back through CreateOrUpdateMisc, so both settings go through the same write
        ''' path as later updates.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
            Me.CreateOrUpdateMisc(Me.Root, miscTags.TABLE_NAME, GetTableName())
            Me.CreateOrUpdateMisc(Me.Root, miscTags.VERSION, GetVersion())
        End Sub

        ''' <summary>
        ''' Same as the parameterless constructor, but the base first loads the definition from the
        ''' given file, so the values written back are the ones read from it.
        ''' </summary>
        Friend Sub New(ByVal fileInfo As System.IO.FileInfo)
            MyBase.New(fileInfo)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.TABLE_NAME, GetTableName())
            Me.CreateOrUpdateMisc(Me.Root, miscTags.VERSION, GetVersion())
        End Sub
        Friend Function GetTableType() As String
            Return Me.Root.GetAttribute(_TABLETYPE)
        End Function
        Friend Sub SetTableType(ByVal tableType As TABLETYPES)
            Me.Root.SetAttribute(_TABLETYPE, tableType.ToString)
        End Sub
        ''' <summary>
        ''' USER and USERVIEW give True. Any other value gives False, either through the listed case
        ''' or by leaving the Select without a Return, which yields the Boolean default.
        ''' </summary>
        Friend Shared Function isUserType(ByVal type As TABLETYPES) As Boolean
            Select Case type
                Case TABLETYPES.USER, TABLETYPES.USERVIEW
                    Return True
                Case TABLETYPES.GENERIC, TABLETYPES.VIEW, TABLETYPES.WORKFLOW, TABLETYPES.NAVMENU, TABLETYPES.VIRTUAL
                    Return False
            End Select
        End Function
        ''' <summary>
        ''' Case-insensitive match against the member names, so "user" and "UserView" give True.
        ''' Nothing and any unknown text give False.
        ''' </summary>
        Friend Shared Function isUserType(ByVal type As String) As Boolean
            If type Is Nothing Then
                Return False
            End If
            Select Case type.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                Case TABLETYPES.USER.ToString, TABLETYPES.USERVIEW.ToString
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Moves a type into or out of its user variant. With isUser, VIEW and USERVIEW become
        ''' USERVIEW and every other type becomes USER. Without it, USER goes back to GENERIC,
        ''' USERVIEW to VIEW, and anything else comes back unchanged.
        ''' </summary>
        Friend Shared Function SetUserType(ByVal type As TABLETYPES, ByVal isUser As Boolean) As TABLETYPES
            If isUser Then
                Select Case type
                    Case TABLETYPES.GENERIC, TABLETYPES.USER
                        Return TABLETYPES.USER
                    Case TABLETYPES.VIEW, TABLETYPES.USERVIEW
                        Return TABLETYPES.USERVIEW
                    Case Else
                        Return TABLETYPES.USER
                End Select
            Else 'not user
                Select Case type
                    Case TABLETYPES.USER
                        Return TABLETYPES.GENERIC
                    Case TABLETYPES.USERVIEW
                        Return TABLETYPES.VIEW
                    Case TABLETYPES.WORKFLOW, TABLETYPES.NAVMENU, TABLETYPES.VIRTUAL, TABLETYPES.GENERIC, TABLETYPES.VIEW
                        Return type
                    Case Else
                        Return type
                End Select
            End If
        End Function
        ''' <summary>
        ''' Text form of the conversion above, differing in that VIRTUAL stays VIRTUAL when isUser
        ''' is set and unknown text becomes USER. type must not be Nothing, because ToUpper is
        ''' called on it directly.
        ''' </summary>
        Friend Shared Function SetUserType(ByVal type As String, ByVal isUser As Boolean) As TABLETYPES
            Dim tmp As TABLETYPES
            If isUser Then
                Select Case type.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                    Case TABLETYPES.GENERIC.ToString
                        Return TABLETYPES.USER
                    Case TABLETYPES.VIEW.ToString
                        Return TABLETYPES.USERVIEW
                    Case TABLETYPES.VIRTUAL.ToString
                        Return TABLETYPES.VIRTUAL
                    Case TABLETYPES.USER.ToString
                        Return TABLETYPES.USER
                    Case TABLETYPES.USERVIEW.ToString
                        Return TABLETYPES.USERVIEW
                    Case Else
                        Return TABLETYPES.USER
                End Select
            Else
                ' The first Select handles the user-to-plain mappings; any text it does not match
                ' falls to the second Select, which only turns recognised names into their
                ' members.
                Select Case type.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                    Case TABLETYPES.USER.ToString
                        Return TABLETYPES.GENERIC
                    Case TABLETYPES.USERVIEW.ToString
                        Return TABLETYPES.VIEW
                    Case TABLETYPES.VIRTUAL.ToString
                        Return TABLETYPES.VIRTUAL
                End Select
                Select Case type.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                    Case TABLETYPES.GENERIC.ToString
                        Return TABLETYPES.GENERIC
                    Case TABLETYPES.VIEW.ToString
                        Return TABLETYPES.VIEW
                    Case TABLETYPES.USER.ToString
                        Return TABLETYPES.USER
                    Case TABLETYPES.WORKFLOW.ToString
                        Return TABLETYPES.WORKFLOW
                    Case TABLETYPES.WORKFLOWJOURNAL.ToString
                        Return TABLETYPES.WORKFLOWJOURNAL
                    Case TABLETYPES.NAVMENU.ToString
                        Return TABLETYPES.NAVMENU
                    Case TABLETYPES.VIRTUAL.ToString
                        Return TABLETYPES.VIRTUAL
                    Case TABLETYPES.USERVIEW.ToString
                        Return TABLETYPES.USERVIEW
                    Case Else
                        ' tmp is never assigned, so unknown text returns the enum's first member,
                        ' GENERIC.
                        Return tmp
                End Select
            End If
        End Function
        ''' <summary>
        ''' Reads the same Type attribute as GetTableType, so it returns whichever of the two
        ''' setters ran last.
        ''' </summary>
        Friend Function GetTableFunctionType() As String
            Return Me.Root.GetAttribute("Type")
        End Function
        Friend Sub SetTableFunctionType(ByVal tableFunctionType As TABLEFUNCTIONTYPE)
            Me.Root.SetAttribute("Type", tableFunctionType.ToString)
        End Sub

#Region "Structure Utilities"

        ''' <summary>
        ''' Each GetTag overload converts the enum to its ordinal and indexes the matching array; a
        ''' value cast from an integer outside the enum's range throws IndexOutOfRangeException.
        ''' </summary>
        Friend Shared Function GetTag(ByVal parentTag As parentTags) As String
            Return parentTagsArr(CInt(parentTag))
        End Function

        Friend Shared Function GetTag(ByVal columnTag As columnTags) As String
            Return columnTagsArr(CInt(columnTag))
        End Function

        Friend Shared Function GetTag(ByVal miscTag As miscTags) As String
            Return miscTagsArr(CInt(miscTag))
        End Function

        ''' <summary>
        ''' Builds a column data id from the form column prefix plus the tag names for the parent
        ''' and the column property, delegating the format to XmlDefinition.CreateDataId.
        ''' </summary>
        Protected Shared Overloads Function CreateDataId(ByVal parentTag As parentTags, ByVal tag As columnTags, ByVal internalName As String) As String
            Return XmlDefinition.CreateDataId(_FORM_COLUMN_PREFIX, GetTag(parentTag), GetTag(tag), internalName)
        End Function

        ''' <summary>
        ''' Builds a misc id from the form misc prefix, delegating the format to
        ''' XmlDefinition.CreateMiscId.
        ''' </summary>
        Protected Shared Overloads Function CreateMiscId(ByVal tag As String, ByVal internalName As String) As String
            Return XmlDefinition.CreateMiscId(_FORM_MISC_PREFIX, tag, internalName)
        End Function

#End Region

#Region "Misc Getters"

        Friend Function GetOwner() As String
            Return Me.GetMiscValue(Me.Root, GetTag(miscTags.OWNER))
        End Function
        Friend Function GetTableName() As String
            Return GetMiscValue(Root, GetTag(miscTags.TABLE_NAME))
        End Function
        Friend Function GetTableCodeName() As String
            Return GetMiscValue(Root, GetTag(miscTags.TABLE_CODE_NAME))
        End Function
        Friend Function GetQSPath() As String
            Return GetMiscValue(Root, GetTag(miscTags.QS_PATH))
        End Function
        Friend Function GetFolderName() As String
            Return GetMiscValue(Root, GetTag(miscTags.FOLDER_NAME))
        End Function
        Friend Function GetMenuName() As String
            Return GetMiscValue(Root, GetTag(miscTags.MENU_NAME))
        End Function
        ''' <summary>
        ''' A missing or empty stored alias is derived from the table name instead. For example,
        ''' "Order Lines" becomes "Order_Lines_", and "3D Parts" becomes "Alias_3D_Parts_" because
        ''' the first character is a digit. The derived value is not saved. GetTableName must not
        ''' return Nothing here, because Replace is called on it.
        ''' </summary>
        Friend Function GetTableAliasName() As String
            Dim tableAliasName As String = GetMiscValue(Root, GetTag(miscTags.TABLE_ALIAS_NAME))
            If IsNothing(tableAliasName) OrElse tableAliasName.Length = 0 Then
                tableAliasName = GetTableName.Replace(" ", "_") + "_"
                If Char.IsDigit(tableAliasName.Chars(0)) Then
                    tableAliasName = "Alias_" & tableAliasName
                End If
            End If
            Return tableAliasName
        End Function
        Friend Function GetTableStoredProcPrefix() As String
            Return GetMiscValue(Root, GetTag(miscTags.TABLE_STORED_PROC_PREFIX))
        End Function

        ''' <summary>
        ''' Returns one more than the largest numeric InternalName among the columns, or "0" when
        ''' there are none. For example, internal names 0, 2 and 5 give "6". Integer.Parse throws if
        ''' any column's internal name is empty or not an integer.
        ''' </summary>
        Friend Function GetColumnNum() As String
            Dim num As Integer = 0
            If ColumnDefinition.ChildNodes.Count = 0 Then
                Return num.ToString
            End If
            Dim currentNum As Integer

            For Each colElement As XmlElement In ColumnDefinition.ChildNodes
                currentNum = Integer.Parse(colElement.GetAttribute(_DATA_INTERNAL_NAME))
                If currentNum > num Then
                    num = currentNum
                End If

            Next
            Return (num + 1).ToString
        End Function

        Friend Function GetVersion() As String
            Return Me.GetMiscValue(Me.Root, GetTag(miscTags.VERSION))
        End Function

        ''' <summary>
        ''' Reads the data-source attribute from the misc element named by tag. A missing or blank
        ''' attribute gives UnSpecified; any other text is parsed by member name, and Enum.Parse
        ''' throws on a name that is not a DataSources member.
        ''' </summary>
        Friend Function GetDataSourceAttribute(ByVal tag As String) As XmlDefinition.DataSources
            Dim dataSource As String
            Dim feat As String = CInt(DataSources.UnSpecified)
            dataSource = GetMiscValueAttribute(Root, tag, _DATA_SOURCE)
            If Not dataSource Is Nothing AndAlso dataSource.Trim <> "" Then
                feat = CStr(CInt([Enum].Parse(GetType(DataSources), dataSource)))
            End If
            Return CType(feat, DataSources)
        End Function

        ''' <summary>
        ''' Each permission flag is true only when the stored text, trimmed and upper-cased, equals
        ''' "Y". A missing element, "N" or "yes" all read as false. The matching setters always
        ''' write "Y" or "N".
        ''' </summary>
        Friend Function GetCanCreateRecords() As Boolean
            Return Trim(GetMiscValue(Root, GetTag(miscTags.CAN_CREATE_RECORDS))).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "Y"
        End Function

        Friend Function GetCanCreateRecordsDataSource() As XmlDefinition.DataSources
            Return GetDataSourceAttribute(GetTag(miscTags.CAN_CREATE_RECORDS))
        End Function

        Friend Function GetCanEditRecords() As Boolean
            Return Trim(GetMiscValue(Root, GetTag(miscTags.CAN_EDIT_RECORDS))).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "Y"
        End Function

        Friend Function GetCanEditRecordsDataSource() As XmlDefinition.DataSources
            Return GetDataSourceAttribute(GetTag(miscTags.CAN_EDIT_RECORDS))
        End Function

        Friend Function GetCanDeleteRecords() As Boolean
            Return Trim(GetMiscValue(Root, GetTag(miscTags.CAN_DELETE_RECORDS))).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "Y"
        End Function
        Friend Function GetCanDeleteRecordsDataSource() As XmlDefinition.DataSources
            Return GetDataSourceAttribute(GetTag(miscTags.CAN_DELETE_RECORDS))
        End Function
        Friend Function GetCanViewRecords() As Boolean
            Return Trim(GetMiscValue(Root, GetTag(miscTags.CAN_VIEW_RECORDS))).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "Y"
        End Function
        Friend Function GetCanViewRecordsDataSource() As XmlDefinition.DataSources
            Return GetDataSourceAttribute(GetTag(miscTags.CAN_VIEW_RECORDS))
        End Function

        Friend Function GetIsUserTable() As Boolean
            Return Trim(GetMiscValue(Root, GetTag(miscTags.IS_USER_TABLE))).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "Y"
        End Function

        ''' <summary>
        ''' The user-table field getters return the stored field name trimmed; VB's Trim turns a
        ''' missing value into an empty string.
        ''' </summary>
        Friend Function GetUserUserIDField() As String
            Return Trim(GetMiscValue(Root, GetTag(miscTags.USER_ID_FIELD)))
        End Function
        Friend Function GetUserEmailField() As String
            Return Trim(GetMiscValue(Root, GetTag(miscTags.USER_EMAIL_FIELD)))
        End Function
        Friend Function GetUserUserNameField() As String
            Return Trim(GetMiscValue(Root, GetTag(miscTags.USER_NAME_FIELD)))
        End Function
        Friend Function GetUserPasswordField() As String
            Return Trim(GetMiscValue(Root, GetTag(miscTags.USER_PASSWORD_FIELD)))
        End Function

        Friend Function GetIsRoleTable() As Boolean
            Return Trim(GetMiscValue(Root, GetTag(miscTags.IS_ROLE_TABLE))).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "Y"
        End Function
        Friend Function GetRoleUserIDField() As String
            Return Trim(GetMiscValue(Root, GetTag(miscTags.ROLE_USER_ID_FIELD)))
        End Function
        Friend Function GetRoleRoleIDField() As String
            Return Trim(GetMiscValue(Root, GetTag(miscTags.ROLE_ROLE_ID)))
        End Function

        Friend Function GetTableStatus() As String
            Return Trim(GetMiscValue(Root, GetTag(miscTags.TABLE_STATUS)))
        End Function

        Friend Function GetConnectionName() As String
            Return GetMiscValue(Root, GetTag(miscTags.CONNECTION_NAME))
        End Function
#End Region

#Region "Misc Setters"

        Friend Sub SetConnectionName(ByVal text As String)
            CreateOrUpdateMisc(Root, miscTags.CONNECTION_NAME, text)
        End Sub
        Friend Function GetAppShortName() As String
            Return GetMiscValue(Root, GetTag(miscTags.APP_SHORT_NAME))
        End Function

        Friend Sub SetAppShortName(ByVal text As String)
            CreateOrUpdateMisc(Root, miscTags.APP_SHORT_NAME, text)
        End Sub
        Friend Function GetConcurrencyMethod() As String
            Return GetMiscValue(Root, GetTag(miscTags.CONCURRENCY_METHOD))
        End Function

        Friend Function SetConcurrencyMethod(ByVal text As String) As String
            CreateOrUpdateMisc(Root, miscTags.CONCURRENCY_METHOD, text)
        End Function

        ''' <summary>
        ''' An absent or empty setting reads as "Somersault". SetPagingMethod removes the element
        ''' for that value, so only other methods are ever stored.
        ''' </summary>
        Friend Function GetPagingMethod() As String
            Dim method As String = GetMiscValue(Root, GetTag(miscTags.PAGING_METHOD))
            If IsNothing(method) OrElse method.Length = 0 Then
                Return "Somersault"
            End If

            Return method
        End Function
        Friend Sub SetPagingMethod(ByVal text As String)

            ' The comparison is case-sensitive under the default Option Compare Binary, so
            ' "somersault" is stored as text rather than removed.
            If (text = "Somersault") Then
                RemoveMisc(Me.Root, miscTags.PAGING_METHOD)
            Else
                Me.CreateOrUpdateMisc(Me.Root, miscTags.PAGING_METHOD, text)
            End If
        End Sub


        Friend Sub SetApplicationId(ByVal text)
        End Sub

        ''' <summary>
        ''' Reads as in use unless the stored text is "N". SetInUse(True) deletes the element, so an
        ''' absent element means in use.
        ''' </summary>
        Friend Function GetInUse() As Boolean
            Return Not Trim(GetMiscValue(Root, GetTag(miscTags.INUSE))).ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "N"
        End Function
        Friend Sub SetInUse(ByVal inuse As Boolean)
            If inuse Then
                RemoveMisc(Me.Root, miscTags.INUSE)
            Else
                Me.CreateOrUpdateMisc(Me.Root, miscTags.INUSE, "N")
            End If
        End Sub

        Friend Sub SetOwner(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.OWNER, text)
        End Sub


        ''' <summary>
        ''' Also replaces the alias with the one NamingPolicy derives from the new name, discarding
        ''' any alias set before. Call SetTableAliasName after this to keep a custom alias.
        ''' </summary>
        Friend Sub SetTableName(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.TABLE_NAME, text)
            Me.SetTableAliasName(NamingPolicy.GetTableAliasName(CStr(text)))
        End Sub
        Friend Sub SetTableCodeName(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.TABLE_CODE_NAME, text)
        End Sub
        Friend Sub SetQSPath(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.QS_PATH, text)
        End Sub
        Friend Sub SetFolderName(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.FOLDER_NAME, text)
        End Sub
        Friend Sub SetMenuName(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.MENU_NAME, text)
        End Sub
        Friend Sub SetTableAliasName(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.TABLE_ALIAS_NAME, text)
        End Sub
        Friend Sub SetTableStoredProcPrefix(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.TABLE_STORED_PROC_PREFIX, text)
        End Sub

        Friend Sub SetVersion(ByVal text)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.VERSION, text)
        End Sub

        ''' <summary>
        ''' Sets the data-source attribute on the misc element for the given tag through
        ''' UpdateMiscAttribute.
        ''' </summary>
        Friend Sub SetMiscAttribute(ByVal tag As miscTags, ByVal value As String)
            UpdateMiscAttribute(Root, tag, _DATA_SOURCE, value)
        End Sub

        Friend Sub SetCanCreateRecords(ByVal can As Boolean)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.CAN_CREATE_RECORDS, IIf(can, "Y", "N"))
        End Sub
        Friend Sub SetCanCreateRecordsDataSource(ByVal dataSource As XmlDefinition.DataSources)
            ' UnSpecified returns before writing, so these data-source setters can change the
            ' stored source but never clear it.
            If dataSource = DataSources.UnSpecified Then Return
            SetMiscAttribute(miscTags.CAN_CREATE_RECORDS, dataSource.ToString)
        End Sub

        Friend Sub SetCanEditRecords(ByVal can As Boolean)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.CAN_EDIT_RECORDS, IIf(can, "Y", "N"))

        End Sub
        Friend Sub SetCanEditRecordsDataSource(ByVal dataSource As XmlDefinition.DataSources)
            If dataSource = DataSources.UnSpecified Then Return
            SetMiscAttribute(miscTags.CAN_EDIT_RECORDS, dataSource.ToString)
        End Sub

        Friend Sub SetCanDeleteRecords(ByVal can As Boolean)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.CAN_DELETE_RECORDS, IIf(can, "Y", "N"))
        End Sub
        Friend Sub SetCanDeleteRecordsDataSource(ByVal dataSource As XmlDefinition.DataSources)
            If dataSource = DataSources.UnSpecified Then Return
            SetMiscAttribute(miscTags.CAN_DELETE_RECORDS, dataSource.ToString)
        End Sub
        Friend Sub SetCanViewRecords(ByVal can As Boolean)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.CAN_VIEW_RECORDS, IIf(can, "Y", "N"))
        End Sub
        Friend Sub SetCanViewRecordsDataSource(ByVal dataSource As XmlDefinition.DataSources)
            If dataSource = DataSources.UnSpecified Then Return
            SetMiscAttribute(miscTags.CAN_VIEW_RECORDS, dataSource.ToString)
        End Sub

        Friend Sub SetIsUserTable(ByVal isUserTable As Boolean)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.IS_USER_TABLE, IIf(isUserTable, "Y", "N"))
        End Sub

        Friend Sub SetUserUserIDField(ByVal fieldName As String)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.USER_ID_FIELD, fieldName)
        End Sub
        Friend Sub SetUserEmailField(ByVal fieldName As String)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.USER_EMAIL_FIELD, fieldName)
        End Sub
        Friend Sub SetUserUserNameField(ByVal fieldName As String)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.USER_NAME_FIELD, fieldName)
        End Sub
        Friend Sub SetUserPasswordField(ByVal fieldName As String)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.USER_PASSWORD_FIELD, fieldName)
        End Sub

        Friend Sub SetIsRoleTable(ByVal isRoleTable As Boolean)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.IS_ROLE_TABLE, IIf(isRoleTable, "Y", "N"))
        End Sub
        Friend Sub SetRoleUserIDField(ByVal fieldName As String)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.ROLE_USER_ID_FIELD, fieldName)
        End Sub
        Friend Sub SetRoleRoleIDField(ByVal fieldName As String)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.ROLE_ROLE_ID, fieldName)
        End Sub

        Friend Sub SetTableStatus(ByVal status As String)
            Me.CreateOrUpdateMisc(Me.Root, miscTags.TABLE_STATUS, status)
        End Sub

#End Region

#Region "Data Abstraction"

        'Zero based
        Friend Function GetLastColumnNum() As String
            Dim num As Integer
            Dim colnum As Integer = 0
            For Each column As XmlNode In ColumnDefinition.ChildNodes
                num = CInt(column.Attributes(_COLUMN_NUM).Value)
                If num > colnum Then colnum = num
            Next
            Return CStr(colnum)
        End Function
        ''' <summary>
        ''' REQUIRED is stored as an attribute on the column element, so it reads GetValue's
        ''' attribute branch. The row overload finds the column by ColumnNum, the String overload by
        ''' InternalName.
        ''' </summary>
        Friend Function IsRequired(ByVal row As Integer) As Boolean
            Return GetValue(row, columnTags.REQUIRED) = "Y"
        End Function

        Friend Function IsRequired(ByVal internalName As String) As Boolean
            Return GetValue(internalName, columnTags.REQUIRED) = "Y"
        End Function
        ''' <summary>
        ''' NOT_NULL and READ_ONLY are stored as child elements, and GetValue reads their inner
        ''' text; a missing element gives "" and so False.
        ''' </summary>
        Friend Function IsNotNull(ByVal row As Integer) As Boolean
            Return GetValue(row, columnTags.NOT_NULL) = "Y"
        End Function

        Friend Function IsNotNull(ByVal internalName As String) As Boolean
            Return GetValue(internalName, columnTags.NOT_NULL) = "Y"
        End Function
        Friend Function IsReadOnly(ByVal row As Integer) As Boolean
            Return GetValue(row, columnTags.READ_ONLY) = "Y"
        End Function
        Friend Function IsReadOnly(ByVal internalName As String) As Boolean
            Return GetValue(internalName, columnTags.READ_ONLY) = "Y"
        End Function
        Friend Function GetHasWorkflow() As Boolean
            Return False
        End Function
        'One based
        Friend Function GetValue(ByVal row As Integer, ByVal col As columnTags) As String
            Dim retval As Object = ""
            Dim tagname As String
            Dim el As XmlElement

            el = CType(ColumnDefinition.SelectSingleNode(GetTag(parentTags.COLUMN) + "[@ColumnNum='" + CStr(row) + "']"), XmlElement)

            Dim datafld As String = GetTag(col)
            Select Case datafld
                Case GetTag(columnTags.[INTERNAL_NAME])
                    If Not IsNothing(el) Then
                        retval = el.GetAttribute(CType(GetTag(col), String))
                    End If
                Case GetTag(columnTags.REQUIRED)
                    If Not IsNothing(el) Then
                        retval = el.GetAttribute(CType(GetTag(col), String))
                    End If
                Case _COLUMN_NUM
                    retval = row
                Case Else
                    If Not IsNothing(el) Then
                        tagname = GetTag(col)
                        Dim node As XmlNode = el.SelectSingleNode(tagname)
                        If Not IsNothing(node) Then
                            retval = node.InnerText
                        End If
                    End If
            End Select
            Return CStr(retval)
        End Function

        'InternalName based
        Friend Function GetValue(ByVal internalName As String, ByVal col As columnTags) As String

            Dim retval As String = ""
            Dim node As XmlNode
            Dim el As XmlElement
            Dim nodes As XmlNodeList
            Dim fkName As String
            Dim fkLinked As String 'Only have 3 fkNames, A, B, or C, used to provide linking with other columns for MDDL
            Dim fkSchemaName As String
            Dim fkTableName As String
            Dim fkcolumn As String
            Dim fkColumnDisplay As String
            Dim fkType As String
            ' Finds the column by matching its internal-name attribute against the text of
            ' internalName. The hard-coded "@InternalName" in the other lookups and
            ' GetTag(INTERNAL_NAME) must name the same attribute for all lookups to agree.
            el = CType(ColumnDefinition.SelectSingleNode(GetTag(parentTags.COLUMN) & "[@" & GetTag(columnTags.INTERNAL_NAME) & "='" & internalName & "']"), XmlElement)

            Dim datafld As String = GetTag(col)
            Select Case datafld
                Case GetTag(columnTags.[INTERNAL_NAME])
                    ' Returns the argument itself, without checking that such a column exists.
                    retval = internalName

                Case GetTag(columnTags.REQUIRED)
                    If Not IsNothing(el) Then
                        retval = el.GetAttribute(CType(GetTag(col), String))
                    End If

                Case _COLUMN_NUM
                    If Not IsNothing(el) Then
                        retval = el.GetAttribute(CType(GetTag(col), String))
                    End If
                Case GetTag(columnTags.FKOWNER), GetTag(columnTags.FKCOLUMN), GetTag(columnTags.FKTABLE), GetTag(columnTags.FKNAME), GetTag(columnTags.FKCOLUMN_DISPLAY), GetTag(columnTags.FK_TYPE), GetTag(columnTags.FKLINKED)
                    ' FK properties live inside foreignKey groups of the column, not on the column
                    ' itself. internalName must parse as an integer, and Nothing from GetColumnFks
                    ' (no such column) or an empty list both give "".
                    nodes = GetColumnFks(Integer.Parse(internalName))

                    If nodes Is Nothing Then Return ""

                    If nodes.Count > 1 Then
                        el = CType(nodes.Item(0), XmlElement)
                        ' Every group with a non-empty display column replaces the choice, so the
                        ' last such group wins, and the first group is kept when none has one. For
                        ' example, groups A (no display), B (display "Name") and C (display
                        ' "Code") give C.
                        For Each ele As XmlElement In nodes
                            'if there is more than 1 fk, get the one with a fkDisplay value, this used be easier before we added Additional FK's
                            If (Not ele("columnFKColumnDisplay") Is Nothing AndAlso ele("columnFKColumnDisplay").InnerText.Length > 0) Then
                                el = ele
                            End If
                        Next
                    ElseIf nodes.Count = 1 Then
                        el = CType(nodes.Item(0), XmlElement)
                    Else
                        Return ""
                    End If

                    ' Each FK property defaults to "" when the chosen group lacks that child
                    ' element, so callers cannot tell a missing element from an empty one.
                    fkName = ""
                    If Not (el.Item("columnFKName") Is Nothing) Then
                        fkName = el.Item("columnFKName").InnerText
                    End If

                    fkLinked = ""
                    If Not (el.Item("columnFKLinked") Is Nothing) Then
                        fkLinked = el.Item("columnFKLinked").InnerText
                    End If

                    fkSchemaName = ""
                    If Not (el.Item("columnFKOwner") Is Nothing) Then
                        fkSchemaName = el.Item("columnFKOwner").InnerText
                    End If


                    fkTableName = ""
                    If Not el.Item("columnFKTable") Is Nothing Then
                        fkTableName = (el.Item("columnFKTable").InnerText)
                    End If

                    fkcolumn = ""
                    If Not (el.Item("columnFKColumn") Is Nothing) Then
                        fkcolumn = el.Item("columnFKColumn").InnerText
                    End If

                    fkColumnDisplay = ""
                    If Not (el.Item("columnFKColumnDisplay") Is Nothing) Then
                        fkColumnDisplay = el.Item("columnFKColumnDisplay").InnerText
                    End If

                    fkType = ""
                    If Not (el.Item("foreignKeyType") Is Nothing) Then
                        fkType = el.Item("foreignKeyType").InnerText
                    End If

                    datafld = GetTag(col)


                    Select Case datafld
                        Case GetTag(columnTags.FKOWNER) : Return fkSchemaName
                        Case GetTag(columnTags.FKTABLE) : Return fkTableName
                        Case GetTag(columnTags.FKCOLUMN) : Return fkcolumn
                        Case GetTag(columnTags.FKNAME) : Return fkName
                        Case GetTag(columnTags.FKCOLUMN_DISPLAY) : Return fkColumnDisplay
                        Case GetTag(columnTags.FK_TYPE) : Return fkType
                        Case GetTag(columnTags.FKLINKED) : Return fkLinked
                    End Select

                    Return ""

                Case Else
                    If Not IsNothing(el) Then
                        node = el.SelectSingleNode((CType(GetTag(col), String)))
                        If Not IsNothing(node) Then
                            retval = node.InnerText
                        End If
                    End If
            End Select

            Return retval
        End Function

        ''' <summary>
        ''' Combines the FK owner and table of the column. Owner "dbo" with table "Orders" gives
        ''' "dbo.Orders", no owner gives "Orders", and no FK table gives "" whatever the owner
        ''' holds.
        ''' </summary>
        Friend Function GetFKTableSchemaAndTableName(ByVal internalName As String) As String
            If GetValue(internalName, columnTags.FKTABLE) = "" Then Return ""

            If GetValue(internalName, columnTags.FKOWNER) = "" Then
                Return GetValue(internalName, columnTags.FKTABLE)
            Else
                Return GetValue(internalName, columnTags.FKOWNER) & "." & GetValue(internalName, columnTags.FKTABLE)
            End If
        End Function

        ''' <summary>
        ''' Applies a posted form to the definition. tableName and version are written first; then
        ''' every value of every key is split by ExtractName into a column tag and column count and
        ''' written with CreateOrUpdateColumn. Keys not ending in a column number get count -1,
        ''' which CreateOrUpdateColumn ignores, so non-column fields such as tableName are not
        ''' written as columns.
        ''' </summary>
        Friend Overloads Sub UpdateXml(ByVal Form As Collections.Specialized.NameValueCollection, ByVal applicationId As String)
            Dim key As String
            Dim name As String
            Dim value As String
            Dim values As String()
            Dim prevValue As String
            Dim uiNameKey As String
            Dim defaultUiName As String
            Dim count As Integer

            Me.CreateOrUpdateMisc(Me.Root, miscTags.TABLE_NAME, Form.Item("tableName"))
            Me.CreateOrUpdateMisc(Me.Root, miscTags.VERSION, Form.Item("version"))

            For Each key In Form.Keys
                ExtractName(key, name, count)
                values = Form.GetValues(key)
                For Each value In values
                    Select Case name
                        ' A posted UI name that equals the name CommonUtils derives from the
                        ' column's stored display name is saved as the sentinel. The display name
                        ' is read from the document at this moment, so if the form listed
                        ' "columnName3" before "columnUIName3", the comparison uses the newly
                        ' posted name.
                        Case GetTag(columnTags.[DEFAULT_UI_NAME])
                            uiNameKey = (GetTag(columnTags.[DISPLAY_NAME]) & CStr(count))
                            prevValue = GetValue(count, columnTags.[DISPLAY_NAME])
                            defaultUiName = CommonUtils.ConvertDBNameToUIName(prevValue, True)
                            If value = defaultUiName Then
                                value = UseDefaultDisplayName
                            End If

                    End Select
                    CreateOrUpdateColumn(name, count, value)
                Next

            Next

        End Sub

        ''' <summary>
        ''' rootNode is the column element whose REQUIRED attribute is set; Switch picks "Y" for
        ''' True and "N" for False, the text IsRequired tests for.
        ''' </summary>
        Friend Sub SetColumnRequired(ByRef rootNode As XmlElement, ByVal value As Boolean)
            Dim attr As String = Microsoft.VisualBasic.Interaction.Switch(value, "Y", Not value, "N")
            rootNode.SetAttribute(GetTag(columnTags.[REQUIRED]), attr)
        End Sub

        ''' <summary>
        ''' Removes the first child of rootNode named after the tag, and does nothing when it is
        ''' absent.
        ''' </summary>
        Friend Function RemoveMisc(ByRef rootNode As XmlElement, ByVal tag As miscTags) As XmlElement
            If Not (rootNode.Item(GetTag(tag)) Is Nothing) Then
                rootNode.RemoveChild(rootNode.Item(GetTag(tag)))
            End If
        End Function

        ''' <summary>
        ''' Turns the enum into its element name and the value into text, passing Nothing on as
        ''' Nothing so the base overload receives no value rather than converted text.
        ''' </summary>
        Friend Overloads Function CreateOrUpdateMisc(ByRef rootNode As XmlElement, ByVal tag As miscTags, ByVal value As Object) As XmlElement
            If IsNothing(value) Then : Return (CreateOrUpdateMisc(rootNode, GetTag(tag), Nothing))
            Else : Return CreateOrUpdateMisc(rootNode, GetTag(tag), CStr(value))
            End If
        End Function

        Friend Overloads Sub UpdateMiscAttribute(ByRef rootNode As XmlElement, ByVal tag As miscTags, ByVal attribute As String, ByVal value As Object)
            Me.UpdateMiscAttribute(rootNode, GetTag(tag), attribute, CStr(value))
        End Sub

        ''' <summary>
        ''' Same conversion for column data: enum tags become names, and a Nothing value is passed
        ''' through unchanged.
        ''' </summary>
        Friend Overloads Function CreateOrUpdateData(ByVal rootNode As XmlElement, ByVal parentTag As parentTags, ByVal tag As columnTags, ByVal internalName As String, ByVal value As Object) As XmlElement
            If (IsNothing(value)) Then
                Return CreateOrUpdateData(rootNode, GetTag(parentTag), GetTag(tag), internalName, Nothing)
            Else
                Return CreateOrUpdateData(rootNode, GetTag(parentTag), GetTag(tag), internalName, CStr(value))
            End If
        End Function

        Friend Function CreateOrUpdateColumn(ByVal key As columnTags, ByVal count As Integer, ByVal value As Object) As XmlElement
            Return Me.CreateOrUpdateColumn(GetTag(key), count, value)
        End Function

        Friend Function CreateColumnByName(ByVal key As columnTags, ByVal count As Integer, ByVal name As String, ByVal value As Object) As XmlElement
            Return Me.CreateColumnByName(GetTag(key), count, name, value)
        End Function

        Friend Function UpdateColumnByName(ByVal key As columnTags, ByVal count As Integer, ByVal name As String, ByVal value As Object) As XmlElement
            Return Me.UpdateColumnByName(GetTag(key), count, name, value)
        End Function

        ''' <summary>
        ''' Writes one property of the column whose count is given, creating the column element if
        ''' needed, then stamps ColumnNum and InternalName with that count, so both attributes
        ''' always agree on this path. A negative count writes nothing and returns Nothing.
        ''' </summary>
        Friend Function CreateOrUpdateColumn(ByVal key As String, ByVal count As Integer, ByVal value As Object) As XmlElement
            Dim retval As XmlElement = Nothing
            If count >= 0 Then
                Dim internalName As String
                internalName = ("" & CStr(count))

                retval = (CreateOrUpdateData(Me.ColumnDefinition, _DEFAULT_COLUMN_TAG_NAME, key, internalName, value))
                retval.SetAttribute(_COLUMN_NUM, CStr(count))
                ' With startingColumn at 2, counts 0 and 1 are marked required on every write,
                ' whatever value was posted.
                If count < startingColumn Then
                    retval.SetAttribute(GetTag(columnTags.[REQUIRED]), "Y")
                End If
                retval.SetAttribute(GetTag(columnTags.[INTERNAL_NAME]), internalName)
            End If
            Return retval
        End Function


        '******************* Handle FKs in new way   ****************************
        Friend Function CreateOrUpdateColumnFK(ByVal key As columnTags, ByVal count As Integer, ByVal fkName As String, ByVal value As Object) As XmlElement
            Dim parent As XmlElement, child As XmlElement, gc As XmlElement
            Dim selectionString As String
            ' The column is found by InternalName, and its FK group by a child FKNAME element
            ' whose text equals fkName. If the column is missing, nothing is written and Nothing
            ' is returned.
            parent = CType(ColumnDefinition.SelectSingleNode("./*[@InternalName='" & CStr(count) & "']"), XmlElement)
            If Not parent Is Nothing Then
                selectionString = "./" + GetTag(columnTags.FK) + "[" + GetTag(columnTags.FKNAME) + "=""" + fkName + """]"
                child = CType(parent.SelectSingleNode(selectionString), XmlElement)
                If Not child Is Nothing Then
                    'ok, fkTable exisit, let check the tag (fkTable/fkColumn)
                    If child.Item(GetTag(key)) Is Nothing Then
                        'create node if it's not there
                        gc = Document.CreateElement(GetTag(key))
                        child.AppendChild(gc)
                    End If

                    child.Item(GetTag(key)).InnerText = CStr(value)
                Else
                    'fk not exist, create under parent column
                    child = Document.CreateElement(GetTag(columnTags.FK))
                    parent.AppendChild(child)
                    gc = Document.CreateElement(GetTag(key))
                    child.AppendChild(gc)
                    child.Item(GetTag(key)).InnerText = CStr(value)
                End If
            End If
            Return child
        End Function

        Friend Function CreateOrUpdateColumnFKByColumnName(ByVal key As columnTags, ByVal name As String, ByVal fkName As String, ByVal value As Object) As XmlElement
            Dim colElement As XmlElement
            Dim parent As XmlElement, child As XmlElement, gc As XmlElement
            Dim selectionString As String

            ' Same as CreateOrUpdateColumnFK, but the column is located through FindColumnByValue
            ' on its display-name element instead of its internal name; the same first-call rule
            ' for FKNAME applies.
            colElement = FindColumnByValue(ColumnDefinition, GetTag(columnTags.[DISPLAY_NAME]), name)
            If Not colElement Is Nothing Then
                parent = colElement
                selectionString = "./" + GetTag(columnTags.FK) + "[" + GetTag(columnTags.FKNAME) + "=""" + fkName + """]"
                child = CType(parent.SelectSingleNode(selectionString), XmlElement)
                If Not child Is Nothing Then

                    'ok, fkTable exisit, let check the tag (fkTable/fkColumn)
                    If child.Item(GetTag(key)) Is Nothing Then
                        'create node if it's not there
                        gc = Document.CreateElement(GetTag(key))
                        child.AppendChild(gc)
                    End If

                    child.Item(GetTag(key)).InnerText = CStr(value)
                Else
                    'fk not exist, create under parent column
                    child = Document.CreateElement(GetTag(columnTags.FK))
                    parent.AppendChild(child)
                    gc = Document.CreateElement(GetTag(key))
                    child.AppendChild(gc)
                    child.Item(GetTag(key)).InnerText = CStr(value)
                End If
            End If
            Return child
        End Function

        ''' <summary>
        ''' Removes the FK group whose FKNAME text equals name from the column with that internal
        ''' name. The column must exist, because SelectSingleNode is called on it directly; a
        ''' missing group is ignored.
        ''' </summary>
        Friend Function RemoveColumnFK(ByVal count As Integer, ByVal name As String)
            Dim colElement As XmlElement
            Dim fkElement As XmlElement
            Dim selectionString As String
            Dim retval

            colElement = CType(ColumnDefinition.SelectSingleNode("./*[@InternalName='" & CStr(count) & "']"), XmlElement)
            selectionString = "./" + GetTag(columnTags.FK) + "[" + GetTag(columnTags.FKNAME) + "=""" + name + """]"
            fkElement = CType(colElement.SelectSingleNode(selectionString), XmlElement)
            If Not fkElement Is Nothing Then
                colElement.RemoveChild(fkElement)
            End If
            Return retval

        End Function

        ''' <summary>
        ''' Returns the column's foreignKey groups, possibly an empty list, or Nothing when no
        ''' column has that internal name; GetValue handles both cases.
        ''' </summary>
        Friend Function GetColumnFks(ByVal count As Integer) As XmlNodeList
            'get all fks for a column
            Dim colElement As XmlElement
            Dim selectionString As String
            Dim retval As XmlNodeList

            colElement = CType(ColumnDefinition.SelectSingleNode("./*[@InternalName='" & CStr(count) & "']"), XmlElement)
            If Not colElement Is Nothing Then
                selectionString = "./" + GetTag(columnTags.FK)
                retval = colElement.SelectNodes(selectionString)
            End If

            Return retval

        End Function

        Friend Function GetColumnFks() As Generic.Dictionary(Of String, XmlNodeList)
            'get all fks for all column in a table
            Dim selectionString As String
            Dim colElements As XmlNodeList
            Dim fkElements As XmlNodeList
            Dim retval As New Generic.Dictionary(Of String, XmlNodeList)

            ' Selects only columns whose InternalName attribute is present and non-empty.
            selectionString = "./*[@InternalName!='']"
            colElements = ColumnDefinition.SelectNodes(selectionString)
            For Each colElement As XmlElement In colElements
                selectionString = "./" + GetTag(columnTags.FK)
                fkElements = colElement.SelectNodes(selectionString)
                If fkElements.Count > 0 Then
                    ' Keyed by internal name, so two columns with the same internal name make Add
                    ' throw ArgumentException; columns without FKs are left out of the dictionary.
                    retval.Add(colElement.Attributes(_DATA_INTERNAL_NAME).Value, fkElements)
                End If

            Next

            Return retval
        End Function

        ''' <summary>
        ''' Removes the first child element for key from the column with that internal name. Returns
        ''' True only when something was removed, and False when either the column or the element is
        ''' missing.
        ''' </summary>
        Friend Function RemoveColumnNode(ByVal count As Integer, ByVal key As columnTags) As Boolean
            Dim parentElement, childElement As XmlElement

            parentElement = CType(ColumnDefinition.SelectSingleNode("./*[@InternalName='" & CStr(count) & "']"), XmlElement)
            If IsNothing(parentElement) Then Return False

            childElement = CType(parentElement.SelectSingleNode("./" + GetTag(key)), XmlElement)
            If Not childElement Is Nothing Then
                parentElement.RemoveChild(childElement)
                Return True
            End If

            Return False
        End Function


        ''' <summary>
        ''' count -1 means look the column up by its display name and take its internal name as the
        ''' count. If no column has that name, internalName and count stay -1, the element is still
        ''' written with them, and since -1 is below the default startingColumn of 0 it is also
        ''' marked required.
        ''' </summary>
        Friend Function CreateColumnByName(ByVal key As String, ByVal count As Integer, ByVal name As String, ByVal value As Object) As XmlElement
            Dim retval As XmlElement
            Dim colElement As XmlElement
            Dim internalName As String = "-1"

            If count = -1 Then
                colElement = FindColumnByValue(ColumnDefinition, GetTag(columnTags.[DISPLAY_NAME]), name)
                If Not colElement Is Nothing Then
                    internalName = colElement.GetAttribute(_DATA_INTERNAL_NAME)
                    count = CInt(internalName)
                End If
            Else
                internalName = ("" & CStr(count))
            End If
            retval = CreateOrUpdateData(ColumnDefinition, _DEFAULT_COLUMN_TAG_NAME, key, internalName, value)
            retval.SetAttribute(_COLUMN_NUM, CStr(count))
            If count < startingColumn Then
                retval.SetAttribute(GetTag(columnTags.[REQUIRED]), "Y")
            End If
            retval.SetAttribute(GetTag(columnTags.[INTERNAL_NAME]), internalName)
            Return retval
        End Function

        ''' <summary>
        ''' Like CreateColumnByName, except that a name lookup that finds no column returns Nothing
        ''' without writing anything.
        ''' </summary>
        Friend Function UpdateColumnByName(ByVal key As String, ByVal count As Integer, ByVal name As String, ByVal value As Object) As XmlElement
            Dim retval As XmlElement
            Dim colElement As XmlElement
            Dim internalName As String = "-1"

            If count = -1 Then
                colElement = FindColumnByValue(ColumnDefinition, GetTag(columnTags.[DISPLAY_NAME]), name)
                If colElement Is Nothing Then Return Nothing
                internalName = colElement.GetAttribute(_DATA_INTERNAL_NAME)
                count = CInt(internalName)
            Else
                internalName = ("" & CStr(count))
            End If
            retval = CreateOrUpdateData(ColumnDefinition, _DEFAULT_COLUMN_TAG_NAME, key, internalName, value)
            retval.SetAttribute(_COLUMN_NUM, CStr(count))
            If count < startingColumn Then
                retval.SetAttribute(GetTag(columnTags.[REQUIRED]), "Y")
            End If
            retval.SetAttribute(GetTag(columnTags.[INTERNAL_NAME]), internalName)
            Return retval
        End Function

        ''' <summary>
        ''' Finds the column by ColumnNum. Columns below startingColumn are kept, and an unknown
        ''' count does nothing.
        ''' </summary>
        Friend Sub RemoveColumn(ByVal count As Integer)
            Dim node As XmlNode
            node = ColumnDefinition.SelectSingleNode("./" + GetTag(parentTags.COLUMN) + "[@ColumnNum='" + CStr(count) + "']")
            If Not IsNothing(node) And count >= startingColumn Then
                ColumnDefinition.RemoveChild(node)
            End If
        End Sub

        ''' <summary>
        ''' Nothing, empty or blank text removes the query element and clears the reference. Other
        ''' text is parsed first, so malformed XML throws XmlException before the existing query is
        ''' touched.
        ''' </summary>
        Friend Sub SetQueryDefinition(ByVal queryDefinitionStr As String)
            If queryDefinitionStr Is Nothing OrElse queryDefinitionStr.Trim = "" Then
                If Not QueryDefinition Is Nothing Then Root.RemoveChild(QueryDefinition)
                QueryDefinition = Nothing
                Return
            End If

            Dim tempDoc As New XmlDocument
            tempDoc.LoadXml(queryDefinitionStr)
            If Not QueryDefinition Is Nothing Then Root.RemoveChild(QueryDefinition)
            ' A node from another XmlDocument cannot be appended directly, so the parsed root is
            ' deep-imported into this document before it replaces the old query element.
            QueryDefinition = CType(Document.ImportNode(tempDoc.DocumentElement, True), XmlElement)
            Root.AppendChild(QueryDefinition)
        End Sub
        ''' <summary>
        ''' Returns "" when no query is set, otherwise the element's full markup, which
        ''' SetQueryDefinition accepts back.
        ''' </summary>
        Friend Function GetQueryDefinition() As String
            If QueryDefinition Is Nothing Then Return ""
            Return QueryDefinition.OuterXml
        End Function

#End Region

#Region "Misc"

        ''' <summary>
        ''' Splits a form key into a column tag and a trailing column number of up to four digits,
        ''' trying the last four characters, then three, two and one until IsNumeric accepts them.
        ''' "columnName12" gives "columnName" and 12. "columnPK" and keys not starting with "column"
        ''' give "" and -1. Only four characters are tried, so "columnName12345" gives "columnName1"
        ''' and 2345.
        ''' </summary>
        Friend Shared Sub ExtractName(ByVal key As String, ByRef name As String, ByRef count As Integer)
            name = ""
            count = -1
            If key.StartsWith("column") Then
                Dim prefixLen As Integer = 4
                While Not IsNumeric(Microsoft.VisualBasic.Right(key, prefixLen)) And prefixLen > 0
                    prefixLen -= 1
                End While
                If prefixLen > 0 Then
                    name = Microsoft.VisualBasic.Left(key, key.Length - prefixLen)
                    count = CInt(Microsoft.VisualBasic.Right(key, prefixLen))
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
