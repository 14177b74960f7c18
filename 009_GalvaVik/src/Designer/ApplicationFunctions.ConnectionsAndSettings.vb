' Helpers for the designer cover several areas: database connections and linked tables, and the
' currency and date display patterns of columns. They also handle increment/decrement button
' settings, theme styles for third-party controls, security settings read from web.config,
' framework version checks, and mapping between layout, XML and code-behind file paths. Most
' methods are stateless Shared functions that read from AppInfoSettings.Current, the schema
' manager, web.config or the file system. The currency and date helpers share one pattern: switch
' the thread culture to the session's designer culture, format a sample value, restore the culture
' in Finally, then find known digits in the result. LinkTableUsingConnection chains
' DoesConnectionExist, a schema refresh and the TabUtils linking calls. Theme support takes two
' calls: RememberThirdPartyControls runs against the old theme, and AddNewThirdPartyStyles then
' writes the same templates' styles for the new theme.
Imports System.IO
Imports System.Web
Imports System.Xml
Imports System.ComponentModel
Imports System.Xml.XPath
Imports System.Resources
Imports System.Web.UI
Imports System.Globalization
Imports GalvaVik.Designer.CodeEditor

Imports BaseClasses
Imports BaseClasses.Configuration
Imports BaseClasses.Data
Imports BaseClasses.Utils
Imports BaseClasses.FileSystem
Imports GalvaVik.Designer.Cdf


Namespace Designer

    Partial Friend Class ApplicationFunctions

