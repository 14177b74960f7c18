' Fills in the default distance unit, latitude and longitude of the web configuration settings
' from a culture name, and supplies small helper classes that order table items and rank candidate
' columns. The geo routine takes a default position from the country part of the culture. Values
' already in the configuration win over that default, and both coordinates are rewritten in the
' culture's own number format, with a save after each change. FilterColumnInfo and
' SearchColumnInfo each keep at most two candidate columns in parallel lists: the first two are
' admitted as they come, and afterwards a newcomer only displaces a slot when its category ranks
' higher. The delegate type fixes the parameter list for a callback that receives the full set of
' application settings.
Imports System.Net.NetworkInformation
Imports System.Web.HttpServerUtility
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Globalization
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.Mail
Imports System.Web
Imports System.Web.UI.Design
Imports System.Threading
Imports System.Management

Imports BaseClasses.Configuration
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.DesignerSettings


Namespace Designer
    Partial Class AppWizardUtils

        ''' <summary>
        ''' Expects a culture name such as "en-US". A Nothing culture fails on the first Contains
        ''' call, before anything is read or written. The distance unit is written only when it is
        ''' absent or empty. Each coordinate is rewritten even when it already exists, so its text
        ''' always ends up in this culture's decimal format.
        ''' </summary>
        Friend Shared Sub UpdateWebConfigDefaultGeoSetting(ByVal culture As String)
            Dim webConfigFile As New WebConfigSettings(False)

            Dim latitude As String = ""
            Dim longitude As String = ""

            ' A culture with no hyphen, such as "en", skips the table, so both coordinates start
            ' empty and only values already in the configuration get reformatted.
            If culture.Contains("-") Then
                ' Takes the two characters after the first hyphen, so "de-DE" gives "DE" and
                ' "zh-Hans-CN" gives "HA". "HA" matches no case, so it leaves no default. Fewer
                ' than two characters after the hyphen makes Substring throw, and nothing here
                ' catches that.
                Dim country As String = culture.Substring(culture.IndexOf("-") + 1, 2).ToUpperInvariant()
                ' Codes with no case here, and the "HU" case, leave both strings empty. An empty
                ' string later means "no coordinate to write".
                Select Case country
                    Case "AU"
                        latitude = "-25.2743980"
                        longitude = "133.7751360"
                    Case "BE"
                        latitude = "50.5038870"
                        longitude = "4.4699360"
                    Case "BR"
                        latitude = "-14.2350040"
                        longitude = "-51.9252800"
                    Case "CA"
                        latitude = "56.1303660"
                        longitude = "-106.3467710"
                    Case "CH"
                        latitude = "46.8181880"
                        longitude = "8.2275120"
                    Case "DE"
                        latitude = "51.1656910"
                        longitude = "10.4515260"
                    Case "DK"
                        latitude = "56.2639200"
                        longitude = "9.5017850"
                    Case "ES"
                        latitude = "40.4636670"
                        longitude = "-3.7492200"
                    Case "FR"
                        latitude = "46.2276380"
                        longitude = "2.2137490"
                    Case "GB"
                        latitude = "55.3780510"
                        longitude = "-3.4359730"
                    Case "HU"
                        latitude = ""
                        longitude = ""
                    Case "IE"
                        latitude = "53.4129100"
                        longitude = "-8.2438900"
                    Case "IL"
                        latitude = "31.0460510"
                        longitude = "34.8516120"
                    Case "IN"
                        latitude = "20.5936840"
                        longitude = "78.9628800"
                    Case "IT"
                        latitude = "41.8719400"
                        longitude = "12.5673800"
                    Case "JP"
                        latitude = "36.2048240"
                        longitude = "138.2529240"
                    Case "KR"
                        latitude = "35.9077570"
                        longitude = "127.7669220"
                    Case "MX"
                        latitude = "23.6345010"
                        longitude = "-102.5527840"
                    Case "NL"
                        latitude = "52.1326330"
                        longitude = "5.2912660"
                    Case "NO"
                        latitude = "60.4720240"
                        longitude = "8.4689460"
                    Case "NZ"
                        latitude = "-41.2768239"
                        longitude = "174.7779642"
                    Case "PH"
                        latitude = "12.8797210"
                        longitude = "121.7740170"
                    Case "RU"
                        latitude = "61.5240100"
                        longitude = "105.3187560"
                    Case "SE"
                        latitude = "60.1281610"
                        longitude = "18.6435010"
                    Case "SG"
                        latitude = "1.3520830"
                        longitude = "103.8198360"
                    Case "SU"
                        latitude = "61.5240100"
                        longitude = "105.3187560"
                    Case "UK"
                        latitude = "55.378051"
                        longitude = "-3.435973"
                    Case "UM"
                        latitude = "5.8806200"
                        longitude = "-162.0759229"
                    Case "US"
                        latitude = "37.0902400"
                        longitude = "-95.7128910"
                    Case "VA"
                        latitude = "41.9029160"
                        longitude = "12.4533890"
                    Case "VG"
                        latitude = "18.4206950"
                        longitude = "-64.6399680"
                    Case "VI"
                        latitude = "18.3357650"
                        longitude = "-64.8963350"
                    Case "ZA"
                        latitude = "-30.5594820"
                        longitude = "22.9375060"
                End Select
            End If

            ' The distance unit is set only when the setting is missing or blank. A value the user
            ' already chose is never overwritten.
            Dim distanceUnit As AppSettingsItem = webConfigFile.GetAppSetting(ApplicationSettings.ConfigurationKey.DefaultDistanceUnit)
            If distanceUnit Is Nothing OrElse distanceUnit.Value = "" Then
                Dim defaultDistanceUnit As String = "kilometers"
                ' The suffix test is exact and case-sensitive, so "en-US" gives miles, "en-us"
                ' gives kilometers, and "en-GB" gives kilometers.
                If culture.EndsWith("-US") OrElse culture.EndsWith("-UK") Then
                    defaultDistanceUnit = "miles"
                End If
                webConfigFile.SetAppSetting(ApplicationSettings.ConfigurationKey.DefaultDistanceUnit, defaultDistanceUnit)
                ' Saves right away, so the unit persists even if the coordinate steps that follow
                ' fail silently.
                webConfigFile.Save(False)
            End If

            ' Any failure in this block is swallowed and leaves the stored latitude unchanged.
            ' That covers a culture name CultureInfo rejects and text Decimal.Parse cannot read.
            ' It also covers whatever GetAppSetting or Save may throw.
            Try
                Dim latitudeItem As AppSettingsItem = webConfigFile.GetAppSetting(ApplicationSettings.ConfigurationKey.DefaultLatitude)
                If latitudeItem IsNot Nothing AndAlso latitudeItem.Value <> "" Then
                    latitude = latitudeItem.Value
                End If
                ' Replacing commas with dots lets a value saved earlier in a comma-decimal culture
                ' parse again as en-US. For example, "50,5038870" becomes "50.5038870". A value
                ' that also used dots for grouping, such as "1.234,5", becomes "1.234.5" and fails
                ' to parse.
                If latitude <> "" Then
                    latitude = latitude.Replace(",", ".")
                    Dim usaCulture As New CultureInfo("en-US")
                    Dim userCulture As New CultureInfo(culture)

                    ' Decimal keeps the parsed scale, so "-25.2743980" formatted for "de-DE" is
                    ' stored as "-25,2743980", trailing zero included.
                    Dim latitudeDecimal As Decimal = Decimal.Parse(latitude.Trim(), usaCulture.NumberFormat)
                    latitude = latitudeDecimal.ToString(userCulture)
                    webConfigFile.SetAppSetting(ApplicationSettings.ConfigurationKey.DefaultLatitude, latitude)
                    webConfigFile.Save(False)
                End If
            Catch
                'OK.
            End Try

            ' Same steps as the latitude block: an existing value wins, commas become dots, the
            ' text is parsed as en-US and written back in the culture's format. Failures here are
            ' swallowed separately, so one coordinate can be updated while the other is not.
            Try
                Dim longitudeItem As AppSettingsItem = webConfigFile.GetAppSetting(ApplicationSettings.ConfigurationKey.DefaultLongitude)
                If longitudeItem IsNot Nothing AndAlso longitudeItem.Value <> "" Then
                    longitude = longitudeItem.Value
                End If
                If longitude <> "" Then
                    longitude = longitude.Replace(",", ".")
                    Dim usaCulture As New CultureInfo("en-US")
                    Dim userCulture As New CultureInfo(culture)

                    Dim longitudeDecimal As Decimal = Decimal.Parse(longitude.Trim(), usaCulture.NumberFormat)
                    longitude = longitudeDecimal.ToString(userCulture)
                    webConfigFile.SetAppSetting(ApplicationSettings.ConfigurationKey.DefaultLongitude, longitude)
                    webConfigFile.Save(False)
                End If
            Catch
                'OK.
            End Try
        End Sub

