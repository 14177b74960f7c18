' Looks up localized strings and typed values for the library, keyed either by free-form names or
' by three enums whose members become resource names with an "Err:", a "Warn:" or no prefix. A
' single lazily built instance holds a ResourceManager for the application's App_GlobalResources
' folder. Every static accessor goes through GetInstance and returns Nothing or a type default
' when that instance could not be built. String lookups go through GetInternalResourceValue, which
' asks a BasePage for the value, first in the resx named by the ApplicationName setting and then
' in the manager's base name. Typed lookups query the ResourceManager first and then the ASP.NET
' global resource class "BaseClasses". Message helpers fill named placeholders by passing
' alternating name and value arguments.
Imports System.Globalization
Imports System.Resources

Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports BaseClasses.Data

Namespace Resources

''' <summary>
'''   Provides access to localized resources.
''' </summary>
Public NotInheritable Class RU

    ''' <summary>
    '''   Indicates an internal type of message (or resource common to all error messages)
    ''' </summary>
    <Serializable()> _
    Public Enum ErrRes
        ''' <summary>
        ''' GetResourceName prefixes each member name with "Err:" to form the resource key, so
        ''' renaming a member changes the key it looks up. ValidatePredefinedResources checks every
        ''' member.
        ''' </summary>
        InvalidColumnValue

        InvalidColumnValueSize

        RecordMissingPK

        RecordMissingFK

        RecordMissingColumn

        MissingConnectionString

        PKColumnsAssignment

        MustBeNonNegative

        MustBePositive

        MustBeNumeric

        MustBeNumeric_Int

        MustBeTrue

        MustBeFalse

        TableDoesNotAllowNewRecords

        TableDoesNotAllowRecordDeletion

        TableDoesNotAllowRecordUpdate

        InvalidValueForFormattedFvc

        InvalidEnumValueString

        DbConstraintViolated

        DbConstraintViolated_Custom

        DbConstraintViolated_PK

        DbConstraintViolated_PKInUse

        DbConstraintViolated_FK

        DbConstraintViolated_Unique

        DbConstraintViolated_Null

        DbConcurrency

        DbConcurrency_Table

        DbConcurrency_RecordDeleted

        DbConcurrency_RecordDeleted_Table

        InvalidDbOperation_ImplicitConversion

        InvalidDbOperation_ImplicitTruncation

        InvalidRecordId

        UiConcurrency

        UiConcurrency_RecordDeleted

        UiUpdate_InvalidRecordData

        UiUpdate_ContainerFK

        InvalidRecordFK_WrongTable

        InvalidFKValue

        InvalidRecordExpression

        DeleteRecord

        GetRecord

        GetNonUniqueRecord

        ExportRecords

        GetRecords

        CreateRecord

        UpdateRecord

        UpdateFailed

        GetColumnValues

        GetStatistics

        DeleteRecords

        DeleteFailed

        AccessData

        ButtonError

        ValidNonDecimal

        ValidDate

        ValidMonetary

        ValidEmailAddress

        ValidCreditCard

        ValidCreditCardDate

        ValidUrl

        ValidZipCode

        ValidPercentage

        ValidMinLength

        ValidFileName
    End Enum

    ''' <summary>
    '''   Indicates an internal type of message (or resource common to all error messages)
    ''' </summary>
    <Serializable()> _
    Public Enum StdMsg
        ''' <summary>
        ''' Each member name is used unchanged as the resource key. For example, MaskedPasswordText
        ''' looks up "MaskedPasswordText".
        ''' </summary>
        ListItemNoSelectionText

        ListItemNoSelectionText_RadioButtonList

        CategoryFilterInitialText

        CategoryFilterValueOther

        FieldValueFilterNoSelectionText

        MaskedPasswordText

        ContactDbAdministrator

        ValidationSummaryHeaderText

        ContactSystemAdministrator
    End Enum

    ''' <summary>
    '''   Indicates an internal type of message (or resource common to all error messages)
    ''' </summary>
    <Serializable()> _
    Public Enum WrnRes
        ''' <summary>
        ''' GetResourceName prefixes each member name with "Warn:" to form the resource key, so
        ''' NoRecordSelected looks up "Warn:NoRecordSelected".
        ''' </summary>
        NoRecordSelected

        MissingUrlParam

        MissingUrlParam_Int

        MissingUrlParam_Num
    End Enum

    ''' <summary>
    ''' Assigned once by the private constructor and read through RM by every lookup on the single
    ''' instance.
    ''' </summary>
    Private _RM As ResourceManager
    ''' <summary>
    ''' Stays Nothing while construction keeps failing. GetInstance retries on each later call, and
    ''' until it succeeds the accessors return Nothing or defaults.
    ''' </summary>
    Private Shared _Instance As RU = Nothing

    ''' <summary>
    ''' Standard messages have no prefix, so the key is the bare member name.
    ''' </summary>
    Public Shared Function GetResourceName(ByVal key As StdMsg) As String
        Return key.ToString()
    End Function

    ''' <summary>
    ''' ErrRes.DbConcurrency becomes "Err:DbConcurrency".
    ''' </summary>
    Public Shared Function GetResourceName(ByVal key As ErrRes) As String
        Return "Err:" + key.ToString()
    End Function

    ''' <summary>
    ''' WrnRes.MissingUrlParam becomes "Warn:MissingUrlParam".
    ''' </summary>
    Public Shared Function GetResourceName(ByVal key As WrnRes) As String
        Return "Warn:" + key.ToString()
    End Function

    Public ReadOnly Property RM As ResourceManager
        Get
            Return _RM
        End Get
    End Property

    ''' <summary>
    ''' Private, so the only instance is the one GetInstance creates.
    ''' </summary>
    Private Sub New()
        Dim sBaseName As String = "BaseClasses"
        Dim sAppRootPath As String = ""

        ' Outside an HTTP request, or when MapPath or the settings lookup throws, the root falls
        ' back to an empty string instead of failing construction.
        Try
            sAppRootPath = System.Web.HttpContext.Current.Server.MapPath(ApplicationSettings.Current.AppRootPath)
        Catch ex As Exception
            sAppRootPath = ""
        End Try

        ' Adds a trailing backslash so the folder name is appended as a subfolder. "C:\site"
        ' becomes "C:\site\App_GlobalResources", and an empty root becomes "\", giving
        ' "\App_GlobalResources".
        If Not IsNothing(sAppRootPath) AndAlso Not sAppRootPath.EndsWith("\", StringComparison.InvariantCulture) Then
            sAppRootPath += "\"
        End If

        Dim sLangSpecFolder As String = sAppRootPath + "App_GlobalResources"

        ' GetInternalResourceValue later reads RM.BaseName as the fallback resx name, so the base
        ' name chosen here also controls string fallback.
        _RM = ResxResourceManager.Create(sBaseName, sLangSpecFolder, Nothing)
    End Sub

    ''' <summary>
    ''' Uses double-checked locking on the RU type object, so concurrent first calls construct at
    ''' most one instance. Any constructor exception is swallowed, and the caller then gets Nothing.
    ''' </summary>
    Private Shared Function GetInstance() As RU
        If IsNothing(_Instance) Then
            SyncLock GetType(RU)
                Try
                    If IsNothing(_Instance) Then
                        _Instance = New RU()
                    End If
                Catch ex As Exception
                    ' Eat the exception.
                End Try
            End SyncLock
        End If

        Return _Instance
    End Function

    ''' <summary>
    ''' Returns Nothing rather than throwing when the instance cannot be built, so callers must
    ''' check for Nothing.
    ''' </summary>
    Public Shared Function GetResourceManager() As ResourceManager
        Dim rui As RU = GetInstance()
        If IsNothing(rui) Then
            Return Nothing
        Else
            Return rui.RM
        End If
    End Function

    ''' <summary>
    ''' Short alias with identical behaviour.
    ''' </summary>
    Public Shared Function GetRM() As ResourceManager
        Return GetResourceManager()
    End Function

    ''' <summary>
    ''' Validates that predefined resources can be loaded.
    ''' </summary>
    Public Shared Function ValidatePredefinedResources() As String()
        ' Collects the prefixed resource name of each enum member whose lookup returns Nothing or
        ' throws. A missing ErrRes.DbConcurrency entry adds "Err:DbConcurrency", and an empty
        ' array means every member resolved. If the instance cannot be built, every member is
        ' listed.
        Dim invalids As ArrayList = New ArrayList()

        ' The errResources variable is reused for all three enums. Each loop converts its elements
        ' to the matching enum type.
        Dim errResources As Array = [Enum].GetValues(GetType(StdMsg))
        Dim sResource As StdMsg
        For Each sResource In errResources
            Try
                Dim msg As String = GetStdMsg(sResource)
                If IsNothing(msg) Then
                    invalids.Add(GetResourceName(sResource))
                End If
            Catch ex As System.Exception
                invalids.Add(GetResourceName(sResource))
            End Try
        Next

        ' Validating all Error resources
        errResources = [Enum].GetValues(GetType(ErrRes))
        Dim eResource As ErrRes
        For Each eResource In errResources
            Try
                Dim msg As String = GetErrMsg(eResource)
                If IsNothing(msg) Then
                    invalids.Add(GetResourceName(eResource))
                End If
            Catch ex As System.Exception
                invalids.Add(GetResourceName(eResource))
            End Try
        Next

        ' Validating all Warning resources
        errResources = [Enum].GetValues(GetType(WrnRes))
        Dim wResource As WrnRes
        For Each wResource In errResources
            Try
                Dim msg As String = GetWrnMsg(wResource)
                If IsNothing(msg) Then
                    invalids.Add(GetResourceName(wResource))
                End If
            Catch ex As System.Exception
                invalids.Add(GetResourceName(wResource))
            End Try
        Next

        ' ToArray with the String type produces a typed String() that can be cast directly.
        Return CType(invalids.ToArray(GetType(String)), String())
    End Function

    ''' <summary>
    '''   Provides access to standard messages.
    ''' </summary>
    Public Shared Function GetStdMsg(ByVal key As StdMsg) As String
        Return GetString(GetResourceName(key))
    End Function

    ''' <summary>
    '''   Provides access to standard messages.
    ''' </summary>
    Public Shared Function GetStdMsg(ByVal key As StdMsg, ByVal culture As CultureInfo) As String
        Return GetString(GetResourceName(key), culture)
    End Function

    ''' <summary>
    ''' Private: the arguments alternate placeholder name and value. A call with only a key binds to
    ''' the public one-argument overload instead.
    ''' </summary>
    Private Shared Function GetStdMsg(ByVal key As StdMsg, ByVal ParamArray args As Object()) As String
        Return GetStringWithNamedParams(GetResourceName(key), Nothing, args)
    End Function

    ''' <summary>
    '''   Provides access to error resources.
    ''' </summary>
    Public Shared Function GetErrMsg(ByVal key As ErrRes) As String
        Return GetString(GetResourceName(key))
    End Function

    ''' <summary>
    '''   Provides access to error resources.
    ''' </summary>
    Public Shared Function GetErrMsg(ByVal key As ErrRes, ByVal culture As CultureInfo) As String
        Return GetString(GetResourceName(key), culture)
    End Function

    ''' <summary>
    ''' Same name/value pairing as the StdMsg form. The public GetErrMsg_ helpers below are its only
    ''' callers shown.
    ''' </summary>
    Private Shared Function GetErrMsg(ByVal key As ErrRes, ByVal ParamArray args As Object()) As String
        Return GetStringWithNamedParams(GetResourceName(key), Nothing, args)
    End Function

    ''' <summary>
    '''   Provides access to warning resources.
    ''' </summary>
    Public Shared Function GetWrnMsg(ByVal key As WrnRes) As String
        Return GetString(GetResourceName(key))
    End Function

    ''' <summary>
    '''   Provides access to warning resources.
    ''' </summary>
    Public Shared Function GetWrnMsg(ByVal key As WrnRes, ByVal culture As CultureInfo) As String
        Return GetString(GetResourceName(key), culture)
    End Function

    ''' <summary>
    ''' Same name/value pairing, used by the GetWrnMsg_ helpers.
    ''' </summary>
    Private Shared Function GetWrnMsg(ByVal key As WrnRes, ByVal ParamArray args As Object()) As String
        Return GetStringWithNamedParams(GetResourceName(key), Nothing, args)
    End Function

    Public Shared Function GetErrMsg_InvalidEnumValueString(ByVal enumType As Type) As String
        ' Passes the single pair ("Type", enum type name) to fill the named placeholder of the
        ' InvalidEnumValueString text.
        Return GetErrMsg(ErrRes.InvalidEnumValueString, "Type", enumType.ToString())
    End Function

    Public Shared Function GetErrMsg_InvalidFKValue(ByVal key As ForeignKey) As String
        ' The key's ToString text fills the "Key" placeholder.
        Return GetErrMsg(ErrRes.InvalidFKValue, "Key", key.ToString())
    End Function

    Public Shared Function GetErrMsg_InvalidColumnValue(ByVal column As BaseColumn) As String
        ' Uses the column's Name. The String overload below is for callers that only have a name.
        Return GetErrMsg(ErrRes.InvalidColumnValue, "Column", column.Name)
    End Function

    Public Shared Function GetErrMsg_InvalidColumnValue(ByVal columnName As String) As String
        Return GetErrMsg(ErrRes.InvalidColumnValue, "Column", columnName)
    End Function

    Public Shared Function GetErrMsg_InvalidColumnSize(ByVal column As BaseColumn, ByVal size As Integer) As String
        ' Passes two pairs. A column "Title" with size 50 sends ("Column", "Title", "CharNumber",
        ' "50").
        Return GetErrMsg(ErrRes.InvalidColumnValueSize, "Column", column.Name, "CharNumber", size.ToString())
    End Function

    Public Shared Function GetErrMsg_TableDoesNotAllowNewRecords(ByVal t As TableDefinition) As String
        ' The table definition's Name fills the "Table" placeholder. The deletion and update
        ' variants below follow the same pattern.
        Return GetErrMsg(ErrRes.TableDoesNotAllowNewRecords, "Table", t.Name)
    End Function

    Public Shared Function GetErrMsg_TableDoesNotAllowRecordDeletion(ByVal t As TableDefinition) As String
        Return GetErrMsg(ErrRes.TableDoesNotAllowRecordDeletion, "Table", t.Name)
    End Function

    Public Shared Function GetErrMsg_TableDoesNotAllowRecordUpdate(ByVal t As TableDefinition) As String
        Return GetErrMsg(ErrRes.TableDoesNotAllowRecordUpdate, "Table", t.Name)
    End Function

    Public Shared Function GetErrMsg_MissingConnectionString(ByVal connectionName As String) As String
        ' The connection name fills the "ConnectionName" placeholder.
        Return GetErrMsg(ErrRes.MissingConnectionString, "ConnectionName", connectionName)
    End Function

    Public Shared Function GetErrMsg_RecordMissingFK(ByVal keyName As String) As String
        Return GetErrMsg(ErrRes.RecordMissingFK, "Key", keyName)
    End Function

    Public Shared Function GetErrMsg_RecordMissingColumn(ByVal columnName As String) As String
        Return GetErrMsg(ErrRes.RecordMissingColumn, "Column", columnName)
    End Function

    Public Shared Function GetErrMsg_InvalidRecordExpression(ByVal s As String) As String
        ' The raw expression text is inserted unchanged as "Expression".
        Return GetErrMsg(ErrRes.InvalidRecordExpression, "Expression", s)
    End Function

    Public Shared Function GetErrMsg_InvalidRecordId(ByVal s As String) As String
        ' The raw id text fills the "ID" placeholder.
        Return GetErrMsg(ErrRes.InvalidRecordId, "ID", s)
    End Function

    Public Shared Function GetErrMsg_DbConcurrency_Table(ByVal tableName As String) As String
        ' Table-specific concurrency message, keyed by the table name string.
        Return GetErrMsg(ErrRes.DbConcurrency_Table, "Table", tableName)
    End Function

    Public Shared Function GetErrMsg_DbConcurrency_RecordDeleted_Table(ByVal tableName As String) As String
        Return GetErrMsg(ErrRes.DbConcurrency_RecordDeleted_Table, "Table", tableName)
    End Function

    Public Shared Function GetErrMsg_InvalidValueForFormattedFvc(ByVal valueString As String, ByVal valueFormat As String) As String
        ' Two pairs, filling both the value text and the format it failed to match.
        Return GetErrMsg(ErrRes.InvalidValueForFormattedFvc, "ValueString", valueString, "ValueFormat", valueFormat)
    End Function

    Public Shared Function GetWrnMsg_MissingUrlParam(ByVal paramName As String) As String
        ' The Int and Num variants below pass the same "ParamName" pair to different warning keys.
        Return GetWrnMsg(WrnRes.MissingUrlParam, "ParamName", paramName)
    End Function

    Public Shared Function GetWrnMsg_MissingUrlParam_Int(ByVal paramName As String) As String
        Return GetWrnMsg(WrnRes.MissingUrlParam_Int, "ParamName", paramName)
    End Function

    Public Shared Function GetWrnMsg_MissingUrlParam_Num(ByVal paramName As String) As String
        Return GetWrnMsg(WrnRes.MissingUrlParam_Num, "ParamName", paramName)
    End Function

    Public Shared Function GetString(ByVal name As String, ByVal ParamArray args As Object()) As String
        ' The cast to CultureInfo makes overload resolution pick the culture overload, so Nothing
        ' is not taken as one of the format arguments.
        Return GetString(name, CType(Nothing, CultureInfo), args)
    End Function

    ''' <summary>
    ''' Uses positional {0}-style formatting, unlike GetStringWithNamedParams. With no args the raw
    ''' text is returned. With args, a missing resource leaves format as Nothing, which
    ''' String.Format rejects with ArgumentNullException.
    ''' </summary>
    Public Shared Function GetString(ByVal name As String, ByVal culture As CultureInfo, ByVal ParamArray args As Object()) As String
        Dim ui As RU = GetInstance()
        If IsNothing(ui) Then
            Return Nothing
        End If

        Dim format As String = GetString(name, culture)

        If Not IsNothing(args) AndAlso args.Length > 0 Then
            Return String.Format(format, args)
        End If

        Return format
    End Function

    Public Shared Function GetString(ByVal name As String) As String
        ' The cast routes Nothing to the culture overload instead of the ParamArray overload.
        Return GetString(name, CType(Nothing, CultureInfo))
    End Function

    Public Shared Function GetString(ByVal name As String, ByVal culture As CultureInfo) As String
        Dim ui As RU = GetInstance()
        If IsNothing(ui) Then
            Return Nothing
        End If

        Dim retValue As String = Nothing
        ' Without a culture the thread's current UI culture is used as it is.
        If IsNothing(culture) Then
            retValue = GetInternalResourceValue(name, ui)
        Else
            ' The lookup reads the current UI culture, so it is set to the requested one for the
            ' duration of the call and then put back.
            Dim previousCulture As CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            Try
                System.Threading.Thread.CurrentThread.CurrentUICulture = culture
                retValue = GetInternalResourceValue(name, ui)
            Finally
                System.Threading.Thread.CurrentThread.CurrentUICulture = previousCulture
            End Try
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' Arguments alternate name and value, so an odd count throws before any formatting. With no
    ''' args the unformatted resource text is returned.
    ''' </summary>
    Public Shared Function GetStringWithNamedParams(ByVal name As String, ByVal culture As CultureInfo, ByVal ParamArray args As Object()) As String
        Dim ui As RU = GetInstance()
        If IsNothing(ui) Then
            Return Nothing
        End If

        Dim format As String = GetString(name, culture)

        If Not IsNothing(args) AndAlso args.Length > 0 Then
            ' Reorders RESX format strings which contain named parameters
            If args.Length Mod 2 <> 0 Then
                Throw New ArgumentOutOfRangeException("args", "args.Length Mod 2 <> 0")
            End If

            Dim newFormat As String
            ' "/" is floating division, but the length is already known to be even, so 4 arguments
            ' give exactly 2 slots.
            Dim keys As New ArrayList(CInt(args.Length / 2))
            Dim values As New ArrayList(CInt(args.Length / 2))

            ' ("Column", "Title", "CharNumber", "50") splits into keys ["Column", "CharNumber"]
            ' and values ["Title", "50"]. Names are trimmed and values are kept as objects.
            For i As Integer = 0 To args.Length - 1 Step 2
                keys.Add(Trim(CType(args(i), String)))
                values.Add(args(i + 1))
            Next

            ' The names are passed in pair order together with the format text and two flags.
            newFormat = StringUtils.ReplaceNamedFormatSpecifiers(format, True, True, CType(keys.ToArray(GetType(String)), String()))

            ' The values list shares the key order, so value i corresponds to the name at position
            ' i.
            Return String.Format(newFormat, values.ToArray())
        End If

        Return format
    End Function

    ''' <summary>
    ''' Only RM.BaseName is read from rui. A new BasePage is created on every call, and it does the
    ''' actual resx reads.
    ''' </summary>
    Private Shared Function GetInternalResourceValue(ByVal name As String, ByVal rui As RU) As String

        Dim resxFileName As String = ApplicationSettings.Current.GetAppSetting(ApplicationSettings.ConfigurationKey.ApplicationName)
        Dim basePage As New BaseClasses.Web.UI.BasePage()
        Dim retValue As String = basePage.GetResxValue(resxFileName, name)
        ' In Visual Basic, comparing a string with "=" to Nothing is also true for an empty
        ' string. An empty value in the application resx therefore also falls back to the default
        ' file.
        If retValue = Nothing Then
            Dim DefaultResxFileName As String = rui.RM.BaseName.ToString()
            retValue = basePage.GetResxValue(DefaultResxFileName, name)
        End If

        Return retValue
    End Function

    Public Shared Function GetBoolean(ByVal name As String) As Boolean
        Return GetBoolean(name, Nothing)
    End Function

    ''' <summary>
    ''' ResourceManager.GetObject with a Nothing culture uses the current UI culture. Only a value
    ''' that is already a Boolean is accepted: a stored string "true", a missing entry, or a failed
    ''' global lookup all give False.
    ''' </summary>
    Public Shared Function GetBoolean(ByVal name As String, ByVal culture As CultureInfo) As Boolean
        Dim retValue As Boolean = False

        Dim ui As RU = GetInstance()
        If Not IsNothing(ui) Then
            Dim oValue As Object = ui.RM.GetObject(name, culture)

            If oValue Is Nothing Then
                Try
                    ' The fallback reads the ASP.NET global resource class "BaseClasses".
                    ' Exceptions, such as those raised outside a web application, are ignored and
                    ' leave the value Nothing.
                    oValue = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
                Catch
                End Try
            End If

            If TypeOf (oValue) Is Boolean Then
                retValue = CType(oValue, Boolean)
            End If
        End If

        Return retValue
    End Function

    Public Shared Function GetChar(ByVal name As String) As Char
        Return GetChar(name, Nothing)
    End Function

    Public Shared Function GetChar(ByVal name As String, ByVal culture As CultureInfo) As Char
        ' ChrW(0) is the result when the value is missing or is not a Char.
        Dim retValue As Char = ChrW(0)

        Dim ui As RU = GetInstance()
        If Not IsNothing(ui) Then
            Dim oValue As Object = ui.RM.GetObject(name, culture)

            If oValue Is Nothing Then
                Try
                    oValue = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
                Catch
                End Try
            End If

            If TypeOf (oValue) Is Char Then
                retValue = CType(oValue, Char)
            End If
        End If

        Return retValue
    End Function

    Public Shared Function GetByte(ByVal name As String) As Byte
        Return GetByte(name, Nothing)
    End Function

    Public Shared Function GetByte(ByVal name As String, ByVal culture As CultureInfo) As Byte
        ' Only an exact Byte is accepted. A boxed Integer 5 still returns 0.
        Dim retValue As Byte = 0

        Dim ui As RU = GetInstance()
        If Not IsNothing(ui) Then
            Dim oValue As Object = ui.RM.GetObject(name, culture)

            If oValue Is Nothing Then
                Try
                    oValue = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
                Catch
                End Try
            End If

            If TypeOf (oValue) Is Byte Then
                retValue = CType(oValue, Byte)
            End If
        End If

        Return retValue
    End Function

    Public Shared Function GetShort(ByVal name As String) As Short
        Return GetShort(name, Nothing)
    End Function

    Public Shared Function GetShort(ByVal name As String, ByVal culture As CultureInfo) As Short
        ' Only an exact Short is accepted. Other numeric types yield 0 rather than being
        ' converted.
        Dim retValue As Short = 0

        Dim ui As RU = GetInstance()
        If Not IsNothing(ui) Then
            Dim oValue As Object = ui.RM.GetObject(name, culture)

            If oValue Is Nothing Then
                Try
                    oValue = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
                Catch
                End Try
            End If

            If TypeOf (oValue) Is Short Then
                retValue = CType(oValue, Short)
            End If
        End If

        Return retValue
    End Function

    Public Shared Function GetInt(ByVal name As String) As Integer
        Return GetInt(name, Nothing)
    End Function

    Public Shared Function GetInt(ByVal name As String, ByVal culture As CultureInfo) As Integer
        ' Only an exact Integer is accepted. A Long or Short resource yields 0, as do missing
        ' entries.
        Dim retValue As Integer = 0

        Dim ui As RU = GetInstance()
        If Not IsNothing(ui) Then
            Dim oValue As Object = ui.RM.GetObject(name, culture)

            If oValue Is Nothing Then
                Try
                    oValue = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
                Catch
                End Try
            End If

            If TypeOf (oValue) Is Integer Then
                retValue = CType(oValue, Integer)
            End If
        End If

        Return retValue
    End Function

    Public Shared Function GetLong(ByVal name As String) As Long
        Return GetLong(name, Nothing)
    End Function

    Public Shared Function GetLong(ByVal name As String, ByVal culture As CultureInfo) As Long
        ' Only an exact Long is accepted. A stored Integer is not widened and gives 0.
        Dim retValue As Long = 0

        Dim ui As RU = GetInstance()
        If Not IsNothing(ui) Then
            Dim oValue As Object = ui.RM.GetObject(name, culture)

            If oValue Is Nothing Then
                Try
                    oValue = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
                Catch
                End Try
            End If

            If TypeOf (oValue) Is Long Then
                retValue = CType(oValue, Long)
            End If
        End If

        Return retValue
    End Function

    Public Shared Function GetFloat(ByVal name As String) As Single
        Return GetFloat(name, Nothing)
    End Function

    Public Shared Function GetFloat(ByVal name As String, ByVal culture As CultureInfo) As Single
        ' Only an exact Single is accepted. A stored Double gives 0.
        Dim retValue As Single = 0

        Dim ui As RU = GetInstance()
        If Not IsNothing(ui) Then
            Dim oValue As Object = ui.RM.GetObject(name, culture)

            If oValue Is Nothing Then
                Try
                    oValue = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
                Catch
                End Try
            End If

            If TypeOf (oValue) Is Single Then
                retValue = CType(oValue, Single)
            End If
        End If

        Return retValue
    End Function

    Public Shared Function GetDouble(ByVal name As String) As Double
        Return GetDouble(name, Nothing)
    End Function

    Public Shared Function GetDouble(ByVal name As String, ByVal culture As CultureInfo) As Double
        ' Only an exact Double is accepted. Missing or differently typed values give 0.
        Dim retValue As Double = 0

        Dim ui As RU = GetInstance()
        If Not IsNothing(ui) Then
            Dim oValue As Object = ui.RM.GetObject(name, culture)

            If oValue Is Nothing Then
                Try
                    oValue = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
                Catch
                End Try
            End If
            If TypeOf (oValue) Is Double Then
                retValue = CType(oValue, Double)
            End If
        End If

        Return retValue
    End Function

    Public Shared Function GetObject(ByVal name As String) As Object
        Return GetObject(name, Nothing)
    End Function

    ''' <summary>
    ''' Same two-step lookup as the typed getters, but with no type filter. It returns Nothing when
    ''' the instance is missing or neither source has the name.
    ''' </summary>
    Public Shared Function GetObject(ByVal name As String, ByVal culture As CultureInfo) As Object
        Dim ui As RU = GetInstance()
        If IsNothing(ui) Then
            Return Nothing
        End If

        Dim value As Object = ui.RM.GetObject(name, culture)

        If value Is Nothing Then
            Try
                value = System.Web.HttpContext.GetGlobalResourceObject("BaseClasses", name, culture)
            Catch
            End Try
        End If

        Return value
    End Function

End Class

End Namespace