#Region "Migration from 3.3x to 4.0 related functions"
        ''' <summary>
        ''' This function works in almost in the same way as the UpdateControlIDFromMasterPage, but it accepts the
        ''' filename as a second argument. This is used during some migration scenario wherein we dont have the XML
        ''' file available so we have the layout file and the filename.
        ''' If the XML is existing use UpdateControlIDFromMasterPage.
        ''' </summary>
        ''' Note: This is a mirror file AppFunctions changes made here should be made there.
        Friend Shared Sub UpdateControlIDForMasterPage(ByVal appPath As String, Optional ByVal filename As String = "")
            ' The filename defaults to an empty string, and the application type comes from
            ' AppInfoSettings.Current. The three-argument overload does the actual work.
            UpdateControlIDForMasterPage(appPath, filename, AppInfoSettings.Current.GetAppType())
        End Sub

        ''' <summary>
        ''' Looks only at "Menu Panels\Menu.html" under appPath. A missing file gives False, so a
        ''' menu whose orientation is stored anywhere else counts as horizontal.
        ''' </summary>
        Private Shared Function IsAppMenuVertical(ByVal appPath As String) As Boolean
            '' Check the orientation of the App's page
            '' if the orientation is vertical then we can know that menu.html is 
            '' already using MenuTop ID.
            Dim menuHTMLFilePath As String = appPath & "\Menu Panels\Menu.html"
            If (System.IO.File.Exists(menuHTMLFilePath)) Then
                Dim menuHTMLFileContent As String = CommonUtils.ReadTextFile(menuHTMLFilePath)
                ' Both the file text and the search text are lowercased, so the case of the
                ' attribute does not matter. The spacing must match exactly:
                ' ORIENTATION="Vertical" with no spaces around the equals sign.
                If (StringUtils.InvariantLCase(menuHTMLFileContent).IndexOf(StringUtils.InvariantLCase("ORIENTATION=""Vertical"""), StringComparison.InvariantCulture) > -1) Then
                    Return True
                End If
            End If

            Return False
        End Function

        Friend Shared Function DoesConnectionExist(ByVal connectionName As String) As Boolean
            ' LinkTableUsingConnection relies on this name-based check to decide whether it must
            ' register the connection before linking.
            Return SchemaLookup.QuickVerifyConnection(connectionName)
        End Function

        Friend Shared Function DoesConnectionExist(ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
            Return SchemaLookup.QuickVerifyConnection(connection)
        End Function

        ''' <summary>
        ''' Rejects a table when a linked table with the same name, compared case-insensitively,
        ''' comes from a different server or database. A same-named table on the same server and
        ''' database passes this loop. Example: Sales.Orders is linked and Archive.Orders is
        ''' requested, which gives "Archive.Orders cannot be included because Sales.Orders is
        ''' already included in the application."
        ''' </summary>
        Friend Shared Function CanTableBeIncludedInApplication(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByRef errMsg As String) As Boolean
            ' check for name conflict.
            Dim tableDefinitions As List(Of SchemaManagement.XmlTableDefinition) = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
            For Each tableDef As SchemaManagement.XmlTableDefinition In tableDefinitions
                If StringUtils.InvariantUCase(tableDef.TableName) = StringUtils.InvariantUCase(tableName) Then
                    ' Server and database are compared independently, so a difference in either
                    ' one is a conflict. Connection names play no part in this comparison.
                    If StringUtils.InvariantUCase(tableDef.Connection.DatabaseServer) <> StringUtils.InvariantUCase(connection.DatabaseServer) OrElse _
                        StringUtils.InvariantUCase(tableDef.Connection.DatabaseName) <> StringUtils.InvariantUCase(connection.DatabaseName) Then
                        errMsg = connection.DatabaseName & "." & tableName & " cannot be included because " & tableDef.Connection.DatabaseName & "." & tableDef.TableName & " is already included in the application."
                        ' Returns at the first conflict. IsValidTableName is then never consulted,
                        ' so errMsg holds only the conflict message.
                        Return False
                    End If
                End If

            Next

            ' The name check runs once, after the conflict check, whether or not any tables are
            ' linked yet.
            If SchemaManagement.TableSchemaManager.IsValidTableName(tableName, errMsg) = False Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Finds the currency symbol by formatting a sample amount with the column's effective
        ''' format and cutting away the digits. Columns that are Nothing or not of Currency type
        ''' give an empty string.
        ''' </summary>
        Friend Shared Function GetCurrencySymbol(ByVal compositor As ComponentAttributeGroup, ByVal col As BaseColumn) As String
            Dim result As String
            Dim sAns As String
            If Not IsNothing(col) AndAlso col.ColumnType = BaseColumn.ColumnTypes.Currency Then
                ' The sample's digits act as markers. "1" leads the amount, "4" is the last
                ' integer digit before the decimal separator, and "6" is the last decimal digit.
                Dim testAmt As Double = 1234.56
                Dim sCurFormat As String

                sCurFormat = ""

                ' A DataFormat property on the compositor overrides the column's own display
                ' format.
                If compositor.IsPropertyExists("DataFormat") Then
                    sCurFormat = compositor.GetPropertyString("DataFormat", True, "")
                Else
                    sCurFormat = col.ToDisplayStringFormat
                End If

                Dim currentCulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
                ' The culture name is read from the "DesignerCulture" session entry, so an
                ' HttpContext with a session is required. The swap makes the sample render as the
                ' designer's culture would show it, not the server's.
                System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(CStr(HttpContext.Current.Session("DesignerCulture")))

                Dim sDisplayString As String = ""
                Try
                    ' A formatting exception is swallowed and sDisplayString stays empty. The code
                    ' below then yields an empty symbol.
                    sDisplayString = col.ToDisplayString(New ColumnValue(testAmt), sCurFormat)
                Catch ex As Exception
                Finally
                    ' Restoring in Finally keeps the thread's culture unchanged for later code,
                    ' even when formatting throws.
                    System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
                End Try
                sAns = ""
                If sDisplayString = "" Then
                    sAns = ""
                ElseIf StringUtils.InvariantUCase(sDisplayString.Substring(0, 1)).Equals(StringUtils.InvariantUCase(testAmt.ToString().Substring(0, 1))) Then
                    ' A trailing symbol is everything after the last "6". Example: "1.234,56 €"
                    ' gives " €", keeping the leading space.
                    sAns = sDisplayString.Substring(StringUtils.InvariantUCase(sDisplayString).LastIndexOf(StringUtils.InvariantUCase("6"), StringComparison.InvariantCulture) + 1)
                Else
                    ' A leading symbol is everything before the first "1". Example: "$1,234.56"
                    ' gives "$".
                    sAns = sDisplayString.Substring(0, StringUtils.InvariantUCase(sDisplayString).IndexOf(StringUtils.InvariantUCase("1"), StringComparison.InvariantCulture))
                End If

                result = sAns
            Else
                result = ""
            End If

            Return result
        End Function

        ''' <summary>
        ''' Uses the same culture swap and format lookup as GetCurrencySymbol. Returns True when the
        ''' formatted sample begins with "1": "1.234,56 €" gives True and "$1,234.56" gives False. A
        ''' Nothing or non-currency column also gives True.
        ''' </summary>
        Friend Shared Function IsCurrencySymbolAtEnd(ByVal compositor As ComponentAttributeGroup, ByVal col As BaseColumn) As Boolean
            If Not IsNothing(col) AndAlso col.ColumnType = BaseColumn.ColumnTypes.Currency Then
                Dim testAmt As Double = 1234.56
                Dim sCurFormat As String

                sCurFormat = ""

                If compositor.IsPropertyExists("DataFormat") Then
                    sCurFormat = compositor.GetPropertyString("DataFormat", True, "")
                Else
                    sCurFormat = col.ToDisplayStringFormat
                End If

                Dim sDisplayString As String = ""
                Dim currentCulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
                System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(CStr(HttpContext.Current.Session("DesignerCulture")))
                Try
                    sDisplayString = col.ToDisplayString(New ColumnValue(testAmt), sCurFormat)
                Catch ex As Exception
                Finally
                    System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
                End Try
                Dim sAns As String
                sAns = ""
                ' The first character of the display is compared with the first character of the
                ' sample's plain ToString(), which is "1".
                If StringUtils.InvariantUCase(sDisplayString.Substring(0, 1)).Equals(StringUtils.InvariantUCase(testAmt.ToString().Substring(0, 1))) Then
                    Return True
                Else
                    Return False
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' The decimal separator is the text between the first "4" and the first "5" of the
        ''' formatted sample. Nothing or non-currency columns give an empty string.
        ''' </summary>
        Friend Shared Function GetCurrencyDecimalSeparator(ByVal compositor As ComponentAttributeGroup, ByVal col As BaseColumn) As String
            Dim result As String
            If Not IsNothing(col) AndAlso col.ColumnType = BaseColumn.ColumnTypes.Currency Then
                Dim testAmt As Double = 1234.56
                Dim sCurFormat As String
                sCurFormat = ""
                If compositor.IsPropertyExists("DataFormat") Then
                    sCurFormat = compositor.GetPropertyString("DataFormat", True, "")
                Else
                    sCurFormat = col.ToDisplayStringFormat
                End If
                Dim currentCulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
                System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(CStr(HttpContext.Current.Session("DesignerCulture")))
                Dim sDisplayString As String = ""
                Try
                    sDisplayString = col.ToDisplayString(New ColumnValue(testAmt), sCurFormat)
                Catch ex As Exception
                Finally
                    System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
                End Try
                Dim sAns As String = ""

                ' Example "$1,234.56": "4" sits at index 5, so startLoc is 6. "5" sits at index 7,
                ' so length is 1 and the result is ".".
                Dim startLoc As Integer = (StringUtils.InvariantUCase(sDisplayString).IndexOf(StringUtils.InvariantUCase("4"), StringComparison.InvariantCulture)) + 1
                Dim length As Integer = (StringUtils.InvariantUCase(sDisplayString).IndexOf(StringUtils.InvariantUCase("5"), StringComparison.InvariantCulture)) - startLoc

                ' A non-positive length yields an empty string. For an empty display, startLoc is
                ' 0 and IndexOf returns -1, so length is -1.
                If length > 0 Then
                    sAns = sDisplayString.Substring(startLoc, length)
                End If

                result = sAns

            Else
                result = ""
            End If

            Return result
        End Function

        ''' <summary>
        ''' Used to display the itemtemplate labels on the Main and Detail panels when co-located in Runtime.
        ''' </summary>
        ''' <remarks>Copied from TypeSpecificComboSearchTBCreator class</remarks>
        Friend Shared Function GetDatePattern(ByVal col As BaseColumn, ByVal dateFormat As String) As String
            ' Builds a date pattern such as "dd/mm/yyyy" by formatting a sample date through the
            ' column and swapping its numbers for letters. Anything other than a non-null Date
            ' column gives an empty string.
            If Not IsNothing(col) Then
                If col.ColumnType = BaseColumn.ColumnTypes.Date OrElse col.ColumnType = BaseColumn.ColumnTypes.Date Then
                    Dim currentCulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
                    ' The swap also covers ToShortDateString below, so the input string itself is
                    ' in the designer culture.
                    System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(CStr(HttpContext.Current.Session("DesignerCulture")))
                    ' Year 4567, month 10 and day 23 share no digit sequence, so each Replace
                    ' below can only hit its own part.
                    Dim sampleDateTime As DateTime = New DateTime(4567, 10, 23)
                    Dim sampleDateTimeString As String = ""

                    Try
                        ' A formatting exception leaves the sample empty, and the method then
                        ' returns an empty pattern.
                        sampleDateTimeString = col.Format(sampleDateTime.ToShortDateString(), dateFormat)
                    Catch ex As Exception
                    Finally
                        System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
                    End Try

                    ' The four-digit year is replaced first, so "67" can only match a two-digit
                    ' year. Example: "23/10/4567" becomes "23/10/yyyy", then "23/mm/yyyy", then
                    ' "dd/mm/yyyy".
                    Return sampleDateTimeString.Replace("4567", "yyyy").Replace("67", "yy").Replace("10", "mm").Replace("23", "dd")
                End If
            End If

            Return ""
        End Function
        ''' <summary>
        ''' Unable to apply ISX settings to adjust page properties in Foreach tables.
        '''  Considering the Global Default , if the control level setting differs then
        '''  value passed through IswDesign.xsd gets priority which is coming under Pagename.aspx.xml
        ''' </summary>
        Friend Shared Function ShouldGenerateIncrementDecrementButtons(ByVal passThroughValueForIncDecButtons As String, _
                                                                      Optional ByVal after622 As Boolean = False) As Boolean
            ' With after622 set, an explicit "true" or "false" on the control wins. Any other
            ' value, including empty, falls back to the app-wide IncrementDecrementButton option.
            If after622 Then
                If StringUtils.InvariantEquals(passThroughValueForIncDecButtons, "true", True) Then
                    Return True
                ElseIf StringUtils.InvariantEquals(passThroughValueForIncDecButtons, "false", True) Then
                    Return False
                Else
                    Return AppInfoSettings.Current.GetOptionBoolean("IncrementDecrementButton", "GeneralAppOptions/WebPageOptions/PageControls", True)
                End If
            End If

            ' Without after622, the app-wide option acts as a master switch. When it is off, the
            ' control value is ignored and the result is False.
            If AppInfoSettings.Current.GetOptionBoolean("IncrementDecrementButton", "GeneralAppOptions/WebPageOptions/PageControls", True) Then
                ' An unset control value inherits the enabled global setting.
                If IsNothing(passThroughValueForIncDecButtons) OrElse passThroughValueForIncDecButtons = "" Then
                    Return True
                Else
                    ' Boolean.Parse accepts only true or false in any letter case, with
                    ' surrounding whitespace. Other text raises a FormatException to the caller.
                    Return Boolean.Parse(passThroughValueForIncDecButtons)
                End If
            Else
                Return False
            End If
        End Function

        Friend Shared Function ShouldGenerateIncrementDecrementButtons(ByVal compositor As ComponentAttributeGroup, _
                                                                       Optional ByVal after622 As Boolean = False) As Boolean
            If after622 Then
                ' Forwards the compositor's EnableIncrementDecrementButtons property to the string
                ' overload, so the control-first rule applies.
                Return ShouldGenerateIncrementDecrementButtons(compositor.GetPropertyString("EnableIncrementDecrementButtons", True, ""), True)
            End If
            ' The result is the global option AND (the property is absent OR the parsed property
            ' is true). Because of short-circuiting, the property is parsed only when the global
            ' option is on and the property exists.
            Return AppInfoSettings.Current.GetOptionBoolean("IncrementDecrementButton", "GeneralAppOptions/WebPageOptions/PageControls", True) AndAlso _
                (Not (compositor.IsPropertyExists("EnableIncrementDecrementButtons", False)) OrElse _
                Boolean.Parse(compositor.GetPropertyString("EnableIncrementDecrementButtons", False, Nothing)))
        End Function

#End Region

        Friend Shared Function IsTableValid(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, ByRef errorMessage As String) As Boolean
            ' TabUtils.IsTableLinkable decides the result and fills errorMessage. This overload
            ' and the name-based one differ only in how the connection is passed.
            If GalvaVik.DesignerUI.TableProperties.TabUtils.IsTableLinkable(tableName, connection, errorMessage) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' This function verifies that the 'table' is valid (i.e. can be linked; it exists)
        ''' </summary>
        Friend Shared Function IsTableValid(ByVal tableName As String, ByVal connectionName As String, ByRef errorMessage As String) As Boolean
            ' Check if table exists and is linkable.
            If GalvaVik.DesignerUI.TableProperties.TabUtils.IsTableLinkable(tableName, connectionName, errorMessage) Then
                ' The connection is identified by name here, unlike the DatabaseConnection
                ' overload above.
                Return True
            End If
            Return False
        End Function

        Friend Shared Function IsTableLinked(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection) As Boolean
            ' Linked tables are looked up by connection name. A Nothing connection, or one without
            ' a name, therefore cannot match and gives False.
            If Not IsNothing(connection) Then
                If connection.ConnectionName = "" Then
                    Return False
                End If

                If GalvaVik.DesignerUI.TableProperties.TabUtils.IsTableAlreadyLinked(tableName, connection.ConnectionName) Then
                    Return True
                End If
            End If

            Return False
        End Function

        Friend Shared Function AddNewConnection(ByVal newConnection As BaseClasses.Configuration.DatabaseConnection) As Boolean
            If Not IsNothing(newConnection) Then
                ' The connection is written to the list kept in the application directory.
                Dim dbConnList As DatabaseConnectionList = New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
                dbConnList.Add(newConnection, "")
                ' True only means the argument was not Nothing. The outcome of Add is not
                ' inspected.
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Scans the default connection list in order and returns the first entry whose server and
        ''' database both match, compared case-insensitively. Entries with a Nothing server or
        ''' database are skipped. No match gives Nothing.
        ''' </summary>
        Friend Shared Function FindDatabaseConnection(ByVal serverName As String, ByVal databaseName As String) As BaseClasses.Configuration.DatabaseConnection
            Dim conn As BaseClasses.Configuration.DatabaseConnection
            Dim dbConnList As DatabaseConnectionList = New DatabaseConnectionList
            Dim connectionAR As ArrayList = dbConnList.GetArrayList
            Dim dbConn As BaseClasses.Configuration.DatabaseConnection
            For Each dbConn In connectionAR
                If dbConn.DatabaseServer IsNot Nothing Then
                    If StringUtils.InvariantUCase(dbConn.DatabaseServer).Equals(StringUtils.InvariantUCase(serverName)) Then
                        If dbConn.DatabaseName IsNot Nothing Then
                            If StringUtils.InvariantUCase(dbConn.DatabaseName).Equals(StringUtils.InvariantUCase(databaseName)) Then
                                ' Found the connection.
                                conn = dbConn
                                Return conn
                            End If
                        End If
                    End If
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Links the table and generates its DA layer.
        ''' </summary>
        ''' <param name="tableName">Name of the table.</param>
        ''' <param name="connection">The connection to use while linking.</param>
        ''' <param name="generateDALayer">if set to <c>true</c> [generate DA layer].</param>
        ''' <param name="setInUsed">if set to <c>true</c> then sets the table to InUse after linking.</param>
        ''' <param name="errorMessages">The error messages.</param>
        Friend Shared Function LinkTableUsingConnection(ByVal tableName As String, ByVal connection As BaseClasses.Configuration.DatabaseConnection, _
            ByVal generateDALayer As Boolean, ByVal setInUsed As Boolean, _
            ByRef errorMessages As ArrayList) As ArrayList
            ' Results: Nothing when the connection is Nothing or the table is already linked.
            ' Otherwise LinkTable's messages when there are any, a one-item list when the table is
            ' not linkable, or LinkTable's empty list on success. errorMessages is also set ByRef
            ' in the last three cases.
            If IsNothing(connection) Then
                Return Nothing
            End If

            ' temporary add the connection if it doesn't exist. Then remove it again if the table cannot be linked.
            Dim sm As SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
            ' Records whether this call created the connection, so that only such a connection is
            ' removed on failure.
            Dim connectionAdded As Boolean = False
            If Not DoesConnectionExist(connection.ConnectionName) Then
                ' Create the connection XML file.
                Dim dbConnList As DatabaseConnectionList = New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
                dbConnList.Add(connection, "")
                connectionAdded = True

                ' The schema is flagged and refreshed right away, so the linked and linkable
                ' checks below, which go by connection name, see the new connection.
                sm.IsNeedsRefresh = True
                sm.EnsureRefreshed()
            End If

            ' Returns while a connection added above stays registered.
            If GalvaVik.DesignerUI.TableProperties.TabUtils.IsTableAlreadyLinked(tableName, connection.ConnectionName) Then
                Return Nothing
            End If

            ' Link the table.
            Dim msg As String = ""
            ' IsTableLinkable puts its reason in msg, which becomes the single error when linking
            ' is not possible.
            If GalvaVik.DesignerUI.TableProperties.TabUtils.IsTableLinkable(tableName, connection.ConnectionName, msg) Then
                ' Do as much of the linking steps as possible.
                errorMessages = GalvaVik.DesignerUI.TableProperties.TabUtils.LinkTable(tableName, connection.ConnectionName, setInUsed)
                ' Any message from LinkTable stops the call before data-access code is generated.
                ' Steps LinkTable already completed are not undone.
                If errorMessages.Count > 0 Then
                    Return errorMessages
                End If

                If generateDALayer Then
                    Dim tableNames() As String = {tableName}
                    ' Generates the data-access layer for this one table only.
                    DataAccessGenerator.GenerateAll(tableNames, DateTime.MaxValue, True, Nothing, Nothing)
                End If
            Else
                errorMessages = New ArrayList()
                errorMessages.Add(msg)

                ' A connection that existed before this call is kept. Only one added above is
                ' removed.
                If connectionAdded Then
                    ' Remove the 'temporary' connection.
                    Dim dbConnList As DatabaseConnectionList = New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
                    dbConnList.Remove(connection.ConnectionName)
                End If

                Return errorMessages
            End If

            ' Reached only on success, returning LinkTable's list, which is empty here.
            Return errorMessages
        End Function

#Region "Code to support Theme changing"

        ''' <summary>
        ''' Returns true if the style items are added to the Style.css
        ''' </summary>
        Friend Shared Function AddNewThirdPartyStyles(ByVal rememberedThirdPartyControls As ArrayList, ByVal newTheme As String, _
                                                      ByVal newThemeRTL As Boolean) As Boolean

            ' Collects the style text of every remembered template for the new theme, picking the
            ' right-to-left or left-to-right form, and joins the entries with CRLF. An empty list,
            ' or templates without style text, give True without touching the stylesheet.
            ' Otherwise the result of AddStyleToStyleSheet is returned.
            Dim controlStyle As String = ""
            For Each panelTemplateItem As PanelTemplate In rememberedThirdPartyControls

                Dim newElementList As ArrayList = CodeCustomization.GetStylesElementList(panelTemplateItem.FilePath, "Styles", newTheme, Nothing)

                For Each styleElement As Style In newElementList
                    Dim styleText As String
                    If newThemeRTL Then
                        styleText = styleElement.GetRigthToLeftStyle()
                    Else
                        styleText = styleElement.GetLeftToRightStyle()
                    End If

                    ' Empty style texts are dropped, so they add no blank lines to the stylesheet.
                    If styleText <> "" Then
                        controlStyle += styleText & vbCrLf
                    End If
                Next
            Next

            If controlStyle = "" Then
                Return True
            End If

            Return AddStyleToStyleSheet(controlStyle)
        End Function

        ''' <summary>
        ''' Adds all third party controls to the given list 
        ''' </summary>
        Friend Shared Sub RememberThirdPartyControls(ByRef thirdPartyControlsToRemember As ArrayList, ByVal oldTheme As String, _
                                                     ByVal oldThemeRTL As Boolean)

            ' Adds to the caller's list each third-party panel template that has at least one
            ' style found in the old theme, for the old text direction. The list must be non-null,
            ' because it is used directly and never replaced.
            Dim styleListForControl As ArrayList
            Dim panelTemplatesOfThirdPartyControls() As PanelTemplate = CommonUtils.GetThirdPartyPanelTemplates()
            Dim newStyleName As String = ""

            For Each panelTemplateItem As PanelTemplate In panelTemplatesOfThirdPartyControls

                styleListForControl = CodeCustomization.GetStylesElementList(panelTemplateItem.FilePath, "Styles", oldTheme, Nothing)

                For Each styleElement As Style In styleListForControl

                    newStyleName = ""
                    If oldThemeRTL Then
                        ' The direction must match the old theme, because DoesStyleExist checks
                        ' the text exactly as it would have been written there.
                        newStyleName = styleElement.GetRigthToLeftStyle()
                    Else
                        newStyleName = styleElement.GetLeftToRightStyle
                    End If

                    If DoesStyleExist(newStyleName, oldTheme) Then
                        ' A template with several matching styles is still added only once.
                        If Not thirdPartyControlsToRemember.Contains(panelTemplateItem) Then
                            thirdPartyControlsToRemember.Add(panelTemplateItem)
                        End If
                    End If
                Next
            Next
        End Sub

#End Region

        Friend Shared Function GetAuthenticationType() As String
            Dim authenticationType As AppSettingsItem
            ' Check the security of the application.
            Dim webConfig As WebConfigSettings = New WebConfigSettings(False)
            ' Reads the AuthenticationType key from the appSettings of web.config.
            authenticationType = webConfig.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.AuthenticationType.ToString)
            If IsNothing(authenticationType) Then
                ' A missing key yields "ProprietorySecurity". A present key returns its raw value,
                ' which may be "None".
                Return "ProprietorySecurity"
            Else
                Return authenticationType.Value
            End If
        End Function

        ''' <summary>
        ''' Returns whether the User Table has been defined
        ''' </summary>
        Friend Shared Function IsUserTablePresent() As Boolean
            Dim userTable As AppSettingsItem
            ' Check the security of the application.
            Dim webConfig As WebConfigSettings = New WebConfigSettings(False)
            ' Only the presence of the UserIdentityTable key counts. Its value, even an empty one,
            ' is not examined.
            userTable = webConfig.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.UserIdentityTable.ToString)
            If IsNothing(userTable) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Checks whether security is selected for the app. Checks whether the app is secured and doesnt care as to the 
        ''' type of security used.
        ''' </summary>
        Friend Shared Function IsSecuritySelected() As Boolean
            ' The result is False when neither setting exists or when the authentication type is
            ' "None". It is True otherwise, including when only the user table key is present.
            Dim authenticationType As AppSettingsItem
            Dim userTable As AppSettingsItem
            Dim webConfig As WebConfigSettings
            Dim securityEnabled As Boolean = True

            webConfig = New WebConfigSettings(False)
            authenticationType = webConfig.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.AuthenticationType)
            userTable = webConfig.GetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.UserIdentityTable.ToString)

            If IsNothing(userTable) AndAlso IsNothing(authenticationType) Then
                Return False
            ElseIf Not (authenticationType Is Nothing) Then
                If (authenticationType.Value = "None") Then
                    securityEnabled = False
                End If
            End If
            Return securityEnabled
        End Function

        Friend Shared Function HasPrimaryKey(ByVal name As String) As Boolean
            Dim tabledef As BaseClasses.Data.TableDefinition = Nothing
            ' The TableDefinitionLoader constructor requires the first grouping level to create
            ' a table definition loader. The first grouping level 'primary' is always present.
            Dim loader As TableDefinitionLoader = CacheUtils.GetTableDefinitionLoader("primary")
            ' Any exception from the loader, such as an unknown table name, sets this flag, and
            ' the method then returns False.
            Dim exc As Boolean = False
            Try
                tabledef = loader.GetTableDefinition(name)
            Catch e As Exception
                exc = True
            End Try

            If exc Then
                Return False
            End If

            ' The primary-key answer comes from the loaded definition.
            Return tabledef.IsHasPrimaryKey()
        End Function


        Friend Shared Function IsUserRolesTablePresent(ByVal appShortName As String) As Boolean
            Dim rolesTable As Object
            ' Check the security of the application.
            rolesTable = AppInfoSettings.Current.GetOptionValue("RolesTable", Nothing, Cdf.Constants.DeviceSizeEnum.Large)
            ' The RolesTable option is read for the Large device size. The result is True only
            ' when the value exists and is non-empty text.
            If IsNothing(rolesTable) Then
                Return False
            End If
            If CStr(rolesTable) <> "" Then
                Return True
            Else
                Return False
            End If
        End Function

        Friend Shared Sub CreateNamedQuery(ByVal appShortName As String, ByVal connectionName As String, ByVal queryName As String)

            Dim tableDef As SchemaManagement.XmlTableDefinition = New SchemaManagement.XmlTableDefinition()
            ' Creates a virtual table definition named after the query and bound to the given
            ' connection and application.
            tableDef.CreateVirtualTable(queryName, "1", connectionName, appShortName)

            ' An empty query definition gets a default query whose FROM table is aliased as
            ' itself. This default is stored as XML before the definition is saved.
            If tableDef.GetQueryDefinition = "" Then
                ''The query needs to have a FROM table.
                Dim queryDef As Cdf.ComponentDefinitionTypes.QueryDefinition = New Cdf.ComponentDefinitionTypes.QueryDefinition()
                queryDef.AddTableAlias(queryName, queryName)

                tableDef.SetQueryDefinition(Tbf.TableDefinitionRoutines.GetXmlStrFromQueryDefinition(queryDef))
            End If

            ' The definition is saved before the schema is flagged, so a later refresh picks it
            ' up.
            SaveTableDefinition(tableDef)

            Dim sm As SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
            If Not IsNothing(sm) Then
                ' Specify that the schema needs to be refreshed.
                sm.IsNeedsRefresh = True
            End If
        End Sub

        ''' <summary>
        ''' Find the code-behind file path for the given layout file path. 
        ''' </summary>
        Friend Shared Function GetSourceFilePathFromLayoutPath(ByVal fullLayoutPath As String) As String
            ' The layout file must exist. Its ".html" extension, or ".xml" when the path ends in
            ' .xml, is removed at its first occurrence, compared case-insensitively. The
            ' code-behind extension for the app's language is then appended. Example:
            ' ShowOrders.html in a VB app gives ShowOrders.aspx.vb.
            If fullLayoutPath <> "" AndAlso System.IO.File.Exists(fullLayoutPath) Then
                Dim extension As String = ".aspx."
                If (ApplicationFunctions.GetApplicationCodeLanguage = System.Management.CodeLanguage.CSharp) Then
                    extension &= "cs"
                Else
                    extension &= "vb"
                End If

                Dim index As Integer
                Dim oldExtension As String = ".html"
                If fullLayoutPath.ToLowerInvariant.EndsWith(".xml") Then
                    oldExtension = ".xml"
                End If

                index = StringUtils.InvariantUCase(fullLayoutPath).IndexOf(StringUtils.InvariantUCase(oldExtension), StringComparison.InvariantCulture)
                If index >= 0 Then
                    Dim filePath As String = fullLayoutPath.Remove(index, StringUtils.InvariantUCase(oldExtension).Length)
                    filePath += extension

                    Return filePath
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Function returns the code-behind file name for a particular xml file
        ''' </summary>
        Friend Shared Function GetSourceFilePathFromXmlPath(ByVal fullXmlPath As String) As String
            ' Works like GetSourceFilePathFromLayoutPath but only strips ".xml". Example:
            ' ShowOrders.xml in a C# app gives ShowOrders.aspx.cs. A missing file or a path
            ' without ".xml" gives an empty string.
            If fullXmlPath <> "" AndAlso System.IO.File.Exists(fullXmlPath) Then
                Dim extension As String = ".aspx."
                If (ApplicationFunctions.GetApplicationCodeLanguage = System.Management.CodeLanguage.CSharp) Then
                    extension &= "cs"
                Else
                    extension &= "vb"
                End If

                Dim index As Integer
                Dim oldExtension As String = ".xml"
                index = StringUtils.InvariantUCase(fullXmlPath).IndexOf(StringUtils.InvariantUCase(oldExtension), StringComparison.InvariantCulture)
                If index >= 0 Then
                    Dim filePath As String = fullXmlPath.Remove(index, StringUtils.InvariantUCase(oldExtension).Length)
                    filePath += extension

                    Return filePath
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Function

        Friend Shared Function GetLayoutPathFromFilePath(ByVal filePath As String) As String
            ' The suffix checks for .aspx files are case-sensitive, and Replace swaps every
            ' occurrence of the matched text for ".html", not only the ending. Example:
            ' ShowOrders.aspx.cs gives ShowOrders.html.
            If Not IsNothing(filePath) Then
                If filePath.EndsWith(".aspx.vb") Then
                    Return filePath.Replace(".aspx.vb", ".html")
                ElseIf filePath.EndsWith(".aspx.cs") Then
                    Return filePath.Replace(".aspx.cs", ".html")
                ElseIf filePath.EndsWith(".aspx") Then
                    Return filePath.Replace(".aspx", ".html")
                ElseIf StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase("CONTROLS.VB")) Then
                    ' Control class files are first resolved to their code-behind path, and that
                    ' path is mapped again.
                    Return GetLayoutPathFromFilePath(GetCodeBehindPathFromClassPath(filePath))
                ElseIf StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase("CONTROLS.CS")) Then
                    Return GetLayoutPathFromFilePath(GetCodeBehindPathFromClassPath(filePath))
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Collects the files matching the pattern in dir. When recursive, it then appends each
        ''' subdirectory's results depth-first after the directory's own files. A dir that is
        ''' Nothing or missing gives Nothing.
        ''' </summary>
        Friend Shared Function GetFilesOfPattern(ByVal dir As String, ByVal filePattern As String, ByVal recursive As Boolean) As System.Collections.ArrayList
            Try
                If IsNothing(dir) = False AndAlso System.IO.Directory.Exists(dir) Then
                    Dim allFiles As ArrayList = New ArrayList()
                    Dim resultDir() As String = System.IO.Directory.GetFiles(dir, filePattern)
                    Dim f As String
                    For Each f In resultDir
                        allFiles.Add(f)
                    Next
                    If recursive Then
                        Dim globalResultDir() As String = System.IO.Directory.GetDirectories(dir)
                        Dim g As String
                        Dim localResultDir As ArrayList
                        For Each g In globalResultDir
                            ' A failing subdirectory returns Nothing. Reading Count on it then
                            ' throws, and the Catch below turns the whole top-level call into
                            ' Nothing rather than a partial list.
                            localResultDir = GetFilesOfPattern(g, filePattern, recursive)
                            Dim count As Integer = localResultDir.Count
                            Dim i As Integer
                            For i = 0 To count - 1
                                allFiles.Add(localResultDir.Item(i))
                            Next
                        Next
                    End If
                    Return allFiles
                End If
            Catch ex As Exception
                Return Nothing
            End Try
            Return Nothing
        End Function

        Friend Shared Function IsAssemblyInfoFile(ByVal filePath As String) As Boolean
            Dim fileNameVB As String = "AssemblyInfo.vb"
            Dim fileNameCS As String = "AssemblyInfo.cs"
            ' The suffix match ignores case. It also matches longer names that end this way, such
            ' as MyAssemblyInfo.vb.
            If StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(fileNameVB)) OrElse StringUtils.InvariantUCase(filePath).EndsWith(StringUtils.InvariantUCase(fileNameCS)) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns whether the current app is of .Net 1.1 or .Net 2.0
        ''' </summary>
        Friend Shared Function IsFrameWork11() As Boolean
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString()
            ' True only for the v1_1 value. Every other framework gives False.
            If whichFramework = DesignerSettings.WhichFrameworkVersion.v1_1 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Returns whether the current app is of .Net 1.1 or .Net 2.0
        ''' </summary>
        Friend Shared Function IsFrameWork20() As Boolean
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion
            Dim framework20 As Boolean = False
            whichFramework = AppInfoSettings.Current.GetFrameworkFromString()

            ' True only for an exact v2_0 match, whatever the summary lists.
            If whichFramework = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                framework20 = True
            End If
            Return framework20
        End Function

        ''' <summary>
        ''' Returns whether the current app is of .Net 3.5 or .Net 2.0
        ''' </summary>
        Friend Shared Function IsFrameWork35() As Boolean
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion
            Dim framework35 As Boolean = False
            whichFramework = AppInfoSettings.Current.GetFrameworkFromString()

            ' True only for an exact v3_5 match.
            If whichFramework = DesignerSettings.WhichFrameworkVersion.v3_5 Then
                framework35 = True
            End If
            Return framework35
        End Function

        ''' <summary>
        ''' Returns whether the current app is of .Net 4.0 or .Net 3.5
        ''' </summary>
        Friend Shared Function IsFrameWork40() As Boolean
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion
            Dim framework40 As Boolean = False
            whichFramework = AppInfoSettings.Current.GetFrameworkFromString()

            ' True only for an exact v4_0 match.
            If whichFramework = DesignerSettings.WhichFrameworkVersion.v4_0 Then
                framework40 = True
            End If
            Return framework40
        End Function

        ''' <summary>
        ''' Returns whether the current app is of .Net 4.5 or .Net 4.0
        ''' </summary>
        Friend Shared Function IsFrameWork45() As Boolean
            Dim whichFramework As DesignerSettings.WhichFrameworkVersion
            Dim framework45 As Boolean = False
            whichFramework = AppInfoSettings.Current.GetFrameworkFromString()

            ' True only for an exact v4_5 match.
            If whichFramework = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                framework45 = True
            End If
            Return framework45
        End Function

        ''' <summary>
        ''' Resolves the class file's code-behind path, then swaps the language's code-behind
        ''' extension for ".html". Example: ShowOrders.aspx.vb gives ShowOrders.html.
        ''' </summary>
        Friend Shared Function GetLayoutFileFromClassClassPath(ByVal classPath As String) As String

            Dim cbfPath As String = GetCodeBehindPathFromClassPath(classPath)

            Dim layout As String = Nothing
            If (GetApplicationCodeLanguage() = System.Management.CodeLanguage.CSharp) Then
                layout = StringUtils.InvariantReplace(cbfPath, ".aspx.cs", ".html")
            Else
                layout = StringUtils.InvariantReplace(cbfPath, ".aspx.vb", ".html")
            End If

            ' If the extension did not match the app's language, the path is unchanged. It then
            ' fails this check, and the method returns Nothing.
            If StringUtils.InvariantUCase(layout).EndsWith(StringUtils.InvariantUCase(".html")) Then
                Return layout
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Same as GetLayoutFileFromClassClassPath, but it produces the ".xml" file. The result is
        ''' Nothing when no replacement happened.
        ''' </summary>
        Friend Shared Function GetCBFFileFromClassClassPath(ByVal classPath As String) As String
            Dim cbfPath As String = GetCodeBehindPathFromClassPath(classPath)
            Dim cbfFile As String = Nothing
            If (GetApplicationCodeLanguage() = System.Management.CodeLanguage.CSharp) Then
                cbfFile = StringUtils.InvariantReplace(cbfPath, ".aspx.cs", ".xml")
            Else
                cbfFile = StringUtils.InvariantReplace(cbfPath, ".aspx.vb", ".xml")
            End If
            If StringUtils.InvariantUCase(cbfFile).EndsWith(StringUtils.InvariantUCase(".xml")) Then
                Return cbfFile
            Else
                Return Nothing
            End If
        End Function

    End Class

End Namespace