#Region "Sort database Tables"


        ''' <summary>
        ''' Orders TableItem objects by Name regardless of letter case, for use with sorts that take
        ''' a non-generic IComparer.
        ''' </summary>
        Public Class TableItemComparer
            Implements IComparer
            ''' <summary>
            ''' Both arguments must be non-Nothing TableItem instances. Nothing throws
            ''' ArgumentNullException, and any other type makes CType throw InvalidCastException.
            ''' </summary>
            Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                If x Is Nothing Then Throw New ArgumentNullException("x")
                If y Is Nothing Then Throw New ArgumentNullException("y")

                Dim a As TableItem = CType(x, TableItem)
                Dim b As TableItem = CType(y, TableItem)

                Dim result As Integer
                ' Both names are upper-cased with the invariant culture before comparing, so
                ' "orders" and "Orders" compare equal (result 0).
                Dim ai As String = a.Name.ToUpper(CultureInfo.InvariantCulture)
                Dim bi As String = b.Name.ToUpper(CultureInfo.InvariantCulture)

                result = String.Compare(ai, bi)
                Return result
            End Function
        End Class


        ''' <summary>
        ''' The numeric order of the enum below is the ranking used when slots are replaced: None=0,
        ''' Primary=1, Regular=2, FK=3, IndexNonPrimary=4 and IndexedFK=5.
        ''' </summary>
        Public Class FilterColumnInfo
            <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
            Public Enum FilterColumnInfoType
                None
                Primary
                Regular
                FK
                IndexNonPrimary
                IndexedFK
            End Enum
            ''' <summary>
            ''' FilterType runs parallel to ColumnProps when entries come through Add, and parallel
            ''' to ColumnDef when they come through AddColDef. Neither method updates the other
            ''' list, so one instance should be filled through only one of them to keep indexes
            ''' paired.
            ''' </summary>
            Private _FilterType As ArrayList
            Private _ColumnProps, _columnDef As ArrayList

            Public Sub New()
                ' A capacity of two matches the cap of two entries that Add and AddColDef keep.
                _FilterType = New ArrayList(2)
                _ColumnProps = New ArrayList(2)
                _columnDef = New ArrayList(2)
            End Sub
            ''' <summary>
            ''' Returns the live list, not a copy. Changes a caller makes through it bypass the
            ''' two-entry and pairing rules.
            ''' </summary>
            Friend ReadOnly Property FilterType() As ArrayList
                Get
                    Return _FilterType
                End Get
            End Property
            Friend ReadOnly Property ColumnProps() As ArrayList
                Get
                    Return _ColumnProps
                End Get
            End Property
            Friend ReadOnly Property ColumnDef() As ArrayList
                Get
                    Return _columnDef
                End Get
            End Property
            ''' <summary>
            ''' Once both slots hold IndexedFK, nothing can outrank them, so every later call
            ''' returns without even categorizing the column.
            ''' </summary>
            Friend Sub Add(ByVal colDef As ColumnDefinition, ByVal colProps As TableProperties)
                ' Exit if we already have 2 entries and all options are index keys
                If FilterType.Count = 2 AndAlso FilterType(0) = FilterColumnInfoType.IndexedFK AndAlso FilterType(1) = FilterColumnInfoType.IndexedFK Then Exit Sub

                ' Categorize the column
                Dim entryType As FilterColumnInfoType = FilterColumnInfoType.None
                ' The category is chosen in this order: indexed with an explicit foreign key,
                ' explicit foreign key only, indexed but not primary key, any other non-key
                ' column, and finally primary key.
                If colDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 AndAlso colDef.Index Then
                    entryType = FilterColumnInfoType.IndexedFK
                ElseIf colDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                    entryType = FilterColumnInfoType.FK
                ElseIf colDef.Index AndAlso Not colDef.PrimaryKey Then
                    entryType = FilterColumnInfoType.IndexNonPrimary
                ElseIf colDef.PrimaryKey = False Then
                    entryType = FilterColumnInfoType.Regular
                Else
                    entryType = FilterColumnInfoType.Primary
                End If

                ' Add if less than 2
                If FilterType.Count <= 1 Then
                    ' With zero or one entry the column is appended whatever its category, even
                    ' Primary.
                    FilterType.Add(entryType)
                    ColumnProps.Add(colProps)
                    Exit Sub
                End If

                ' A value of -1 means the new column is discarded. That always happens for Primary
                ' and None, which have no case below.
                Dim replaceIndex As Integer = -1

                ' There are already 2 entries; They have to be replaced if the current entry 
                ' is higher in priority than any of the existing entries.
                Select Case entryType
                    ' An IndexedFK takes slot 1 unless slot 1 already holds IndexedFK, in which
                    ' case it takes slot 0. For example, [IndexedFK, FK] plus an IndexedFK gives
                    ' [IndexedFK, IndexedFK], and later calls then exit early.
                    Case FilterColumnInfoType.IndexedFK
                        replaceIndex = 0
                        If FilterType(1) < FilterColumnInfoType.IndexedFK Then
                            replaceIndex = 1
                        End If
                    Case FilterColumnInfoType.IndexNonPrimary
                        ' Slot 1 is replaced when it ranks below the newcomer and no higher than
                        ' slot 0. Otherwise slot 0 is replaced when it ranks below. For example,
                        ' [FK(3), Regular(2)] plus IndexNonPrimary(4) replaces slot 1, giving [FK,
                        ' IndexNonPrimary]. [Regular(2), FK(3)] plus IndexNonPrimary(4) replaces
                        ' slot 0 instead, giving [IndexNonPrimary, FK].
                        If FilterType(1) < FilterColumnInfoType.IndexNonPrimary AndAlso FilterType(1) <= FilterType(0) Then
                            replaceIndex = 1
                        ElseIf FilterType(0) < FilterColumnInfoType.IndexNonPrimary Then
                            replaceIndex = 0
                        End If
                    Case FilterColumnInfoType.FK
                        ' Same rule for an FK (3). With [IndexNonPrimary, IndexNonPrimary] neither
                        ' slot ranks below, so the column is dropped.
                        If FilterType(1) < FilterColumnInfoType.FK AndAlso FilterType(1) <= FilterType(0) Then
                            replaceIndex = 1
                        ElseIf FilterType(0) < FilterColumnInfoType.FK Then
                            replaceIndex = 0
                        End If
                    Case FilterColumnInfoType.Regular
                        ' Same rule for a Regular column (2). It can only displace a Primary
                        ' entry, since nothing else in the slots ranks below 2.
                        If FilterType(1) < FilterColumnInfoType.Regular AndAlso FilterType(1) <= FilterType(0) Then
                            replaceIndex = 1
                        ElseIf FilterType(0) < FilterColumnInfoType.Regular Then
                            replaceIndex = 0
                        End If
                End Select

                If replaceIndex > -1 Then
                    ' Inserting at the index and then removing the element pushed to index+1 swaps
                    ' in the new entry at the same position. Both lists are changed alike, so the
                    ' pairing holds.
                    FilterType.Insert(replaceIndex, entryType)
                    ColumnProps.Insert(replaceIndex, colProps)

                    FilterType.RemoveAt(replaceIndex + 1)
                    ColumnProps.RemoveAt(replaceIndex + 1)
                End If
            End Sub

            ''' <summary>
            ''' Works like Add but pairs FilterType with ColumnDef. It also ignores a column already
            ''' held, with Contains comparing by Equals. A column displaced earlier is no longer
            ''' held and can be added again.
            ''' </summary>
            Friend Sub AddColDef(ByVal colDef As ColumnDefinition)
                ' Exit if we already have that column def
                If ColumnDef.Contains(colDef) Then Exit Sub
                ' Exit if we already have 2 entries and all options are index keys
                If FilterType.Count = 2 AndAlso FilterType(0) = FilterColumnInfoType.IndexedFK AndAlso FilterType(1) = FilterColumnInfoType.IndexedFK Then Exit Sub

                ' Categorize the column
                Dim entryType As FilterColumnInfoType = FilterColumnInfoType.None
                ' Uses the same category order as Add.
                If colDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 AndAlso colDef.Index Then
                    entryType = FilterColumnInfoType.IndexedFK
                ElseIf colDef.GetForeignKeys(False, ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                    entryType = FilterColumnInfoType.FK
                ElseIf colDef.Index AndAlso Not colDef.PrimaryKey Then
                    entryType = FilterColumnInfoType.IndexNonPrimary
                ElseIf colDef.PrimaryKey = False Then
                    entryType = FilterColumnInfoType.Regular
                Else
                    entryType = FilterColumnInfoType.Primary
                End If

                ' Add if less than 2
                If FilterType.Count <= 1 Then
                    ' The first two distinct columns are always kept, whatever their category.
                    FilterType.Add(entryType)
                    ColumnDef.Add(colDef)
                    Exit Sub
                End If

                Dim replaceIndex As Integer = -1

                ' There are already 2 entries; They have to be replaced if the current entry 
                ' is higher in priority than any of the existing entries.
                Select Case entryType
                    ' The replacement rules match Add. The case order differs but has no effect,
                    ' since each category matches only one case.
                    Case FilterColumnInfoType.IndexedFK
                        replaceIndex = 0
                        If FilterType(1) < FilterColumnInfoType.IndexedFK Then
                            replaceIndex = 1
                        End If
                    Case FilterColumnInfoType.FK
                        If FilterType(1) < FilterColumnInfoType.FK AndAlso FilterType(1) <= FilterType(0) Then
                            replaceIndex = 1
                        ElseIf FilterType(0) < FilterColumnInfoType.FK Then
                            replaceIndex = 0
                        End If
                    Case FilterColumnInfoType.IndexNonPrimary
                        If FilterType(1) < FilterColumnInfoType.IndexNonPrimary AndAlso FilterType(1) <= FilterType(0) Then
                            replaceIndex = 1
                        ElseIf FilterType(0) < FilterColumnInfoType.IndexNonPrimary Then
                            replaceIndex = 0
                        End If
                    Case FilterColumnInfoType.Regular
                        If FilterType(1) < FilterColumnInfoType.Regular AndAlso FilterType(1) <= FilterType(0) Then
                            replaceIndex = 1
                        ElseIf FilterType(0) < FilterColumnInfoType.Regular Then
                            replaceIndex = 0
                        End If
                End Select

                If replaceIndex > -1 Then
                    ' Swaps in the new column at the same position through insert-then-remove,
                    ' keeping FilterType and ColumnDef aligned.
                    FilterType.Insert(replaceIndex, entryType)
                    ColumnDef.Insert(replaceIndex, colDef)

                    FilterType.RemoveAt(replaceIndex + 1)
                    ColumnDef.RemoveAt(replaceIndex + 1)
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Keeps up to two string columns as search candidates. Unlike FilterColumnInfo, only
        ''' equality with Index matters here, not the enum's numeric order.
        ''' </summary>
        Public Class SearchColumnInfo
            <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
            Public Enum SearchColumnInfoType
                None
                Index
                Normal
            End Enum
            ''' <summary>
            ''' SearchType and ColumnProps are parallel lists: entry i of one describes entry i of
            ''' the other.
            ''' </summary>
            Private _SearchType As ArrayList
            Private _ColumnProps As ArrayList
            Public Sub New()
                _SearchType = New ArrayList(2)
                _ColumnProps = New ArrayList(2)
            End Sub
            Friend ReadOnly Property SearchType() As ArrayList
                Get
                    Return _SearchType
                End Get
            End Property
            Friend ReadOnly Property ColumnProps() As ArrayList
                Get
                    Return _ColumnProps
                End Get
            End Property
            ''' <summary>
            ''' Columns for which isString returns False are ignored entirely. Once both slots hold
            ''' Index, every call returns at once.
            ''' </summary>
            Friend Sub Add(ByVal colDef As ColumnDefinition, ByVal colProps As TableProperties)
                ' Exit if we already have 2 entries and all options are index keys
                If SearchType.Count = 2 AndAlso SearchType(0) = SearchColumnInfoType.Index AndAlso SearchType(1) = SearchColumnInfoType.Index Then Exit Sub
                If isString(colDef.Type) = True Then
                    ' Categorize the column
                    Dim entryType As SearchColumnInfoType = SearchColumnInfoType.None
                    ' A primary key or an indexed column counts as Index, and anything else counts
                    ' as Normal.
                    If colDef.PrimaryKey OrElse colDef.Index Then
                        entryType = SearchColumnInfoType.Index
                    Else
                        entryType = SearchColumnInfoType.Normal
                    End If

                    ' Add if less than 2
                    If SearchType.Count <= 1 Then
                        ' The first two string columns are kept in arrival order, even if both are
                        ' Normal.
                        SearchType.Add(entryType)
                        ColumnProps.Add(colProps)
                        Exit Sub
                    End If

                    Dim replaceIndex As Integer = -1

                    ' There are already 2 entries; They have to be replaced if the current entry 
                    ' is higher in priority than any of the existing entries.
                    Select Case entryType
                        ' An Index column takes slot 1 unless slot 1 is already Index, then slot
                        ' 0. For example, [Normal, Normal] plus Index gives [Normal, Index], and
                        ' another Index gives [Index, Index]. A Normal column never displaces
                        ' anything once two are held.
                        Case SearchColumnInfoType.Index
                            replaceIndex = 0
                            If SearchType(1) <> SearchColumnInfoType.Index Then
                                replaceIndex = 1
                            End If
                        Case Else

                    End Select

                    If replaceIndex > -1 Then
                        ' Inserting and then removing index+1 replaces the slot in place, keeping
                        ' the two lists aligned.
                        SearchType.Insert(replaceIndex, entryType)
                        ColumnProps.Insert(replaceIndex, colProps)

                        SearchType.RemoveAt(replaceIndex + 1)
                        ColumnProps.RemoveAt(replaceIndex + 1)
                    End If
                End If
            End Sub
        End Class


#End Region


        ''' <summary>
        ''' Any method bound to this delegate must take these parameters in exactly this order.
        ''' Because done is ByRef, the target may assign a different AutoResetEvent that the
        ''' caller's variable then sees.
        ''' </summary>
        Public Delegate Sub UpdateApplicationDelegate(ByVal isEditMode As Boolean, ByVal appShortName As String, _
        ByVal appNameSpace As String, ByVal appDir As String, _
        ByVal applicationType As String, ByVal appVirtualDir As String, _
        ByVal appCodeLang As CodeLanguage, ByVal appTheme As String, _
        ByVal formatting As String, ByVal messages As String, ByVal isRightToLeftLanguage As Boolean, _
        ByVal frameworkVersion As DesignerSettings.WhichFrameworkVersion, ByVal compiler As DesignerSettings.WhichCompilerValue, _
        ByVal generateStoredProcedures As Boolean, ByVal generateEntityFramework As Boolean, ByVal multiLingual As Boolean, _
        ByVal selectedLanguages As ArrayList, ByRef done As AutoResetEvent, ByVal aiSettings As AppInfoSettings, ByVal spType As String, ByVal vsForSolutionFile As String)
    End Class

End Namespace
