Option Explicit On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web.UI.WebControls
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.Xml
Imports System.Runtime.CompilerServices
Imports System.IO
Imports System.Globalization

Imports BaseClasses.Data.SqlProvider
Imports BaseClasses.Data

Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Definition
Imports GalvaVik.DesignerUI.TableProperties
Imports GalvaVik.DesignerUI.TableProperties.TablePropertiesPage
Imports GalvaVik.Designer.SchemaManagement.XmlTableDefinition
Imports System.Runtime.InteropServices

Imports System.Threading
Imports XmlTableDefinition = GalvaVik.Designer.SchemaManagement.XmlTableDefinition

Namespace DesignerUI.Dialogs
Partial Friend Class FieldPropertiesDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Per-instance references used by the instance helpers; the shared methods work on the my*
    ''' fields further down instead.
    ''' </summary>
    Private _tableInfo As TableSchemaManager
    Private _schema As XmlTableDefinition
    Private _column As ColumnDefinition
    Friend Shared _keysInfo As ArrayList
    Private _scmgr As SchemaManager
    ''' <summary>
    ''' The _previous* Yes/No flags hold the last value written for each checkbox-like property;
    ''' _previousTrimSpacesSet in particular is rewritten after every path in this class that
    ''' recomputes TrimSpaces.
    ''' </summary>
    Public Shared _previousRequiredSet As Boolean
    Public Shared _previousVPKSet As Boolean
    Public Shared _previousTrimSpacesSet As Boolean
    Private Const DefaultMaxLength As Integer = 0
    ''' <summary>
    ''' Shared working state for the dialog. MyInitialize fills these from TablePropertiesPage,
    ''' SaveProperties replaces mySchema and myColumn with the currently linked definitions, and the
    ''' change handlers and UpdateVFKDisplay read them, so they describe whichever column was
    ''' initialised last.
    ''' </summary>
    Public Shared myFieldProperties As TableProperties.FieldProperties
    Public Shared mySchema As XmlTableDefinition
    Public Shared myColumn As ColumnDefinition
    Public Shared myTableInfo As TableSchemaManager
    Public Shared myKeysInfo As ArrayList
    Public Shared myScmgr As SchemaManager
    Public Shadows Shared owner As System.Windows.Forms.Form
    Friend Shared myFK As TabUtils.FKInfo
    ''' <summary>
    ''' Baseline strings captured at the end of MyInitialize; TrimSpaces_CheckedChanged compares the
    ''' validation type against this baseline to decide whether a pending type change has to be
    ''' applied first.
    ''' </summary>
    Public Shared _previousValidationType As String = ""
    Public Shared _previousDBSquenece As String = ""
    Public Shared _previousExcludeFromPage As String = ""
    Friend Const WIDTH_MULTIPLIER As Decimal = 1D
    ''' <summary>
    ''' While True, VirtualPrimaryKey_CheckedChanged and TrimSpaces_CheckedChanged return at once
    ''' and UpdateVFKDisplay skips recomputing TrimSpaces, which lets callers set properties without
    ''' triggering the follow-up logic.
    ''' </summary>
    Public Shared _ignoreNotifications As Boolean = False
    Friend Shared PreviousKeysInfo As New ArrayList()
    Friend Shared previousVFKs As New ArrayList()
    Friend Shared DFKA As String = ""

    ''' <summary>
    ''' The parameterised constructors all funnel into DoNew and differ only in which of tableInfo,
    ''' showForeignKeys and schemaManager they supply; this one passes no table schema manager.
    ''' </summary>
    Friend Sub New(ByVal databaseConnectionName As String, ByVal tableName As String, ByVal uniqueFieldName As String, Optional ByVal showForeignKeys As Boolean = True)

        DoNew(databaseConnectionName, tableName, uniqueFieldName, Nothing, showForeignKeys)

    End Sub

    ''' <summary>
    ''' Same as the first constructor but hands a caller-owned TableSchemaManager to DoNew by
    ''' reference.
    ''' </summary>
    Friend Sub New(ByVal databaseConnectionName As String, ByVal tableName As String, ByVal uniqueFieldName As String, ByRef tableInfo As TableSchemaManager,
                   Optional ByVal showForeignKeys As Boolean = True)

        DoNew(databaseConnectionName, tableName, uniqueFieldName, tableInfo, showForeignKeys)

    End Sub

    ''' <summary>
    ''' Always shows foreign keys and additionally passes a SchemaManager, which is the only
    ''' constructor that supplies one.
    ''' </summary>
    Friend Sub New(ByVal databaseConnectionName As String, ByVal tableName As String, ByVal uniqueFieldName As String, _
                   ByRef tableinfo As TableSchemaManager, ByVal schemaManager As SchemaManager)

        DoNew(databaseConnectionName, tableName, uniqueFieldName, tableinfo, True, schemaManager)

    End Sub

    Friend Sub New()
    End Sub

    Friend Sub DoNew(ByVal databaseConnectionName As String,
                     ByVal tableName As String, ByVal uniqueFieldName As String, ByRef tableInfo As TableSchemaManager, ByVal showForeignKeys As Boolean,
                     Optional ByVal schemaManager As SchemaManager = Nothing)

    End Sub

    ''' <summary>
    ''' Returns the preview text shown for one format choice. The result is empty when the format
    ''' does not apply to the column, a sample rendered in the chosen format for known format codes,
    ''' the default sample with " (default)" appended for the empty format, and "Custom:" followed
    ''' by the format for any code this method does not know.
    ''' </summary>
    Friend Shared Function GetFormatSample(ByVal formatString As String, ByVal validationType As String, ByVal col As ColumnDefinition, ByVal length As Long, ByVal isDisplayFormat As Boolean) As String

        ' isDisplayFormat picks which applicability rule is used, so the same format string can
        ' produce a sample for display and nothing for storage, or the reverse.
        If isDisplayFormat Then
            If Not Designer.Designer.DoesDisplayFormatApply(col) Then
                Return ""
            End If
        ElseIf Not Designer.Designer.DoesStorageFormatApply(col) Then
            Return ""
        End If

        ' Validation type names are matched exactly and case-sensitively; a type not listed here
        ' falls through to the Custom: result at the end of the method.
        Select Case validationType
            Case "Binary", "Image", "File", "ID", "User ID", "Workflow ID"
                Return ""

            Case "Boolean"
                If formatString = "" Then
                    Return "Yes,No (default)"
                End If
                Return formatString

            Case "Currency", "Number", "Latitude", "Longitude"
                ' TinyInt columns get the three-digit sample 123.45 and "123" instead of 1234.56
                ' and "1234", so the preview stays within a tiny integer's range.
                Dim sampleValue As Decimal = 1234.56D
                Dim sampleNumber As String = "1234"
                Dim dbType As System.Data.OleDb.OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)
                If dbType = System.Data.OleDb.OleDbType.TinyInt Then
                    sampleValue = 123.45D
                    sampleNumber = "123"
                End If
                ' Formats other than these three leave the inner Select and reach the final
                ' return, so for example "0.00" yields "Custom:0.00".
                Select Case formatString
                    Case "C"
                        ' The "C" format uses the current thread culture, so the currency symbol
                        ' depends on the culture set by TurnOnCurrentCulture in the calling
                        ' PopulateFormat.
                        Return sampleValue.ToString("C")
                    Case "#####"
                        If dbType = System.Data.OleDb.OleDbType.TinyInt Then
                            sampleNumber = "123"
                        End If
                        Return sampleNumber
                    ' For the empty (default) format, Currency previews as culture currency while
                    ' Number, Latitude and Longitude preview as the plain "1234" sample.
                    Case ""
                        If validationType = "Currency" Then
                            Return sampleValue.ToString("C") & " (default)"
                        End If
                        Return sampleNumber & " (default)"
                End Select

            Case "Percentage"
                ' Percentage samples are fixed strings rather than formatted numbers, so only
                ' these three codes are recognised; the default value code used by PopulateFormat
                ' is never passed here, only the empty string is.
                Select Case formatString
                    Case "0\%"
                        Return "12%"
                    Case "####0.0\%"
                        Return "12.3%"
                    Case "####0.0#\%"
                        Return "12.34%"
                    Case ""
                        Return "12% (default)"
                End Select

            Case "Credit Card Number"
                ' Without an explicit format the display side shows a masked number while the
                ' storage side shows all sixteen digits, mirroring the different defaults
                ' PopulateFormat stores for the two sides.
                Select Case formatString
                    Case "####-####-####-####"
                        Return "1234-5678-9012-3456"
                    Case "################"
                        Return "1234567890123456"
                    Case "XXXXXXXXXXXX####"
                        Return "XXXXXXXXXXXX3456"
                    Case ""
                        If isDisplayFormat Then
                            Return "XXXX-XXXX-XXXX-3456 (default)"
                        End If
                        Return "1234567890123456 (default)"
                End Select

            ' These types have no format choices, so the preview is always empty whatever the
            ' format string.
            Case "Country", "Email", "Password", "Web Url"
                Return ""

            Case "String", "Very Large String"
                Select Case formatString
                    Case "(###) ###-####"
                        Return "(408) 555-1212"
                    Case "###-##-####"
                        Return "123-45-6789"
                    Case "####-####-####-####"
                        Return "1234-5678-9012-3456"
                    Case "XXXX-XXXX-XXXX-####"
                        Return "XXXX-XXXX-XXXX-3456"
                    Case "################"
                        Return "1234567890123456"
                    Case "XXXXXXXXXXXX####"
                        Return "XXXXXXXXXXXX3456"
                    Case "#####-####"
                        Return "94043-1234"
                    Case "#####"
                        Return "94043"
                    ' Unlike most other types, the empty format for strings returns an empty
                    ' preview with no " (default)" label.
                    Case ""
                        Return ""
                End Select

            Case "Unique Identifier"
                ' The samples mirror the B, N and P Guid format specifiers; the empty format shows
                ' the hyphenated form that the "D" default code produces.
                Select Case formatString
                    Case "B"
                        Return "{01234567-89ab-cdef-0123-456789abcdef}"
                    Case "N"
                        Return "0123456789abcdef0123456789abcdef"
                    Case "P"
                        Return "(01234567-89ab-cdef-0123-456789abcdef)"
                    Case ""
                        Return "01234567-89ab-cdef-0123-456789abcdef (default)"
                End Select

            Case "USA Phone Number"
                Select Case formatString
                    Case "###-###-####"
                        Return "408-555-1212"
                    Case ""
                        Return "(408) 555-1212 (default)"
                End Select

            Case "USA State"
                Select Case formatString
                    Case "s"
                        Return "CA"
                    Case ""
                        Return "California (default)"
                End Select

            Case "USA Zip Code"
                Return ""

            Case "Credit Card Date"
                ' The preview is produced by formatting a fixed sample DateTime, so any custom
                ' pattern yields a real preview and this branch never reaches the Custom:
                ' fallback; a malformed pattern would raise a FormatException from ToString.
                Dim sampleDate As New DateTime(2012, 7, 31, 14, 45, 10)
                Dim defaultSuffix As String = ""
                If formatString = "" Then
                    defaultSuffix = " (default)"
                    formatString = "MM/yyyy"
                End If
                Dim sampleText As String = sampleDate.ToString(formatString)
                Return sampleText & defaultSuffix

            Case "Date"
                Dim sampleDate As New DateTime(2012, 7, 31, 14, 45, 10)
                Dim defaultSuffix As String = ""
                ' An empty format is first turned into "d", so the comparison below marks it as
                ' the default.
                If formatString = "" Then
                    formatString = "d"
                End If
                Dim compareResult As Integer = -1
                ' The comparison is case-sensitive, so choosing "d" explicitly also shows "
                ' (default)" while "D" does not.
                compareResult = String.Compare(formatString, BaseClasses.Utils.StringUtils.InvariantLCase("d"), False, CultureInfo.InvariantCulture)
                If compareResult = 0 Then
                    defaultSuffix = " (default)"
                End If
                Dim sampleText As String = sampleDate.ToString(formatString)
                Return sampleText & defaultSuffix
        End Select

        ' Reached by unknown validation types and by unrecognised codes inside the Number,
        ' Percentage, Credit Card Number, String, Unique Identifier, USA Phone Number and USA
        ' State branches.
        Return "Custom:" & formatString

    End Function

    ''' <summary>
    ''' Fills a WinForms ComboBox with ListItem entries for the given validation type, each pairing
    ''' a preview from GetFormatSample with its format code, then reselects the combo's previous
    ''' value. Layout is suspended and the designer culture switched on for the duration, and both
    ''' are undone in the Finally block even if population fails.
    ''' </summary>
    Friend Shared Sub PopulateFormat(ByRef combobox As System.Windows.Forms.ComboBox, ByVal validationType As String, ByVal col As ColumnDefinition, ByVal defaultAsEmptyString As Boolean, ByVal isDisplayFormat As Boolean)

        Dim lengthSet As String = col.LengthSet
        ' The culture is captured before TurnOnCurrentCulture changes it, so the Finally block can
        ' put the caller's culture back.
        Dim savedCulture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim savedType As String
        Dim length As Long
        Dim defaultValue As String
        Dim defaultText As String
        Dim currentValue As String
        Dim found As Boolean
        Dim item As ListItem
        Dim culture As CultureInfo
        Dim shortDatePattern As String

        Try
            TurnOnCurrentCulture()
            combobox.SuspendLayout()

            ' col.Type is temporarily set to the proposed validation type so the applicability
            ' check judges the type being offered rather than the column's stored type, then
            ' restored straight after.
            savedType = col.Type
            col.Type = validationType
            If isDisplayFormat Then
                combobox.Enabled = Designer.Designer.DoesDisplayFormatApply(col)
            Else
                combobox.Enabled = Designer.Designer.DoesStorageFormatApply(col)
            End If
            col.Type = savedType

            ' An empty length set gives 100; otherwise the set is parsed as a decimal and rounded
            ' to a whole number, so "10.2" gives 10, and text that does not parse also gives 100.
            length = 0
            If lengthSet = "" Then
                length = 100
            Else
                Try
                    length = Convert.ToInt64(Decimal.Parse(lengthSet))
                Catch ex As Exception
                    length = 100
                End Try
            End If

            ' Sorting is on while the type-specific entries and the default entry are added, so
            ' they appear alphabetically by preview text.
            combobox.Items.Clear()
            combobox.Sorted = True

            ' A disabled combo is left empty; only an enabled one gets items and a reselected
            ' value.
            If combobox.Enabled Then
                ' The typed text is the fallback; a selected item's Value (the format code, not
                ' the preview) takes precedence so matching below compares codes.
                currentValue = combobox.Text
                defaultText = ""
                defaultValue = ""
                If Not IsNothing(combobox.SelectedItem) Then
                    currentValue = CStr(combobox.SelectedItem.Value.Trim())
                End If

                ' Each branch adds the non-default alternatives and sets defaultText from the
                ' empty-format sample; defaultValue stays empty when defaultAsEmptyString is True,
                ' so the default entry then stores an empty code.
                Select Case validationType
                    ' Types with no format still run the common tail below, ending with an empty
                    ' default entry and a <Custom Format> entry.
                    Case "Binary", "Image", "File", "ID", "User ID", "Workflow ID"

                    Case "Boolean"
                        combobox.Items.Add(New ListItem(GetFormatSample("Y,N", validationType, col, length, isDisplayFormat), "Y,N"))
                        combobox.Items.Add(New ListItem(GetFormatSample("True,False", validationType, col, length, isDisplayFormat), "True,False"))
                        combobox.Items.Add(New ListItem(GetFormatSample("T,F", validationType, col, length, isDisplayFormat), "T,F"))
                        combobox.Items.Add(New ListItem(GetFormatSample("1,0", validationType, col, length, isDisplayFormat), "1,0"))
                        combobox.Items.Add(New ListItem(GetFormatSample("Positive,Negative", validationType, col, length, isDisplayFormat), "Positive,Negative"))
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        If Not defaultAsEmptyString Then
                            defaultValue = "Yes,No"
                        End If

                    Case "Currency", "Number", "Latitude", "Longitude"
                        ' Only Currency offers an alternative; Number, Latitude and Longitude get
                        ' just the default entry and <Custom Format>.
                        If validationType = "Currency" Then
                            combobox.Items.Add(New ListItem(GetFormatSample("#####", validationType, col, length, isDisplayFormat), "#####"))
                        End If
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        If Not defaultAsEmptyString Then
                            If validationType = "Currency" Then
                                defaultValue = "C"
                            Else
                                defaultValue = "#####"
                            End If
                        End If

                    Case "Percentage"
                        combobox.Items.Add(New ListItem(GetFormatSample("####0.0\%", validationType, col, length, isDisplayFormat), "####0.0\%"))
                        combobox.Items.Add(New ListItem(GetFormatSample("####0.0#\%", validationType, col, length, isDisplayFormat), "####0.0#\%"))
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        If Not defaultAsEmptyString Then
                            defaultValue = "0.##########\%"
                        End If

                    Case "Credit Card Number"
                        ' Display formats offer masked and unmasked layouts, storage only the
                        ' dashed one, and the two sides store different default codes.
                        If isDisplayFormat Then
                            combobox.Items.Add(New ListItem(GetFormatSample("####-####-####-####", validationType, col, length, isDisplayFormat), "####-####-####-####"))
                            combobox.Items.Add(New ListItem(GetFormatSample("################", validationType, col, length, isDisplayFormat), "################"))
                            combobox.Items.Add(New ListItem(GetFormatSample("XXXXXXXXXXXX####", validationType, col, length, isDisplayFormat), "XXXXXXXXXXXX####"))
                            defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                            If Not defaultAsEmptyString Then
                                defaultValue = "XXXX-XXXX-XXXX-####"
                            End If
                        Else
                            combobox.Items.Add(New ListItem(GetFormatSample("####-####-####-####", validationType, col, length, isDisplayFormat), "####-####-####-####"))
                            defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                            If Not defaultAsEmptyString Then
                                defaultValue = "################"
                            End If
                        End If

                    Case "Country", "Email", "Password", "Web Url"

                    ' Strings never get a default code, so the default entry's value is empty even
                    ' when defaultAsEmptyString is False.
                    Case "String", "Very Large String"
                        combobox.Items.Add(New ListItem(GetFormatSample("###-##-####", validationType, col, length, isDisplayFormat), "###-##-####"))
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)

                    Case "Unique Identifier"
                        combobox.Items.Add(New ListItem(GetFormatSample("B", validationType, col, length, isDisplayFormat), "B"))
                        combobox.Items.Add(New ListItem(GetFormatSample("N", validationType, col, length, isDisplayFormat), "N"))
                        combobox.Items.Add(New ListItem(GetFormatSample("P", validationType, col, length, isDisplayFormat), "P"))
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        If Not defaultAsEmptyString Then
                            defaultValue = "D"
                        End If

                    Case "USA Phone Number"

                    ' The listed option uses lowercase "s" while the default stores uppercase "S",
                    ' so the two entries carry distinct codes.
                    Case "USA State"
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        combobox.Items.Add(New ListItem(GetFormatSample("s", validationType, col, length, isDisplayFormat), "s"))
                        If Not defaultAsEmptyString Then
                            defaultValue = "S"
                        End If

                    Case "USA Zip Code"

                    Case "Credit Card Date"
                        combobox.Items.Add(New ListItem(GetFormatSample("Y", validationType, col, length, isDisplayFormat), "Y"))
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        If Not defaultAsEmptyString Then
                            defaultValue = "MM/yyyy"
                        End If

                    Case "Date"
                        ' The culture's short date pattern is offered with four-digit years
                        ' shortened, for example "M/d/yyyy" becomes "M/d/yy"; a pattern without
                        ' "yyyy" is offered unchanged and an empty one is skipped.
                        culture = Thread.CurrentThread.CurrentCulture
                        shortDatePattern = ""
                        If Not IsNothing(culture) Then
                            shortDatePattern = culture.DateTimeFormat.ShortDatePattern
                        End If
                        combobox.Items.Add(New ListItem(GetFormatSample("MM/yyyy", validationType, col, length, isDisplayFormat), "MM/yyyy"))
                        If shortDatePattern <> "" Then
                            shortDatePattern = shortDatePattern.Replace("yyyy", "yy")
                            combobox.Items.Add(New ListItem(GetFormatSample(shortDatePattern, validationType, col, length, isDisplayFormat), shortDatePattern))
                        End If
                        combobox.Items.Add(New ListItem(GetFormatSample("D", validationType, col, length, isDisplayFormat), "D"))
                        combobox.Items.Add(New ListItem(GetFormatSample("f", validationType, col, length, isDisplayFormat), "f"))
                        combobox.Items.Add(New ListItem(GetFormatSample("F", validationType, col, length, isDisplayFormat), "F"))
                        combobox.Items.Add(New ListItem(GetFormatSample("dd-MMM-yy", validationType, col, length, isDisplayFormat), "dd-MMM-yy"))
                        combobox.Items.Add(New ListItem(GetFormatSample("dd-MMM-yyyy", validationType, col, length, isDisplayFormat), "dd-MMM-yyyy"))
                        combobox.Items.Add(New ListItem(GetFormatSample("g", validationType, col, length, isDisplayFormat), "g"))
                        combobox.Items.Add(New ListItem(GetFormatSample("G", validationType, col, length, isDisplayFormat), "G"))
                        combobox.Items.Add(New ListItem(GetFormatSample("M", validationType, col, length, isDisplayFormat), "M"))
                        combobox.Items.Add(New ListItem(GetFormatSample("R", validationType, col, length, isDisplayFormat), "R"))
                        combobox.Items.Add(New ListItem(GetFormatSample("t", validationType, col, length, isDisplayFormat), "t"))
                        combobox.Items.Add(New ListItem(GetFormatSample("T", validationType, col, length, isDisplayFormat), "T"))
                        combobox.Items.Add(New ListItem(GetFormatSample("u", validationType, col, length, isDisplayFormat), "u"))
                        combobox.Items.Add(New ListItem(GetFormatSample("y", validationType, col, length, isDisplayFormat), "y"))
                        combobox.Items.Add(New ListItem(GetFormatSample("dddd, MMMM dd yyyy", validationType, col, length, isDisplayFormat), "dddd, MMMM dd yyyy"))
                        combobox.Items.Add(New ListItem(GetFormatSample("MMMM dd, yyyy", validationType, col, length, isDisplayFormat), "MMMM dd, yyyy"))
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        If Not defaultAsEmptyString Then
                            defaultValue = "d"
                        End If
                End Select

                ' The default entry is added while sorting is still on, so it lands in
                ' alphabetical position among the alternatives.
                combobox.Items.Add(New ListItem(defaultText, defaultValue))
                ' Turning sorting off does not reorder existing items, but it makes <Custom
                ' Format> stay at the end of the list.
                combobox.Sorted = False

                ' Credit Card Number gets no <Custom Format> entry, so only the listed layouts can
                ' be chosen from the list.
                If validationType <> "Credit Card Number" Then
                    combobox.Items.Add(New ListItem("<Custom Format>", "<Custom Format>"))
                End If

                ' A matching code selects its entry and locks the combo to DropDownList; otherwise
                ' the combo becomes an editable DropDown showing the previous text, so a custom
                ' format survives repopulation.
                found = False
                For Each item In combobox.Items
                    If item.Value = currentValue Then
                        combobox.DropDownStyle = ComboBoxStyle.DropDownList
                        combobox.SelectedItem = item
                        combobox.Text = item.Text
                        found = True
                        Exit For
                    End If
                Next

                If Not found Then
                    combobox.DropDownStyle = ComboBoxStyle.DropDown
                    combobox.Text = currentValue
                End If
            End If
        Finally
            ' ResumeLayout pairs with the SuspendLayout at the top, and a failure while restoring
            ' the culture is swallowed so it cannot replace an exception already in flight.
            combobox.ResumeLayout()
            Try
                Thread.CurrentThread.CurrentCulture = savedCulture
            Catch ex As Exception
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Property-grid counterpart of the combo overload: it builds the same entries into arrayList,
    ''' sets the shared DisplayFormat_ReadOnly or StorageFormat_ReadOnly flag instead of enabling a
    ''' control, and returns the text the grid should show.
    ''' </summary>
    Friend Shared Function PopulateFormat(ByRef val As String, ByRef arrayList As ArrayList, ByVal validationType As String, ByVal col As ColumnDefinition, ByVal defaultAsEmptyString As Boolean, ByVal isDisplayFormat As Boolean) As String

        Dim lengthSet As String = col.LengthSet
        Dim savedCulture As CultureInfo
        Dim result As String
        Dim selectedText As String = ""
        savedCulture = Thread.CurrentThread.CurrentCulture
        Dim savedType As String
        Dim defaultValue As String
        Dim defaultText As String
        Dim currentValue As String
        Dim found As Boolean
        Dim item As ListItem
        Dim length As Long
        Dim culture As CultureInfo
        Dim shortDatePattern As String

        Try
            TurnOnCurrentCulture()

            savedType = col.Type
            col.Type = validationType
            If isDisplayFormat Then
                ' These shared read-only flags are read later by MyInitialize and
                ' SaveDataFromScreen to decide whether the format is loaded and saved at all.
                TableProperties.FieldProperties.DisplayFormat_ReadOnly = Not Designer.Designer.DoesDisplayFormatApply(col)
            Else
                TableProperties.FieldProperties.StorageFormat_ReadOnly = Not Designer.Designer.DoesStorageFormatApply(col)
            End If
            col.Type = savedType

            ' Same length rule as the combo overload: 100 for an empty or unparseable set,
            ' otherwise the rounded decimal value.
            length = 0
            If lengthSet = "" Then
                length = 100
            Else
                Try
                    length = Convert.ToInt64(Decimal.Parse(lengthSet))
                Catch ex As Exception
                    length = 100
                End Try
            End If

            ' arrayList is passed by reference, so a Nothing list is replaced here and the
            ' caller's shared list field receives the new instance.
            If arrayList Is Nothing Then
                arrayList = New ArrayList()
            End If
            arrayList.Clear()

            ' currentValue starts empty, so the search below returns the first entry whose code is
            ' empty; with defaultAsEmptyString True that is the default entry, giving for example
            ' "12% (default)" for Percentage.
            currentValue = ""
            defaultText = ""
            defaultValue = ""

            Select Case validationType
                Case "Binary", "Image", "File", "ID", "User ID", "Workflow ID"

                Case "Boolean"
                    arrayList.Add(New ListItem(GetFormatSample("Y,N", validationType, col, length, isDisplayFormat), "Y,N"))
                    arrayList.Add(New ListItem(GetFormatSample("True,False", validationType, col, length, isDisplayFormat), "True,False"))
                    arrayList.Add(New ListItem(GetFormatSample("T,F", validationType, col, length, isDisplayFormat), "T,F"))
                    arrayList.Add(New ListItem(GetFormatSample("1,0", validationType, col, length, isDisplayFormat), "1,0"))
                    arrayList.Add(New ListItem(GetFormatSample("Positive,Negative", validationType, col, length, isDisplayFormat), "Positive,Negative"))
                    defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                    If Not defaultAsEmptyString Then
                        defaultValue = "Yes,No"
                    End If

                Case "Currency", "Number", "Latitude", "Longitude"
                    If validationType = "Currency" Then
                        arrayList.Add(New ListItem(GetFormatSample("#####", validationType, col, length, isDisplayFormat), "#####"))
                    End If
                    defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                    If Not defaultAsEmptyString Then
                        If validationType = "Currency" Then
                            defaultValue = "C"
                        Else
                            defaultValue = "#####"
                        End If
                    End If

                Case "Percentage"
                    arrayList.Add(New ListItem(GetFormatSample("####0.0\%", validationType, col, length, isDisplayFormat), "####0.0\%"))
                    arrayList.Add(New ListItem(GetFormatSample("####0.0#\%", validationType, col, length, isDisplayFormat), "####0.0#\%"))
                    defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                    If Not defaultAsEmptyString Then
                        defaultValue = "0.##########\%"
                    End If

                Case "Credit Card Number"
                    If isDisplayFormat Then
                        arrayList.Add(New ListItem(GetFormatSample("####-####-####-####", validationType, col, length, isDisplayFormat), "####-####-####-####"))
                        arrayList.Add(New ListItem(GetFormatSample("################", validationType, col, length, isDisplayFormat), "################"))
                        arrayList.Add(New ListItem(GetFormatSample("XXXXXXXXXXXX####", validationType, col, length, isDisplayFormat), "XXXXXXXXXXXX####"))
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        If Not defaultAsEmptyString Then
                            defaultValue = "XXXX-XXXX-XXXX-####"
                        End If
                    Else
                        arrayList.Add(New ListItem(GetFormatSample("####-####-####-####", validationType, col, length, isDisplayFormat), "####-####-####-####"))
                        defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                        If Not defaultAsEmptyString Then
                            defaultValue = "################"
                        End If
                    End If

                Case "Country", "Email", "Password", "Web Url"

                Case "String", "Very Large String"
                    arrayList.Add(New ListItem(GetFormatSample("###-##-####", validationType, col, length, isDisplayFormat), "###-##-####"))
                    defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)

                Case "Unique Identifier"
                    arrayList.Add(New ListItem(GetFormatSample("B", validationType, col, length, isDisplayFormat), "B"))
                    arrayList.Add(New ListItem(GetFormatSample("N", validationType, col, length, isDisplayFormat), "N"))
                    arrayList.Add(New ListItem(GetFormatSample("P", validationType, col, length, isDisplayFormat), "P"))
                    defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                    If Not defaultAsEmptyString Then
                        defaultValue = "D"
                    End If

                Case "USA Phone Number"

                Case "USA State"
                    defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                    arrayList.Add(New ListItem(GetFormatSample("s", validationType, col, length, isDisplayFormat), "s"))
                    If Not defaultAsEmptyString Then
                        defaultValue = "S"
                    End If

                Case "USA Zip Code"

                Case "Credit Card Date"
                    arrayList.Add(New ListItem(GetFormatSample("Y", validationType, col, length, isDisplayFormat), "Y"))
                    defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                    If Not defaultAsEmptyString Then
                        defaultValue = "MM/yyyy"
                    End If

                Case "Date"
                    culture = Thread.CurrentThread.CurrentCulture
                    shortDatePattern = ""
                    If Not IsNothing(culture) Then
                        shortDatePattern = culture.DateTimeFormat.ShortDatePattern
                    End If
                    arrayList.Add(New ListItem(GetFormatSample("MM/yyyy", validationType, col, length, isDisplayFormat), "MM/yyyy"))
                    If shortDatePattern <> "" Then
                        shortDatePattern = shortDatePattern.Replace("yyyy", "yy")
                        arrayList.Add(New ListItem(GetFormatSample(shortDatePattern, validationType, col, length, isDisplayFormat), shortDatePattern))
                    End If
                    arrayList.Add(New ListItem(GetFormatSample("D", validationType, col, length, isDisplayFormat), "D"))
                    arrayList.Add(New ListItem(GetFormatSample("f", validationType, col, length, isDisplayFormat), "f"))
                    arrayList.Add(New ListItem(GetFormatSample("F", validationType, col, length, isDisplayFormat), "F"))
                    arrayList.Add(New ListItem(GetFormatSample("dd-MMM-yy", validationType, col, length, isDisplayFormat), "dd-MMM-yy"))
                    arrayList.Add(New ListItem(GetFormatSample("dd-MMM-yyyy", validationType, col, length, isDisplayFormat), "dd-MMM-yyyy"))
                    arrayList.Add(New ListItem(GetFormatSample("g", validationType, col, length, isDisplayFormat), "g"))
                    arrayList.Add(New ListItem(GetFormatSample("G", validationType, col, length, isDisplayFormat), "G"))
                    arrayList.Add(New ListItem(GetFormatSample("M", validationType, col, length, isDisplayFormat), "M"))
                    arrayList.Add(New ListItem(GetFormatSample("R", validationType, col, length, isDisplayFormat), "R"))
                    arrayList.Add(New ListItem(GetFormatSample("t", validationType, col, length, isDisplayFormat), "t"))
                    arrayList.Add(New ListItem(GetFormatSample("T", validationType, col, length, isDisplayFormat), "T"))
                    arrayList.Add(New ListItem(GetFormatSample("u", validationType, col, length, isDisplayFormat), "u"))
                    arrayList.Add(New ListItem(GetFormatSample("y", validationType, col, length, isDisplayFormat), "y"))
                    arrayList.Add(New ListItem(GetFormatSample("dddd, MMMM dd yyyy", validationType, col, length, isDisplayFormat), "dddd, MMMM dd yyyy"))
                    arrayList.Add(New ListItem(GetFormatSample("MMMM dd, yyyy", validationType, col, length, isDisplayFormat), "MMMM dd, yyyy"))
                    defaultText = GetFormatSample("", validationType, col, length, isDisplayFormat)
                    If Not defaultAsEmptyString Then
                        defaultValue = "d"
                    End If
            End Select

            ' Nothing here sorts, so the default entry is inserted at index 0 and the rest keep
            ' insertion order, with <Custom Format> last.
            arrayList.Insert(0, New ListItem(defaultText, defaultValue))

            If validationType <> "Credit Card Number" Then
                arrayList.Add(New ListItem("<Custom Format>", "<Custom Format>"))
            End If

            found = False
            For Each item In arrayList
                If item.Value = currentValue Then
                    selectedText = item.Text
                    found = True
                    Exit For
                End If
            Next

            If Not found Then
                selectedText = currentValue
            End If

            ' When the format does not apply the grid shows nothing, whatever entry matched.
            If isDisplayFormat Then
                If TableProperties.FieldProperties.DisplayFormat_ReadOnly Then
                    selectedText = ""
                End If
            ElseIf TableProperties.FieldProperties.StorageFormat_ReadOnly Then
                selectedText = ""
            End If

            result = selectedText
        Finally
            ' Only the culture needs restoring here; this overload touches no control layout.
            Try
                Thread.CurrentThread.CurrentCulture = savedCulture
            Catch ex As Exception
            End Try
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Rebuilds the shared validation type list from the types Designer allows for the column,
    ''' sorted in place before copying, and seeds ValidationType with the raw type code;
    ''' MyInitialize then swaps that code for its display text.
    ''' </summary>
    Friend Shared Sub PopulateValidationType(ByRef fieldProperties As TableProperties.FieldProperties, ByRef column As ColumnDefinition)

        Dim designerInstance As New Designer.Designer()
        Dim pair As Designer.OptionValuePair
        Dim allowedTypes As ArrayList = designerInstance.GetAllowedTypes(column)
        TableProperties.FieldProperties.validationTypeArrayList = New ArrayList()
        If allowedTypes IsNot Nothing Then
            allowedTypes.Sort()
        End If
        For Each pair In allowedTypes
            TableProperties.FieldProperties.validationTypeArrayList.Add(New ListItem(pair.display, pair.value))
        Next
        fieldProperties.ValidationType = column.Type

    End Sub

    ''' <summary>
    ''' Builds the shared case conversion list for the column's type and keeps the current choice
    ''' when its display text is still offered; when no choice is set, the first offered entry
    ''' becomes the value.
    ''' </summary>
    Friend Shared Sub PopulateCaseConversion(ByRef fieldProperties As TableProperties.FieldProperties, ByVal column As ColumnDefinition)

        Dim pair As Designer.OptionValuePair
        Dim caseFunctions As ArrayList
        Dim currentCase As String = ""
        If fieldProperties.CaseConversion IsNot Nothing Then
            currentCase = fieldProperties.CaseConversion.ToString().Trim()
        End If
        ' The offered functions depend on the column's stored type, so changing the validation
        ' type changes which case conversions are listed.
        caseFunctions = Designer.Designer.getSelectCaseFunction(column.Type)
        TableProperties.FieldProperties.caseConversionArrayList = New ArrayList()
        Dim caseItem As ListItem
        For Each pair In caseFunctions
            caseItem = New ListItem(pair.display, pair.value)
            TableProperties.FieldProperties.caseConversionArrayList.Add(caseItem)
            If pair.display = currentCase Then
                fieldProperties.CaseConversion = caseItem.ToString()
            End If
        Next
        If TableProperties.FieldProperties.caseConversionArrayList.Count > 0 And fieldProperties.CaseConversion = "" Then
            fieldProperties.CaseConversion = TableProperties.FieldProperties.caseConversionArrayList(0).ToString()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the virtual foreign key panel and the shared DisplayForeignKeyAs candidate lists
    ''' for the current column. The first row added always has no key and serves as the entry row;
    ''' each virtual key on this table that includes the column adds one more row and appends its
    ''' text to VirtualForegionKeys through ForeignKeysChanged.
    ''' </summary>
    Friend Shared Sub UpdateVFKDisplay(ByRef key As TabUtils.FKInfo, ByRef column As ColumnDefinition, ByRef schema As XmlTableDefinition, ByVal scmgr1 As SchemaManager, ByRef keysInfo As ArrayList, Optional ByVal selectedItemText As String = Nothing, Optional ByVal draw As Boolean = False)

        Dim fieldInfo As TabUtils.FKFieldInfo = Nothing
        Dim controlCount As Integer
        Dim fieldProps As TableProperties.FieldProperties
        Dim isKeyField As Boolean
        Dim nameItem As ListItem
        Dim columnName As String
        Dim primaryKeyText As String
        Dim keyRow As TablePropertiesKeysRowForeignRow
        Dim selectedText As String
        Dim selectedNameItem As ListItem
        Dim fkInfo As TabUtils.FKInfo
        Dim keys() As TabUtils.FKInfo
        Dim index As Integer
        Dim fieldInfos() As TabUtils.FKFieldInfo
        Dim connectionName As String
        Dim targetTable As XmlTableDefinition
        Dim targetColumns() As ColumnDefinition
        Dim firstItem As ListItem
        Dim columnCodeName As String
        Dim tableCodeName As String

        ' With draw True a fresh panel replaces the old one, so controls parented to the previous
        ' panel are left behind with it.
        If draw Then
            pnlVirtualForeignKeys = New System.Windows.Forms.Panel()
            pnlVirtualForeignKeys.SuspendLayout()
            pnlVirtualForeignKeys.AutoScroll = True
            pnlVirtualForeignKeys.Location = New System.Drawing.Point(8, 9)
            pnlVirtualForeignKeys.Name = "pnlVirtualForeignKeys"
            pnlVirtualForeignKeys.Size = New System.Drawing.Size(400, 80)
            pnlVirtualForeignKeys.TabIndex = 15
            pnlVirtualForeignKeys.Anchor = AnchorStyles.Left Or AnchorStyles.Right
            pnlVirtualForeignKeys.ResumeLayout()
        End If

        ' The count taken before clearing is compared with the rebuilt count at the end to decide
        ' whether TrimSpaces is recalculated.
        controlCount = pnlVirtualForeignKeys.Controls.Count
        fieldProps = myFieldProperties
        selectedText = ""
        If fieldProps.DisplayForeignKeyAs IsNot Nothing Then
            selectedText = fieldProps.DisplayForeignKeyAs.ToString()
        End If
        ' An explicit selectedItemText, even an empty one, overrides the stored
        ' DisplayForeignKeyAs when looking for the selected candidate.
        If Not IsNothing(selectedItemText) Then
            selectedText = selectedItemText
        End If
        selectedNameItem = Nothing

        pnlVirtualForeignKeys.Controls.Clear()
        If TableProperties.FieldProperties.displayForegionKeyAsArrayList IsNot Nothing Then
            TableProperties.FieldProperties.displayForegionKeyAsArrayList.Clear()
        End If
        ' VirtualForegionKeys is cleared so the ForeignKeysChanged calls below rebuild it from the
        ' rows actually added.
        fieldProps.VirtualForegionKeys = ""
        TableProperties.FieldProperties.displayForegionKeyAsArrayList = New ArrayList()
        TableProperties.FieldProperties.displayForegionKeyAsTableList = New ArrayList()
        isKeyField = False

        keyRow = New TablePropertiesKeysRowForeignRow(myKeysInfo, myColumn, Nothing, Nothing, schema, scmgr1, True, Nothing)
        ' Called with no key and no field, ForeignKeysChanged leaves VirtualForegionKeys
        ' unchanged, so the entry row contributes no text.
        ForeignKeysChanged(Nothing, Nothing, myFieldProperties)
        keyRow.Dock = DockStyle.Top
        keyRow.Parent = pnlVirtualForeignKeys

        If myKeysInfo.Count > 0 Then
            keys = CType(myKeysInfo.ToArray(GetType(TabUtils.FKInfo)), TabUtils.FKInfo())
            index = 0
            ' Keys are walked from last to first, which fixes the order in which their rows are
            ' parented to the panel.
            For index = keys.Length - 1 To 0 Step -1
                fkInfo = keys(index)
                fieldInfos = CType(fkInfo.TargetUniqueFieldNames.ToArray(GetType(TabUtils.FKFieldInfo)), TabUtils.FKFieldInfo())
                isKeyField = False
                ' A key counts only when it belongs to this schema's table and one of its field
                ' entries not marked for deletion names the column by display or unique name.
                If fkInfo.TableName = schema.TableName Then
                    For Each fieldInfo In fieldInfos
                        If Not fieldInfo.Delete Then
                            If fieldInfo.UniqueFieldName = myColumn.DisplayName OrElse fieldInfo.UniqueFieldName = myColumn.UniqueName Then
                                isKeyField = True
                                Exit For
                            End If
                        End If
                    Next
                End If

                If isKeyField Then
                    ' Only virtual keys get a panel row; physical keys still contribute display
                    ' candidates below.
                    If fkInfo.Virtual Then
                        keyRow = New TablePropertiesKeysRowForeignRow(myKeysInfo, myColumn, fkInfo, fieldInfo, mySchema, myScmgr, True, Nothing)
                        ForeignKeysChanged(fkInfo, fieldInfo, myFieldProperties)
                        keyRow.Parent = pnlVirtualForeignKeys
                        keyRow.Dock = DockStyle.Top
                    End If

                    connectionName = schema.ConnectionName
                    ' The target table's connection is found by matching linked tables
                    ' case-insensitively on both name and owner; without a match the schema's own
                    ' connection is kept.
                    For Each linkedTable As XmlTableDefinition In TablePropertiesPage.scmgr.GetCurrentlyLinkedTableDefinitions(False)
                        If BaseClasses.Utils.StringUtils.InvariantUCase(linkedTable.TableName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(fkInfo.TargetTableName)) And BaseClasses.Utils.StringUtils.InvariantUCase(linkedTable.Owner).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(fkInfo.TargetTableOwner)) Then
                            connectionName = linkedTable.ConnectionName
                            Exit For
                        End If
                    Next

                    ' Lookup by name alone is tried first, then by name with the resolved
                    ' connection.
                    targetTable = TablePropertiesPage.scmgr.GetCurrentlyLinkedTableDefinition(fkInfo.TargetTableName)
                    If targetTable Is Nothing Then
                        targetTable = TablePropertiesPage.scmgr.GetCurrentlyLinkedTableDefinition(fkInfo.TargetTableName, connectionName, Nothing)
                    End If

                    If Not TableProperties.FieldProperties.displayForegionKeyAsTableList.Contains(fkInfo.TargetTableName) Then
                        TableProperties.FieldProperties.displayForegionKeyAsTableList.Add(fkInfo.TargetTableName)
                    End If

                    If Not IsNothing(targetTable) Then
                        targetColumns = targetTable.GetColumns
                        For Each targetColumn As ColumnDefinition In targetColumns
                            If Not IsNothing(fkInfo.TargetTableOwner) AndAlso fkInfo.TargetTableOwner.Length > 0 Then
                                columnName = targetColumn.UniqueName
                            Else
                                columnName = targetColumn.UniqueName
                            End If
                            ' Candidate display columns are offered only for single-field keys;
                            ' each candidate's text is the target column's unique name and its
                            ' value the target table name.
                            If fkInfo.TargetUniqueFieldNames.Count = 1 Then
                                nameItem = New ListItem(columnName, fkInfo.TargetTableName)
                                TableProperties.FieldProperties.displayForegionKeyAsArrayList.Add(nameItem)
                                If selectedText = columnName Then
                                    selectedNameItem = nameItem
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If

        ' When DisplayForeignKeyAs is set but empty and there is more than one candidate, it
        ' defaults to the first candidate written as table code name, a dot, and column code name.
        If fieldProps.DisplayForeignKeyAs IsNot Nothing AndAlso fieldProps.DisplayForeignKeyAs.ToString().Length <= 0 AndAlso TableProperties.FieldProperties.displayForegionKeyAsArrayList IsNot Nothing AndAlso TableProperties.FieldProperties.displayForegionKeyAsArrayList.Count > 1 Then
            firstItem = CType(TableProperties.FieldProperties.displayForegionKeyAsArrayList(0), ListItem)
            If firstItem.Text.Length > 0 Then
                tableCodeName = Designer.NamingPolicy.GetTableName(firstItem.Value)
                columnCodeName = Designer.NamingPolicy.GetColumnCodeName(firstItem.Value, firstItem.Text)
                fieldProps.DisplayForeignKeyAs = tableCodeName & "." & columnCodeName
            End If
        End If

        ' Yes only when the table has a primary key that is not virtual and this column is part of
        ' it.
        primaryKeyText = TablePropertiesDisplay.Yesify(schema.HasPrimayKey() AndAlso Not schema.IsPrimaryKeyVirtual() AndAlso myColumn.PrimaryKey)

        ' Unless exactly one row was added since the previous draw, TrimSpaces becomes Yes only
        ' when the column is not a key of any kind and the panel holds no virtual key rows; for
        ' example a redraw that keeps one row gives 1 + 1 against 1, so it is recalculated.
        If controlCount + 1 <> pnlVirtualForeignKeys.Controls.Count AndAlso Not _ignoreNotifications AndAlso Not TableProperties.FieldProperties.TrimSpaces_ReadOnly Then
            fieldProps.TrimSpaces = TablePropertiesDisplay.Yesify(Not ((myColumn.PrimaryKey AndAlso Not myColumn.VirtualPrimayKey) OrElse ConvertYesNoToBoolean(primaryKeyText) OrElse myColumn.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count <> 0 OrElse pnlVirtualForeignKeys.Controls.Count > 1))
            _previousTrimSpacesSet = ConvertYesNoToBoolean(fieldProps.TrimSpaces)
        End If
        _previousTrimSpacesSet = ConvertYesNoToBoolean(fieldProps.TrimSpaces)

    End Sub

    ''' <summary>
    ''' Appends "table display text.target field" for one key field to the comma-separated
    ''' VirtualForegionKeys, starting the list when it is empty and skipping text the list already
    ''' contains, e.g. "" then "A.X" then "A.X,B.Y".
    ''' </summary>
    Friend Shared Sub ForeignKeysChanged(ByRef fk As TabUtils.FKInfo, ByRef fki As TabUtils.FKFieldInfo, ByRef fieldProperties As TableProperties.FieldProperties)

        ' With both arguments Nothing the condition is False and nothing is appended, which is how
        ' UpdateVFKDisplay adds its entry row without text.
        If Not (IsNothing(fk) And IsNothing(fki)) Then
            Dim keyText As String
            Dim tableDisplayText As String = Designer.TableNamingManager.GetSchemaAndTableDisplayText(fk.TargetTableName, False)
            keyText = tableDisplayText & "." & fki.TargetUniqueFieldName
            If fieldProperties.VirtualForegionKeys.Trim().Equals("") Then
                fieldProperties.VirtualForegionKeys = tableDisplayText & "." & fki.TargetUniqueFieldName
            Else
                If Not fieldProperties.VirtualForegionKeys.Trim().Contains(keyText) Then
                    fieldProperties.VirtualForegionKeys &= ","
                    fieldProperties.VirtualForegionKeys &= keyText
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the virtual foreign key editor for the node selected in the main tree. Returns Nothing
    ''' when there is no main window, tree or selected node, or when the key dialog is not
    ''' confirmed; returns an empty string after a dialog was shown and the properties were saved.
    ''' </summary>
    Friend Shared Function IntializeVirtualForeignKeysDialog() As String

        Dim column As ColumnDefinition
        Dim connectionName As String
        Dim fieldName As String
        Dim noSelection As Boolean
        Dim keysInfo As ArrayList
        Dim mainWindow As Main.MainForm
        Dim isConnectionValid As Boolean
        Dim schema As XmlTableDefinition
        Dim schemaMgr As SchemaManager = Nothing
        noSelection = False
        mainWindow = Main.MainForm.Instance
        Dim node As DesignerTreeNode
        schema = Nothing

        If IsNothing(mainWindow) Then
            noSelection = True
            Return Nothing
        End If
        If IsNothing(mainWindow.objTreeView) Then
            noSelection = True
            Return Nothing
        End If

        schemaMgr = Designer.SchemaManagement.Common.SchemaMgr
        node = Nothing
        If mainWindow.objTreeView.CurrentSelectedNode Is Nothing Then
            noSelection = True
        Else
            node = CType(mainWindow.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            Select Case node.NodeType
                Case DesignerTreeNode.TreeNodeType.DatabaseQuery, DesignerTreeNode.TreeNodeType.DatabaseTable, DesignerTreeNode.TreeNodeType.DatabaseField, DesignerTreeNode.TreeNodeType.DatabaseView
                Case Else
                    noSelection = True
            End Select
        End If

        If node Is Nothing Then
            Return Nothing
        End If

        fieldName = ""
        If node.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
            ' Status suffixes are stripped from a field node's text, so "Price (changed)" becomes
            ' "Price".
            fieldName = node.Text.Replace("(added)", "").Replace("(deleted)", "").Replace("(renamed)", "").Replace("(changed)", "").Trim()
        End If

        Dim tableText As String = node.Text
        If node.NodeType = DesignerTreeNode.TreeNodeType.DatabaseField Then
            ' For a field node the table name comes from its parent node; for table, view and
            ' query nodes the node text itself is used.
            tableText = node.Parent.Text
        End If

        ' The node's Tag carries the connection name; a Tag that is not set becomes an empty name.
        connectionName = CStr(node.Tag)
        If IsNothing(connectionName) Then
            connectionName = ""
        End If

        isConnectionValid = Designer.SchemaLookup.VerifyConnection(connectionName, Nothing, False, False)

        schema = TablePropertiesPage.currentSchema
        column = TablePropertiesPage.currentColumn
        keysInfo = TablePropertiesPage.currentKeysInfo

        ' More than one control means at least one virtual key row besides the entry row, so the
        ' list panel is shown directly and the result saved.
        If pnlVirtualForeignKeys.Controls.Count > 1 Then
            Dim keysPanel As New VirtualForeignKeyPanel(pnlVirtualForeignKeys)
            keysPanel.Text = "Virtual Foreign Keys for " & tableText & "." & fieldName
            keysPanel.ShowDialog()
            SaveProperties(myFieldProperties)
            WorkAreaManager.SetDisplayTablePropertiesArea(True, True)
            Return ""
        End If

        ' With only the entry row, the create dialog is shown first; on OK the panel is redrawn
        ' with the new key before the list panel opens and the properties are saved.
        If pnlVirtualForeignKeys.Controls.Count = 1 Then
            Dim tableUniqueName As String = Designer.TableNamingManager.GetTableUniqueName(connectionName, "", Designer.TableNamingManager.GetSchemaAndTableName(node))
            Dim dialogInfo As New VFKDialogInfo(myKeysInfo, Nothing, Nothing, connectionName, tableUniqueName, schema.Owner, column.UniqueName, fieldName)
            Dim keyDialog As New VirtualForeignKeyDialog(dialogInfo)
            keyDialog.ShowDialog()
            If keyDialog.DialogResult = System.Windows.Forms.DialogResult.OK Then
                UpdateVFKDisplay(Nothing, myColumn, mySchema, myScmgr, myKeysInfo, Nothing, True)
                Dim keysPanel As New VirtualForeignKeyPanel(pnlVirtualForeignKeys)
                keysPanel.ShowDialog()
                SaveProperties(myFieldProperties)
                WorkAreaManager.SetDisplayTablePropertiesArea(True, True)
                Return ""
            End If
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Computes the longest allowed default value text. Without a display format it takes the
    ''' larger of the computed visible width and 2 plus the integer and decimal places, so "10.2"
    ''' gives max(14, 14) = 14; with a format it is at least 60. An empty length set with a zero
    ''' width gives 8192, and every result is capped at 8192.
    ''' </summary>
    Private Function GetDefaultValueMaxLength(ByRef column As ColumnDefinition) As Long

        Dim maxLength As Long = 0
        If column.Format = "" Then
            maxLength = CLng(Designer.CodeGenerator.ImlUtils.CalculateDefaultVisibleWidth(column))
            Dim lengthFromSet As Long = 2
            If column.LengthSet = "" Then
                If maxLength = 0 Then
                    lengthFromSet = 8192
                End If
            Else
                Dim lengthParts() As String
                lengthParts = column.LengthSet.Split("."c)
                If lengthParts.Length >= 1 Then
                    ' Long.Parse is strict, so a non-numeric part of the length set throws here.
                    lengthFromSet = lengthFromSet + Long.Parse(lengthParts(0))
                    If lengthParts.Length >= 2 Then
                        lengthFromSet = lengthFromSet + Long.Parse(lengthParts(1))
                    End If
                End If
            End If
            maxLength = Math.Max(maxLength, lengthFromSet)
        Else
            maxLength = Math.Max(60, Integer.Parse(Designer.CodeGenerator.ImlUtils.CalculateDefaultVisibleWidth(column)))
        End If

        If maxLength > 8192 Then
            maxLength = 8192
        End If
        Return maxLength

    End Function

    ''' <summary>
    ''' Loads one column into the property-grid model. Only fieldProperties and tableInfo are taken
    ''' from the parameters for the shared state; schema, column, keys and schema manager come from
    ''' TablePropertiesPage, while the column and schema parameters drive the population steps
    ''' below.
    ''' </summary>
    Friend Shared Sub MyInitialize(ByRef column As ColumnDefinition, ByRef fieldProperties As TableProperties.FieldProperties, ByRef schema As XmlTableDefinition, ByRef tableInfo As TableSchemaManager, ByVal scmgr As SchemaManager, ByRef keysInfo As ArrayList)

        myFieldProperties = fieldProperties
        mySchema = TablePropertiesPage.currentSchema
        myColumn = TablePropertiesPage.currentColumn
        myTableInfo = tableInfo
        myKeysInfo = TablePropertiesPage.currentKeysInfo
        myScmgr = TablePropertiesPage.scmgr

        Dim baseColumn As BaseColumn
        Dim caseFunctions As ArrayList
        Dim columnIdentifiers As Hashtable
        Dim supportsEditing As Boolean
        Dim elementIndex As Integer
        Dim found As Boolean

        ' Must run before the loop below, which maps the stored type code to its display text
        ' using the list this call builds.
        PopulateValidationType(fieldProperties, column)

        Dim item As ListItem
        Dim selectedItem As ListItem
        Dim tableDef As BaseClasses.Data.TableDefinition
        Dim loader As Designer.TableDefinitionLoader
        Dim columnCopy As ColumnDefinition
        Dim trimFunctions As ArrayList
        Dim labelText As String
        Dim validationTypeValue As String
        Dim visibleWidth As String
        Dim tableXml As String

        For Each item In TableProperties.FieldProperties.validationTypeArrayList.ToArray()
            If item.Value = column.Type Then
                fieldProperties.ValidationType = item.Text
                Exit For
            End If
        Next

        columnCopy = column
        selectedItem = New ListItem()
        validationTypeValue = ""
        ' The display text is resolved back to its type code; text that is not in the list is used
        ' as the code itself.
        If Not fieldProperties.ValidationType.ToString().Trim().Equals("") Then
            elementIndex = TablePropertiesPage.SearchForElement(TableProperties.FieldProperties.validationTypeArrayList, fieldProperties.ValidationType.ToString().Trim())
            If elementIndex = -1 Then
                validationTypeValue = fieldProperties.ValidationType.ToString().Trim()
            Else
                selectedItem = CType(TableProperties.FieldProperties.validationTypeArrayList(elementIndex), ListItem)
                validationTypeValue = selectedItem.Value
            End If
        End If

        ' Whether the column can be edited at all governs the read-only flags for permitted
        ' values, default value and visible width.
        supportsEditing = DoesColumnSupportEditing(columnCopy, schema)

        ' Permitted values cannot be edited for identity or database-computed columns, for types
        ' where application constraints do not apply, or when the column cannot be edited.
        TableProperties.FieldProperties.PermittedValues_ReadOnly = column.Identity OrElse column.ComputedInDataBase OrElse Not Designer.Designer.DoesDisplayApplicationConstraintApply(validationTypeValue) OrElse Not supportsEditing
        TableProperties.FieldProperties.DefaultValue_ReadOnly = Not supportsEditing
        TableProperties.FieldProperties.TextBoxColumns_ReadOnly = Not (Designer.Designer.DoesVisibleWidthApply(fieldProperties.ValidationType.ToString()) And supportsEditing)

        ' Trim and case settings are read-only whenever the selected type offers no functions of
        ' that kind.
        trimFunctions = Designer.Designer.getSelectTrimFunction(validationTypeValue)
        TableProperties.FieldProperties.TrimSpaces_ReadOnly = trimFunctions.Count <= 0
        caseFunctions = Designer.Designer.getSelectCaseFunction(validationTypeValue)
        TableProperties.FieldProperties.CaseConversion_ReadOnly = caseFunctions.Count <= 0

        fieldProperties.PermittedValues = ""
        fieldProperties.PermittedValues = column.Constraint

        ' A runtime table definition is built from the column's table XML so the naming policy can
        ' supply the code identifier it assigns to this column; the lookup relies on the column's
        ' DisplayName matching an internal name in that definition.
        loader = Designer.CacheUtils.GetTableDefinitionLoader("primary")
        tableXml = column.TableDef.GetXml()
        tableDef = loader.CreateTableDefinitionForUnlinkedTable(tableXml, False, False)
        columnIdentifiers = Designer.NamingPolicy.GetColumnIdentifiers(tableDef)
        baseColumn = tableDef.ColumnList.GetByInternalName(column.DisplayName)
        fieldProperties.FieldCodeName = columnIdentifiers(baseColumn).ToString()

        PopulateCaseConversion(fieldProperties, column)

        ' Both calls pass defaultAsEmptyString True, fill the shared format lists and set the
        ' format read-only flags that the loops below check.
        fieldProperties.DisplayFormat = PopulateFormat(fieldProperties.DisplayFormat.ToString(), TableProperties.FieldProperties.displayFormatArrayList, column.Type, column, True, True)
        fieldProperties.StorageFormat = PopulateFormat(fieldProperties.StorageFormat.ToString(), TableProperties.FieldProperties.storageFormatArrayList, column.Type, column, True, False)

        labelText = ""
        labelText = column.DefaultUiName
        ' "%LANRODEX_DEFAULT%" marks a label derived from the database column name.
        If labelText = "%LANRODEX_DEFAULT%" Then
            labelText = Designer.CommonUtils.ConvertDBNameToUIName(column.UniqueName, True)
        End If
        fieldProperties.LabelText = labelText
        fieldProperties.ExcludeFromPage = column.ExcludeFromPage

        ' The default-width marker is replaced by the computed width so the grid shows a number.
        visibleWidth = column.VisibleWidth
        If visibleWidth = "%LANRODEX_DEFAULT%" Then
            visibleWidth = Designer.CodeGenerator.ImlUtils.CalculateDefaultVisibleWidth(column)
            If IsNothing(visibleWidth) Then
                visibleWidth = ""
            End If
        End If
        ' Types where visible width does not apply show a blank value.
        If Designer.Designer.DoesVisibleWidthApply(column.Type) Then
            fieldProperties.TextBoxColumns = visibleWidth
        Else
            fieldProperties.TextBoxColumns = ""
        End If

        If TableProperties.FieldProperties.TrimSpaces_ReadOnly Then
            fieldProperties.TrimSpaces = ""
        Else
            ' Trimming is on unless the stored column function contains "notrim".
            fieldProperties.TrimSpaces = TablePropertiesDisplay.Yesify(column.ColumnFunction.IndexOf("notrim") < 0)
        End If
        _previousTrimSpacesSet = ConvertYesNoToBoolean(fieldProperties.TrimSpaces)

        If TableProperties.FieldProperties.CaseConversion_ReadOnly Then
            fieldProperties.CaseConversion = ""
        Else
            fieldProperties.CaseConversion = TablePropertiesDisplay.GetCaseConversion(column.ColumnFunction).ToString().Trim()
        End If

        ' Assigning the raw column format here replaces the preview text set by PopulateFormat
        ' above; the loop then swaps it for the matching list label when one exists.
        fieldProperties.DefaultValue = column.DefaultValue
        fieldProperties.DisplayFormat = column.Format

        found = False
        If Not TableProperties.FieldProperties.DisplayFormat_ReadOnly Then
            For Each item In TableProperties.FieldProperties.displayFormatArrayList.ToArray()
                If item.Value = column.Format Then
                    fieldProperties.DisplayFormat = item.Text
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                fieldProperties.DisplayFormat = column.Format
            End If
        End If

        ' The storage format follows the same rule against DBFormat: the matching label when
        ' found, otherwise the raw stored code.
        If Not TableProperties.FieldProperties.StorageFormat_ReadOnly Then
            found = False
            For Each item In TableProperties.FieldProperties.storageFormatArrayList.ToArray()
                If item.Value = column.DBFormat Then
                    fieldProperties.StorageFormat = item.Text
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                fieldProperties.StorageFormat = column.DBFormat
            End If
        End If

        ' Also redraws the virtual foreign key panel, so it runs after every other property is
        ' loaded.
        UpdateDFKA(fieldProperties, schema, column, tableInfo, scmgr)

        ' Baselines recorded last so later change handlers compare against the values just loaded.
        _previousValidationType = column.Type
        _previousDBSquenece = fieldProperties.UseDBSequence.ToString().Trim()
        _previousExcludeFromPage = fieldProperties.ExcludeFromPage.ToString().Trim()

    End Sub

    ''' <summary>
    ''' Looks up the saved runtime column through a new loader, matching the designer column's
    ''' DisplayName against internal names.
    ''' </summary>
    Friend Shared Function GetSavedDataColumn(ByVal tableName As String, ByRef tbfColumn As ColumnDefinition) As BaseColumn

        Dim savedColumn As BaseColumn
        Dim loader As New Designer.TableDefinitionLoader()
        Dim tableDef As BaseClasses.Data.TableDefinition = loader.GetTableDefinition(tableName)
        savedColumn = tableDef.ColumnList.GetByInternalName(tbfColumn.DisplayName)
        Return savedColumn

    End Function

    ''' <summary>
    ''' Checks that the database length set can hold the chosen validation type, showing a warning
    ''' and returning False when it cannot. An empty length set always passes; otherwise the length
    ''' is the rounded decimal value, e.g. "USA Phone Number" needs 14, so a length set of "10"
    ''' fails.
    ''' </summary>
    Public Shared Function ValidateValidationType(ByVal validationType As String, ByVal lengthSet As String) As Boolean

        If lengthSet = "" Then
            Return True
        End If

        Dim maxLength As Long = 0
        Dim requiredLength As Long = 1

        If lengthSet = "" Then
            maxLength = 100
        Else
            Try
                maxLength = Convert.ToInt64(Decimal.Parse(lengthSet))
            Catch ex As Exception
                maxLength = 100
            End Try
        End If

        ' Types without an assignment here keep the required length of 1.
        Select Case validationType
            Case "Binary"
                requiredLength = 1
            Case "Image"
            Case "Boolean"
                requiredLength = 1
            Case "Credit Card Date"
                requiredLength = 4
            Case "Credit Card Number"
                requiredLength = 16
            Case "Country"
                ' The requirement is the length of this literal country name, which is 24
                ' characters.
                requiredLength = "United States of America".Length
            Case "Currency"
                requiredLength = 2
            Case "Date"
                requiredLength = 6
            Case "Email"
                requiredLength = 4
            Case "File"
                requiredLength = 1
            Case "ID"
            Case "Number", "Latitude", "Longitude"
                requiredLength = 1
            Case "Password"
                requiredLength = 1
            Case "Percentage"
                requiredLength = 2
            Case "String"
            Case "Unique Identifier"
                requiredLength = 32
            Case "USA Phone Number"
                requiredLength = 14
            Case "USA State"
                requiredLength = 2
            Case "USA Zip Code"
                requiredLength = 5
            Case "User ID"
            Case "Very Large String"
            Case "Web Url"
                requiredLength = 2
            Case "Workflow ID"
        End Select

        If requiredLength > maxLength Then
            MessageBox.Show("The selected validation type is not valid since the field in the database has a maximum length of " & CStr(maxLength) & " but a length of " & CStr(requiredLength) & " is required for this validation type.  Please select another validation type.", "Invalid Validation Type", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Switches the thread culture to the one named by the "DesignerCulture" session item, scanning
    ''' the specific cultures for an exact name match. When the names already agree, or no specific
    ''' culture has that name, the thread culture is left as it was; callers restore their saved
    ''' culture afterwards.
    ''' </summary>
    Friend Shared Sub TurnOnCurrentCulture()

        If Thread.CurrentThread.CurrentCulture.Name <> CStr(Designer.SessionState.Item("DesignerCulture")) Then
            Dim cultureName As String
            Dim culture As CultureInfo
            Dim cultures() As CultureInfo = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
            cultureName = CStr(Designer.SessionState.Item("DesignerCulture"))
            For Each culture In cultures
                Try
                    If culture.Name = cultureName Then
                        Thread.CurrentThread.CurrentCulture = culture
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes the grid's values into colDef. It first copies every stored property from column and
    ''' the formula and apply settings from TablePropertiesPage.currentColumn, then overlays type,
    ''' visible width, constraint, formats, required, column functions and virtual primary key from
    ''' the grid; when colDef and column are the same object it also rewrites the foreign key
    ''' display settings.
    ''' </summary>
    Friend Shared Sub SaveDataFromScreen(ByRef colDef As ColumnDefinition, ByVal column As ColumnDefinition, ByRef fieldPropertis1 As TableProperties.FieldProperties, ByVal keysInfo As ArrayList, ByVal schema As XmlTableDefinition)

        colDef.DataSource = Designer.XmlDefinition.DataSources.User
        colDef.ColumnFunction = column.ColumnFunction
        colDef.ComputedInDataBase = column.ComputedInDataBase
        colDef.Constraint = column.Constraint
        colDef.DatabaseType = column.DatabaseType
        colDef.DBFormat = column.DBFormat
        colDef.DefaultUiName = column.DefaultUiName
        colDef.DefaultValue = column.DefaultValue
        colDef.DBDefaultValue = column.DBDefaultValue
        colDef.DisplayName = column.DisplayName
        colDef.ForeignKeyColumn = column.ForeignKeyColumn
        colDef.ForeignKeyName = column.ForeignKeyName
        colDef.Format = column.Format
        colDef.Identity = column.Identity
        colDef.Index = column.Index
        colDef.CaseSensitive = column.CaseSensitive
        colDef.Collation = column.Collation
        colDef.FullText = column.FullText
        colDef.InternalName = column.InternalName
        colDef.LengthSet = column.LengthSet
        colDef.NotNull = column.NotNull
        colDef.Permanent = column.Permanent
        colDef.PrimaryKey = column.PrimaryKey
        colDef.ReadOnlyColumn = column.ReadOnlyColumn
        colDef.Required = column.Required
        colDef.TableAliasName = column.TableAliasName
        colDef.TableClassName = column.TableClassName
        colDef.Type = column.Type
        colDef.Unique = column.Unique
        colDef.VirtualPrimayKey(Designer.XmlDefinition.DataSources.UnSpecified) = column.VirtualPrimayKey
        colDef.VisibleWidth = column.VisibleWidth
        ' Type is blanked here and only restored from the validation type list below, so display
        ' text matching no list entry leaves the column with an empty Type.
        colDef.Type = ""

        colDef.ApplyInitializeReadingRecord = TablePropertiesPage.currentColumn.ApplyInitializeReadingRecord
        colDef.ApplyInitializeInsertingRecord = TablePropertiesPage.currentColumn.ApplyInitializeInsertingRecord
        colDef.ApplyInitializeUpdatingRecord = TablePropertiesPage.currentColumn.ApplyInitializeUpdatingRecord
        colDef.ApplyValidateInsertingRecord = TablePropertiesPage.currentColumn.ApplyValidateInsertingRecord
        colDef.ApplyValidateUpdatingRecord = TablePropertiesPage.currentColumn.ApplyValidateUpdatingRecord
        colDef.ApplyLabelText = TablePropertiesPage.currentColumn.ApplyLabelText
        colDef.ApplyDefaultValue = TablePropertiesPage.currentColumn.ApplyDefaultValue
        colDef.ApplyDFKA = TablePropertiesPage.currentColumn.ApplyDFKA
        colDef.InitializeReadingRecordFormula = TablePropertiesPage.currentColumn.InitializeReadingRecordFormula
        colDef.InitializeInsertingRecordFormula = TablePropertiesPage.currentColumn.InitializeInsertingRecordFormula
        colDef.InitializeUpdatingRecordFormula = TablePropertiesPage.currentColumn.InitializeUpdatingRecordFormula
        colDef.ValidateInsertingRecordFormula = TablePropertiesPage.currentColumn.ValidateInsertingRecordFormula
        colDef.ValidateUpdatingRecordFormula = TablePropertiesPage.currentColumn.ValidateUpdatingRecordFormula
        colDef.ExcludeFromPage = TablePropertiesPage.currentColumn.ExcludeFromPage
        colDef.DefaultUiName = TablePropertiesPage.currentColumn.DefaultUiName
        colDef.DefaultValue = TablePropertiesPage.currentColumn.DefaultValue

        Dim visibleWidth As String
        Dim elementIndex As Integer = 0
        Dim columnFunction As String
        Dim item As ListItem

        If Not fieldPropertis1.ValidationType.ToString().Trim().Equals("") Then
            elementIndex = TablePropertiesPage.SearchForElement(TableProperties.FieldProperties.validationTypeArrayList, fieldPropertis1.ValidationType.ToString().Trim())
            If elementIndex <> -1 Then
                item = CType(TableProperties.FieldProperties.validationTypeArrayList(elementIndex), ListItem)
                colDef.Type = item.Value
            End If
        End If

        ' Only digits are kept, e.g. "12 px" becomes "12". A width equal to the computed default
        ' is stored as the "%LANRODEX_DEFAULT%" marker, and blank input always is.
        visibleWidth = BaseClasses.Utils.StringUtils.RemoveInvalidCharsFromString(CType("0123456789", Char()), fieldPropertis1.TextBoxColumns)
        If visibleWidth = Designer.CodeGenerator.ImlUtils.CalculateDefaultVisibleWidth(colDef) Then
            visibleWidth = "%LANRODEX_DEFAULT%"
        End If
        colDef.VisibleWidth = visibleWidth
        If fieldPropertis1.TextBoxColumns.Trim().Equals("") Then
            colDef.VisibleWidth = "%LANRODEX_DEFAULT%"
        End If

        colDef.Constraint = fieldPropertis1.PermittedValues
        colDef.ExcludeFromPage = fieldPropertis1.ExcludeFromPage

        ' Choosing the <Custom Format> entry itself stores an empty format rather than the
        ' placeholder text.
        fieldPropertis1.DisplayFormat = fieldPropertis1.DisplayFormat.ToString().Trim()
        If fieldPropertis1.DisplayFormat.ToString().Trim().Equals("<Custom Format>") Then
            fieldPropertis1.DisplayFormat = ""
        End If
        ' A label found in the list stores its entry's format code; unmatched text is saved as a
        ' literal format and appended to the shared list so later lookups find it.
        If Not TableProperties.FieldProperties.DisplayFormat_ReadOnly Then
            elementIndex = TablePropertiesPage.SearchForElement(TableProperties.FieldProperties.displayFormatArrayList, fieldPropertis1.DisplayFormat.ToString().Trim())
            If elementIndex <> -1 Then
                item = CType(TableProperties.FieldProperties.displayFormatArrayList(elementIndex), ListItem)
                If IsNothing(item) Then
                    colDef.Format = item.Text.Trim()
                    If colDef.Format.StartsWith("<Custom Format>") Then
                        colDef.Format = colDef.Format.Replace("<Custom Format>", "")
                    End If
                Else
                    colDef.Format = item.Value
                End If
            Else
                colDef.Format = fieldPropertis1.DisplayFormat.ToString()
                TableProperties.FieldProperties.displayFormatArrayList.Add(New ListItem(colDef.Format, colDef.Format))
            End If
        End If

        fieldPropertis1.StorageFormat = fieldPropertis1.StorageFormat.ToString().Trim()
        If fieldPropertis1.StorageFormat.ToString().Trim().Equals("<Custom Format>") Then
            fieldPropertis1.StorageFormat = ""
        End If
        ' The storage format follows the same rules as the display format, writing DBFormat and
        ' the storage list.
        If Not TableProperties.FieldProperties.StorageFormat_ReadOnly Then
            elementIndex = TablePropertiesPage.SearchForElement(TableProperties.FieldProperties.storageFormatArrayList, fieldPropertis1.StorageFormat.ToString().Trim())
            If elementIndex <> -1 Then
                item = CType(TableProperties.FieldProperties.storageFormatArrayList(elementIndex), ListItem)
                If IsNothing(item) Then
                    colDef.DBFormat = item.Text.Trim()
                    If colDef.DBFormat.StartsWith("<Custom Format>") Then
                        colDef.DBFormat = colDef.DBFormat.Replace("<Custom Format>", "")
                    End If
                Else
                    colDef.DBFormat = item.Value
                End If
            Else
                colDef.DBFormat = fieldPropertis1.StorageFormat.ToString()
                TableProperties.FieldProperties.storageFormatArrayList.Add(New ListItem(colDef.DBFormat, colDef.DBFormat))
            End If
        End If

        colDef.Required = ConvertYesNoToBoolean(fieldPropertis1.Required)
        colDef.ExcludeFromPage = fieldPropertis1.ExcludeFromPage

        ' The column function is a comma list: "notrim" when trimming is editable and switched
        ' off, then the value of the case function whose display text matches the grid.
        columnFunction = ""
        If Not TableProperties.FieldProperties.TrimSpaces_ReadOnly And fieldPropertis1.TrimSpaces.Trim().Equals("No") Then
            columnFunction &= "notrim"
        End If

        If fieldPropertis1.CaseConversion IsNot Nothing Then
            Dim caseText As String = fieldPropertis1.CaseConversion.ToString().Trim()
            If caseText <> "" Then
                Dim pair As Designer.OptionValuePair
                Dim caseFunctions As ArrayList = Designer.Designer.getSelectCaseFunction(colDef.Type)
                For Each pair In caseFunctions
                    If pair.display = caseText Then
                        If columnFunction <> "" Then
                            columnFunction &= ","
                        End If
                        columnFunction &= pair.value
                        Exit For
                    End If
                Next
            End If
        End If
        colDef.ColumnFunction = columnFunction

        ' The virtual primary key setting is applied only when the column is not a physical
        ' primary key or is already virtual. Only the first three characters are compared, so "Yes
        ' (of 2 fields)" from IsCompositeVPK counts as Yes.
        If Not colDef.PrimaryKey OrElse colDef.VirtualPrimayKey Then
            Dim virtualPrimaryKeyText As String = fieldPropertis1.VitualPrimaryKey.ToString()
            If virtualPrimaryKeyText.Length > 3 Then
                virtualPrimaryKeyText = virtualPrimaryKeyText.Substring(0, 3).Trim()
            End If
            If virtualPrimaryKeyText.Equals("Yes") Then
                colDef.PrimaryKey = True
                colDef.VirtualPrimayKey(Designer.XmlDefinition.DataSources.User) = True
            Else
                colDef.PrimaryKey = False
                colDef.VirtualPrimayKey(Designer.XmlDefinition.DataSources.User) = False
            End If
        End If

        ' Foreign key display settings are only rewritten when the caller passes the same object
        ' twice, as SaveProperties does.
        If colDef Is column Then
            Dim keyColumn As ColumnDefinition
            Dim keyEnumerator As IEnumerator = keysInfo.GetEnumerator()
            Dim bestKey As TabUtils.FKInfo
            Dim bestIndex As Integer = -1
            bestKey = Nothing
            Dim keyInfo As TabUtils.FKInfo
            Dim fieldInfo As TabUtils.FKFieldInfo
            Dim fieldInfos() As TabUtils.FKFieldInfo
            Dim isKeyField As Boolean
            Dim tableCodeName As String
            Dim qualifiedCodeName As String
            Dim tableIndex As Integer
            Dim tableNames As ArrayList
            Dim qualifiedTableName As String
            Dim otherKey As TabUtils.FKInfo
            Dim candidateKey As TabUtils.FKInfo
            Dim matchKey As TabUtils.FKInfo
            Dim saveKey As TabUtils.FKInfo
            Dim schemaColumns() As ColumnDefinition
            Dim applyDfka As Boolean
            Dim keyType As Designer.SchemaManagement.ForeignKey.ForeignKeyType

            ' First pass: among keys of this table that include the column, pick the one whose
            ' target table name appears earliest in the DisplayForeignKeyAs expression, trying
            ' qualified and plain, code and database names.
            While keyEnumerator.MoveNext()
                colDef.ApplyDFKA = TablePropertiesPage.currentColumn.ApplyDFKA
                keyInfo = CType(keyEnumerator.Current, TabUtils.FKInfo)
                If keyInfo.TableName = schema.TableName Then
                    fieldInfos = CType(keyInfo.TargetUniqueFieldNames.ToArray(GetType(TabUtils.FKFieldInfo)), TabUtils.FKFieldInfo())
                    isKeyField = False
                    For Each fieldInfo In fieldInfos
                        If fieldInfo.UniqueFieldName = colDef.UniqueName Or fieldInfo.UniqueFieldName = colDef.DisplayName Then
                            isKeyField = True
                            Exit For
                        End If
                    Next
                    If isKeyField Then
                        If Not IsNothing(keyInfo.TargetTableOwner) AndAlso keyInfo.TargetTableOwner.Length > 0 Then
                            qualifiedTableName = keyInfo.TargetTableOwner & "." & keyInfo.TargetTableName
                        Else
                            qualifiedTableName = keyInfo.TargetTableName
                        End If
                        qualifiedCodeName = Designer.NamingPolicy.GetTableName(qualifiedTableName)
                        tableCodeName = Designer.NamingPolicy.GetTableName(keyInfo.TargetTableName)
                        tableNames = New ArrayList()
                        tableNames.Add(qualifiedCodeName)
                        tableNames.Add(tableCodeName)
                        tableNames.Add(qualifiedTableName)
                        tableNames.Add(keyInfo.TargetTableName)
                        tableIndex = GetTableIndexInString(tableNames, CStr(fieldPropertis1.DisplayForeignKeyAs))
                        If tableIndex >= 0 Then
                            If bestIndex < 0 OrElse tableIndex < bestIndex Then
                                bestIndex = tableIndex
                                bestKey = keyInfo
                            End If
                        End If
                    End If
                End If
            End While

            keyEnumerator.Reset()
            ' The chosen key gets the expression, with "=" prepended when it does not already
            ' start with one; every other key that includes this column has its DisplayAs cleared.
            If bestIndex >= 0 Then
                While keyEnumerator.MoveNext()
                    otherKey = CType(keyEnumerator.Current, TabUtils.FKInfo)
                    If otherKey.KeyName = bestKey.KeyName AndAlso otherKey.TableName = bestKey.TableName AndAlso otherKey.TargetTableName = bestKey.TargetTableName AndAlso otherKey.TargetTableOwner = bestKey.TargetTableOwner Then
                        If fieldPropertis1.DisplayForeignKeyAs.ToString().Trim().StartsWith("=") Then
                            otherKey.DisplayAs = CStr(fieldPropertis1.DisplayForeignKeyAs)
                        Else
                            otherKey.DisplayAs = CStr("=" & fieldPropertis1.DisplayForeignKeyAs)
                        End If
                    Else
                        fieldInfos = CType(otherKey.TargetUniqueFieldNames.ToArray(GetType(TabUtils.FKFieldInfo)), TabUtils.FKFieldInfo())
                        isKeyField = False
                        For Each fieldInfo In fieldInfos
                            If fieldInfo.UniqueFieldName = colDef.UniqueName Or fieldInfo.UniqueFieldName = colDef.DisplayName Then
                                isKeyField = True
                                Exit For
                            End If
                        Next
                        If isKeyField Then
                            otherKey.DisplayAs = ""
                        End If
                    End If
                End While
            Else
                ' Fallback when no table name is found in the expression: among keys including the
                ' column, the last one with a DisplayAs wins, otherwise the first one found, and
                ' it receives the expression while the rest are cleared.
                keyEnumerator.Reset()
                bestKey = Nothing
                While keyEnumerator.MoveNext()
                    candidateKey = CType(keyEnumerator.Current, TabUtils.FKInfo)
                    isKeyField = False
                    fieldInfos = CType(candidateKey.TargetUniqueFieldNames.ToArray(GetType(TabUtils.FKFieldInfo)), TabUtils.FKFieldInfo())
                    For Each fieldInfo In fieldInfos
                        If fieldInfo.UniqueFieldName = colDef.UniqueName Or fieldInfo.UniqueFieldName = colDef.DisplayName Then
                            isKeyField = True
                            Exit For
                        End If
                    Next
                    If isKeyField Then
                        If bestKey Is Nothing Then
                            bestKey = candidateKey
                        ElseIf Not String.IsNullOrEmpty(candidateKey.DisplayAs) Then
                            bestKey = candidateKey
                        End If
                    End If
                End While

                keyEnumerator.Reset()
                While keyEnumerator.MoveNext()
                    matchKey = CType(keyEnumerator.Current, TabUtils.FKInfo)
                    isKeyField = False
                    fieldInfos = CType(matchKey.TargetUniqueFieldNames.ToArray(GetType(TabUtils.FKFieldInfo)), TabUtils.FKFieldInfo())
                    For Each fieldInfo In fieldInfos
                        If fieldInfo.UniqueFieldName = colDef.UniqueName Or fieldInfo.UniqueFieldName = colDef.DisplayName Then
                            isKeyField = True
                            Exit For
                        End If
                    Next
                    If isKeyField Then
                        If matchKey.KeyName = bestKey.KeyName AndAlso matchKey.TableName = bestKey.TableName AndAlso matchKey.TargetTableName = bestKey.TargetTableName AndAlso matchKey.TargetTableOwner = bestKey.TargetTableOwner Then
                            If fieldPropertis1.DisplayForeignKeyAs.ToString().Trim().StartsWith("=") Then
                                matchKey.DisplayAs = CStr(fieldPropertis1.DisplayForeignKeyAs)
                            Else
                                matchKey.DisplayAs = CStr("=" & fieldPropertis1.DisplayForeignKeyAs)
                            End If
                        Else
                            matchKey.DisplayAs = ""
                        End If
                    End If
                End While
            End If

            ' Writes the keys back to the schema's columns: a deleted field of a virtual key that
            ' already existed is removed, any other field is set as an explicit key, or as
            ' implicit for a virtual key, with the chosen DisplayAs.
            keyEnumerator = keysInfo.GetEnumerator()
            While keyEnumerator.MoveNext()
                saveKey = CType(keyEnumerator.Current, TabUtils.FKInfo)
                If saveKey.KeyName <> "" Then
                    fieldInfos = CType(saveKey.TargetUniqueFieldNames.ToArray(GetType(TabUtils.FKFieldInfo)), TabUtils.FKFieldInfo())
                    schemaColumns = schema.GetColumns
                    For Each fieldInfo In fieldInfos
                        keyColumn = TabUtils.FindColumn(schemaColumns, fieldInfo.UniqueFieldName)
                        If Not IsNothing(keyColumn) Then
                            If fieldInfo.Delete Then
                                If saveKey.Virtual Then
                                    If fieldInfo.Preexisting Then
                                        keyColumn.RemoveForeignKey(saveKey.KeyName)
                                    End If
                                End If
                            Else
                                keyType = Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit
                                If saveKey.Virtual Then
                                    keyType = Designer.SchemaManagement.ForeignKey.ForeignKeyType.Implicit
                                End If
                                ' ApplyDFKA is read before SetForeignKey and written back after
                                ' it, so the column's flag ends as it was before the call.
                                applyDfka = keyColumn.ApplyDFKA
                                keyColumn.SetForeignKey(saveKey.KeyName, saveKey.TargetTableName, saveKey.TargetTableOwner, keyType, fieldInfo.TargetUniqueFieldName, saveKey.DisplayAs)
                                keyColumn.ApplyDFKA = applyDfka
                            End If
                        End If
                    Next
                End If
            End While
        End If

    End Sub

    ''' <summary>
    ''' Returns the earliest position at which any name in tableNames appears as "name." preceded by
    ''' a character that is neither a word character nor a double quote, ignoring matches inside
    ''' double quotes; returns -1 for empty input or no match. The index is taken in the possibly
    ''' prefixed string, which is consistent within one call.
    ''' </summary>
    Public Shared Function GetTableIndexInString(ByVal tableNames As ArrayList, ByVal str As String) As Integer

        Dim firstIndex As Integer = -1
        If String.IsNullOrEmpty(str) Then
            Return -1
        End If

        Try
            ' Prefixing "= " gives a name at the very start a preceding character, so
            ' "Customers.Name" becomes "= Customers.Name" and a search for "Customers" matches at
            ' index 1.
            If Not str.TrimStart().StartsWith("=") Then
                str = "= " & str
            End If

            For Each tableName As String In tableNames
                Dim tableRegex As Regex
                Dim startAt As Integer
                If Not String.IsNullOrEmpty(tableName) Then
                    ' Names are placed in the pattern without escaping, so regex metacharacters in
                    ' a name keep their regex meaning.
                    tableRegex = New Regex("[^\w\d_""]" & tableName & "\.")
                    startAt = 0
                    While startAt < str.Length
                        Dim regexMatch As Match = tableRegex.Match(str, startAt)
                        If regexMatch Is Nothing OrElse String.IsNullOrEmpty(regexMatch.Value) Then
                            Exit While
                        End If
                        Dim prefix As String
                        Dim quoteCount As Integer
                        Dim matchIndex As Integer = regexMatch.Index
                        prefix = str.Substring(0, matchIndex)
                        Dim quotePos As Integer = 0
                        quoteCount = 0
                        ' Counting the double quotes before the match decides whether it sits
                        ' inside a quoted literal; an odd count means it does, and the search
                        ' resumes one character further on.
                        While quotePos >= 0 AndAlso quotePos < prefix.Length
                            quotePos = prefix.IndexOf("""", quotePos)
                            If quotePos >= 0 Then
                                quoteCount += 1
                                quotePos += 1
                            End If
                        End While
                        If quoteCount Mod 2 = 0 Then
                            ' Only a match earlier than the best found for previous names replaces
                            ' it, so the result is the minimum over all names.
                            If firstIndex >= 0 AndAlso matchIndex >= firstIndex Then
                                Exit While
                            End If
                            firstIndex = matchIndex
                            Exit While
                        End If
                        startAt = matchIndex + 1
                    End While
                End If
            Next
        Catch ex As Exception
        End Try

        Return firstIndex

    End Function

    ''' <summary>
    ''' Only "Yes" after trimming gives True; "No", "yes" and any other text give False.
    ''' </summary>
    Public Shared Function ConvertYesNoToBoolean(ByVal str As String) As Boolean

        If str.Trim().Equals("Yes") Then
            Return True
        End If
        If str.Trim().Equals("No") Then
            Return False
        End If
        Return False

    End Function

    ''' <summary>
    ''' Links the target table of every named key that is not already in use, reporting the first
    ''' link error and returning False. Tables linked before a failing one stay linked, and
    ''' aTableWasLinked becomes True when any link succeeds.
    ''' </summary>
    Public Shared Function LinkForeignKeyTables(ByRef aTableWasLinked As Boolean) As Boolean

        Dim keys() As TabUtils.FKInfo = CType(myKeysInfo.ToArray(GetType(TabUtils.FKInfo)), TabUtils.FKInfo())
        Dim keyInfo As TabUtils.FKInfo
        Dim linkErrors As ArrayList
        For Each keyInfo In keys
            If keyInfo.KeyName <> "" AndAlso Not TabUtils.IsTableAlreadyInUsed(keyInfo.TargetTableName, keyInfo.ConnectionName) Then
                linkErrors = TabUtils.LinkTable(keyInfo.TargetTableName, keyInfo.ConnectionName, True)
                If linkErrors.Count > 0 Then
                    MessageBox.Show(CStr(linkErrors(0)), "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                aTableWasLinked = True
            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' Saves the current field's properties. The order is fixed: validate the table name, link key
    ''' target tables, check write permission on the schema file, link the table itself, resolve the
    ''' linked schema and column, apply the screen values, write the XML, then flag regeneration and
    ''' raise change events. Any exception shows a message and returns, so the refresh flag at the
    ''' end is set only after a full save.
    ''' </summary>
    Public Shared Sub SaveProperties(ByRef fieldProperties As TableProperties.FieldProperties)

        Try
            Dim tableWasLinked As Boolean
            Dim changeFlag As Boolean
            tableWasLinked = False

            If Not TableSchemaManager.IsValidTableName(TablePropertiesPage.selectedTableName) Then
                MessageBox.Show("Unable to save changes because table name is not valid for GalvaVik Designer.", "Invalid Table Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            If Not LinkForeignKeyTables(tableWasLinked) Then
                Return
            End If

            Dim mainWindow As Main.MainForm
            Dim schema As XmlTableDefinition = TablePropertiesPage.currentSchema
            If schema Is Nothing Then
                Return
            End If

            If Not PageUtils.IsWriteAllowed(schema.FilePath, False, True, "saved", False) Then
                Return
            End If

            If Not TabUtils.IsTableAlreadyLinked(TablePropertiesPage.selectedTableName, TablePropertiesPage.currentConnectionName) Then
                Dim linkErrors As ArrayList = TabUtils.LinkTable(TablePropertiesPage.selectedTableName, TablePropertiesPage.currentConnectionName, True)
                If linkErrors.Count <= 0 Then
                    tableWasLinked = True
                Else
                    MessageBox.Show(CStr(linkErrors(0)), "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If
            End If

            mySchema = schema
            ' The currently linked definition, when one exists, replaces the page's schema so the
            ' changes land in the definition that is written out.
            If TablePropertiesPage.scmgr.GetCurrentlyLinkedTableDefinition(TablePropertiesPage.selectedTableName, TablePropertiesPage.currentConnectionName, Nothing) IsNot Nothing Then
                mySchema = TablePropertiesPage.scmgr.GetCurrentlyLinkedTableDefinition(TablePropertiesPage.selectedTableName, TablePropertiesPage.currentConnectionName, Nothing)
            End If
            schema = mySchema

            ' The column is resolved by any of its names first, then by the FindColumn search over
            ' all columns.
            myColumn = mySchema.GetColumnByAnyName(TablePropertiesPage.currentFieldName)
            If myColumn Is Nothing Then
                myColumn = TabUtils.FindColumn(mySchema.GetColumns, TablePropertiesPage.currentFieldName)
            End If

            ' A virtual primary key chosen on a table without one only triggers an informational
            ' warning; the save continues.
            If Not mySchema.HasPrimayKey() And fieldProperties.VitualPrimaryKey.Trim().Equals("Yes") Then
                MessageBox.Show("The existing pages created based on this table or view have not been changed to reflect the Virtual Primary Key you just defined. You can either make those changes by yourself or re-create those pages to reflect the newly defined primary key.", "Additional Pages Available", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            ' Exceptions while applying the screen values go to the outer handler, so the XML is
            ' not written after a failure.
            Try
                SaveDataFromScreen(myColumn, myColumn, fieldProperties, myKeysInfo, mySchema)
            Catch ex As Exception
                Throw
            End Try

            ' A False result from SaveSourceXML stops before regeneration is flagged and before
            ' change events are raised.
            If Not Designer.ApplicationFunctions.SaveSourceXML(schema) Then
                MessageBox.Show("Unable to save table settings due to problem in SaveSourceXML.", "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Sets the "RegenerateAll" option to "True" in the current application settings so
            ' regeneration picks up the change.
            Designer.AppInfoSettings.Current.SetOptionValue("RegenerateAll", "True", Nothing, Designer.Cdf.Constants.DeviceSizeEnum.Small)

            If Main.MainForm.Instance IsNot Nothing AndAlso Main.MainForm.Instance.CurrentDesignAndPreviewPage IsNot Nothing Then
                DesignAndPreviewPage.IsDirty = True
            End If

            ' A newly linked table is announced as added and the schema manager is marked for
            ' refresh before the change event for this table is raised.
            If tableWasLinked Then
                TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Added, "", False)
                TablePropertiesPage.scmgr.IsNeedsRefresh = True
            End If

            changeFlag = False
            TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, Designer.AppWizardUtils.JoinConnectionTable(TablePropertiesPage.currentConnectionName, TablePropertiesPage.selectedTableName), changeFlag)

            mainWindow = Main.MainForm.Instance
            mainWindow.objMainStatusBar.Text = schema.TableName & " was saved."
        Catch ex As Exception
            MessageBox.Show("Unable to save table settings due to exception: " & ex.Message, "Unable to Save", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End Try

        PagePropertiesPage.NeedToRefresh = True

    End Sub

    ''' <summary>
    ''' Returns the suffix describing a composite virtual primary key. When the table's key is
    ''' virtual, a column not yet in the key gets " (of N field/s)" with N one more than the current
    ''' key columns, e.g. two columns give " (of 3 fields)"; a key column returns its
    ''' VitualPrimaryKey text after the first three characters, e.g. " (of 2 fields)" from "Yes (of
    ''' 2 fields)". Otherwise it returns an empty string.
    ''' </summary>
    Friend Shared Function IsCompositeVPK() As String

        Dim primaryColumns As ArrayList
        Dim result As String = ""
        primaryColumns = TablePropertiesPage.currentSchema.GetPrimaryColumns()

        If (Not IsNothing(primaryColumns) AndAlso TablePropertiesPage.currentSchema.HasPrimayKey()) And TablePropertiesPage.currentSchema.IsPrimaryKeyVirtual() Then
            Dim fieldCount As Integer = primaryColumns.Count
            If fieldCount > 0 Then
                If Not TablePropertiesPage.currentColumn.PrimaryKey Then
                    fieldCount += 1
                    Dim suffix As String
                    suffix = " (of " & CStr(fieldCount) & " " & Designer.CommonUtils.Pluralize("field", fieldCount, False) & ")"
                    result &= suffix
                ElseIf TablePropertiesPage.currentColumn.PrimaryKey AndAlso TablePropertiesPage.fieldProperties.VitualPrimaryKey.ToString().Length > 3 Then
                    result = TablePropertiesPage.fieldProperties.VitualPrimaryKey.ToString().Substring(3)
                End If
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Trims the permitted values and applies invariant lower or upper casing to match the case
    ''' conversion; "title" and "capitalize_sentence" only trim. The result goes both to the ByRef
    ''' argument and to the shared grid model.
    ''' </summary>
    Public Shared Sub UpdateConstraintValueByCase(ByRef constraintValue As String, ByVal caseConversion As String)

        constraintValue = constraintValue.Trim()
        Select Case caseConversion
            Case "lower"
                constraintValue = constraintValue.ToLower(CultureInfo.InvariantCulture)
            Case "upper"
                constraintValue = constraintValue.ToUpper(CultureInfo.InvariantCulture)
            Case "title"
            Case "capitalize_sentence"
        End Select
        myFieldProperties.PermittedValues = constraintValue

    End Sub

    ''' <summary>
    ''' Instance version of the rule below, reading the table from _schema instead of taking it as a
    ''' parameter.
    ''' </summary>
    Private Function DoesColumnSupportEditing(ByRef col As ColumnDefinition) As Boolean

        If col.ReadOnlyColumn Then
            Return False
        End If
        If _schema.CanCreateRecords Then
            Return True
        End If
        If Not _schema.CanEditRecords Then
            Return False
        End If
        Select Case _schema.Type
            Case TABLETYPES.GENERIC, TABLETYPES.USER
                If _schema.GetPrimaryColumns().Count > 0 OrElse col.VirtualPrimayKey Then
                    Return True
                End If
        End Select
        Return False

    End Function

    ''' <summary>
    ''' Editing rule: a read-only column never edits; a table that can create records always edits;
    ''' a table that cannot edit records never does; otherwise generic and user tables edit only
    ''' when they have a primary key or this column is a virtual primary key, and other table types
    ''' do not.
    ''' </summary>
    Public Shared Function DoesColumnSupportEditing(ByRef col As ColumnDefinition, ByVal schema As XmlTableDefinition) As Boolean

        If col.ReadOnlyColumn Then
            Return False
        End If
        If schema.CanCreateRecords Then
            Return True
        End If
        If Not schema.CanEditRecords Then
            Return False
        End If
        Select Case schema.Type
            Case TABLETYPES.GENERIC, TABLETYPES.USER
                If schema.GetPrimaryColumns().Count > 0 OrElse col.VirtualPrimayKey Then
                    Return True
                End If
        End Select
        Return False

    End Function

    ''' <summary>
    ''' Sets DisplayForeignKeyAs from the first key on this table with exactly one field naming the
    ''' column and a non-empty DisplayAs, then redraws the virtual key panel. DFKA is read-only
    ''' unless the current column has a foreign key with at least one column.
    ''' </summary>
    Friend Shared Sub UpdateDFKA(ByRef fieldProperties As TableProperties.FieldProperties, ByRef schema As XmlTableDefinition, ByRef column As ColumnDefinition, ByRef tableInfo As TableSchemaManager, ByVal scmgr As SchemaManager)

        Dim keyEnumerator As IEnumerator = Nothing
        Dim currentKeys As ArrayList
        Dim selectedItemText As String = ""

        fieldProperties.DisplayForeignKeyAs = ""

        If TablePropertiesPage.currentColumn IsNot Nothing Then
            If TablePropertiesPage.currentColumn.ForeignKey IsNot Nothing Then
                If TablePropertiesPage.currentColumn.ForeignKey.Columns IsNot Nothing Then
                    If TablePropertiesPage.currentColumn.ForeignKey.Columns.Count > 0 Then
                        TableProperties.FieldProperties.DFKA_ReadOnly = False
                    Else
                        TableProperties.FieldProperties.DFKA_ReadOnly = True
                    End If
                Else
                    TableProperties.FieldProperties.DFKA_ReadOnly = True
                End If
            Else
                TableProperties.FieldProperties.DFKA_ReadOnly = True
            End If
        Else
            TableProperties.FieldProperties.DFKA_ReadOnly = True
        End If

        currentKeys = TablePropertiesPage.currentKeysInfo
        If currentKeys IsNot Nothing Then
            keyEnumerator = currentKeys.GetEnumerator()
        End If

        Dim keyInfo As TabUtils.FKInfo
        Dim fieldInfo As TabUtils.FKFieldInfo
        Dim fieldInfos() As TabUtils.FKFieldInfo
        Dim tableCodeName As String
        Dim ownerColumnCodeName As String
        Dim columnCodeName As String

        If keyEnumerator IsNot Nothing Then
            While keyEnumerator.MoveNext()
                keyInfo = CType(keyEnumerator.Current, TabUtils.FKInfo)
                If keyInfo.TableName = schema.TableName Then
                    fieldInfos = CType(keyInfo.TargetUniqueFieldNames.ToArray(GetType(TabUtils.FKFieldInfo)), TabUtils.FKFieldInfo())
                    If fieldInfos.Length = 1 Then
                        For Each fieldInfo In fieldInfos
                            If fieldInfo.UniqueFieldName = column.DisplayName OrElse fieldInfo.UniqueFieldName = column.UniqueName Then
                                tableCodeName = Designer.NamingPolicy.GetTableName(keyInfo.TargetTableName)
                                ' An expression containing "=" is shown verbatim; a plain column
                                ' name becomes table code name and column code name joined by a
                                ' dot, falling back to the raw DisplayAs when the naming policy
                                ' returns no column code name.
                                If keyInfo.DisplayAs <> "" Then
                                    If Not IsNothing(keyInfo.TargetTableOwner) AndAlso keyInfo.TargetTableOwner.Length > 0 AndAlso keyInfo.DisplayAs.Length > 0 Then
                                        If Not keyInfo.DisplayAs.Contains("=") Then
                                            ownerColumnCodeName = Designer.NamingPolicy.GetColumnCodeName(keyInfo.TargetTableName, keyInfo.DisplayAs)
                                            If ownerColumnCodeName.Length > 0 Then
                                                fieldProperties.DisplayForeignKeyAs = tableCodeName & "." & ownerColumnCodeName
                                            Else
                                                fieldProperties.DisplayForeignKeyAs = tableCodeName & "." & keyInfo.DisplayAs
                                            End If
                                        Else
                                            fieldProperties.DisplayForeignKeyAs = keyInfo.DisplayAs
                                        End If
                                        Exit While
                                    End If

                                    If Not keyInfo.DisplayAs.Contains("=") Then
                                        columnCodeName = Designer.NamingPolicy.GetColumnCodeName(keyInfo.TargetTableName, keyInfo.DisplayAs)
                                        If columnCodeName.Length > 0 Then
                                            fieldProperties.DisplayForeignKeyAs = tableCodeName & "." & columnCodeName
                                        Else
                                            fieldProperties.DisplayForeignKeyAs = tableCodeName & "." & keyInfo.DisplayAs
                                        End If
                                    Else
                                        fieldProperties.DisplayForeignKeyAs = keyInfo.DisplayAs
                                    End If
                                    Exit While
                                End If
                            End If
                        Next
                    End If
                End If
            End While
        End If

        ' Passing an empty string rather than Nothing makes UpdateVFKDisplay use an empty
        ' selection instead of the stored DisplayForeignKeyAs.
        UpdateVFKDisplay(Nothing, column, schema, scmgr, myKeysInfo, selectedItemText, True)

    End Sub

    ''' <summary>
    ''' Reacts to the virtual primary key checkbox: refreshes myColumn, recomputes whether the
    ''' default value is editable using a fresh copy of the column, adjusts TrimSpaces, and forces
    ''' Required to Yes when a virtual key column has no default in the designer or the database.
    ''' </summary>
    Public Shared Sub VirtualPrimaryKey_CheckedChanged()

        If _ignoreNotifications Then
            Return
        End If

        myColumn = TablePropertiesPage.currentColumn
        Dim columnCopy As New ColumnDefinition(myColumn.InternalName, mySchema)
        TableProperties.FieldProperties.DefaultValue_ReadOnly = Not DoesColumnSupportEditing(columnCopy, mySchema)

        If Not TableProperties.FieldProperties.TrimSpaces_ReadOnly Then
            If Not TableProperties.FieldProperties.virtualPrimaryKey_ReadOnly Then
                myFieldProperties.TrimSpaces = "No"
            Else
                ' The number of virtual foreign keys is the count of comma-separated entries, so
                ' "A.X,B.Y" counts 2 and switches trimming off.
                Dim keyCount As Object = 0
                If Not myFieldProperties.VirtualForegionKeys.Equals("") Then
                    keyCount = myFieldProperties.VirtualForegionKeys.Split(",").Length
                End If
                If myColumn.PrimaryKey OrElse myFieldProperties.VitualPrimaryKey.Equals("Yes") OrElse myColumn.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 OrElse keyCount > 1 Then
                    myFieldProperties.TrimSpaces = "No"
                Else
                    myFieldProperties.TrimSpaces = TablePropertiesDisplay.Yesify(myColumn.ColumnFunction.IndexOf("notrim") < 0)
                End If
            End If
        End If

        If myFieldProperties.VitualPrimaryKey.Trim().Equals("Yes") AndAlso Not myFieldProperties.Required.Trim().Equals("Yes") Then
            If myColumn.DefaultValue Is Nothing OrElse myColumn.DefaultValue.Length = 0 Then
                If myColumn.DBDefaultValue Is Nothing OrElse myColumn.DBDefaultValue.Length = 0 Then
                    myFieldProperties.Required = "Yes"
                End If
            End If
        End If

        _previousTrimSpacesSet = ConvertYesNoToBoolean(myFieldProperties.TrimSpaces)

    End Sub

    ''' <summary>
    ''' Reacts to the trim checkbox. A pending validation type change is applied first; turning
    ''' trimming on for a field that is a physical, grid-marked or explicit-foreign key, or has more
    ''' than one virtual foreign key, asks for confirmation, and Cancel sets it back to "No".
    ''' </summary>
    Public Shared Sub TrimSpaces_CheckedChanged()

        If _ignoreNotifications Then
            Return
        End If

        If _previousValidationType.Trim() <> myFieldProperties.ValidationType.ToString().Trim() Then
            TablePropertiesPage.ValidationTypeChanged(False, myFieldProperties)
        End If

        If myFieldProperties.TrimSpaces.Trim().Equals("Yes") Then
            Dim keyCount As Object = 0
            If Not myFieldProperties.VirtualForegionKeys.Equals("") Then
                keyCount = myFieldProperties.VirtualForegionKeys.Split(",").Length
            End If
            If (myColumn.PrimaryKey AndAlso Not myColumn.VirtualPrimayKey) OrElse myFieldProperties.PrimaryKey.Trim().Equals("Yes") OrElse myColumn.GetForeignKeys(False, Designer.SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 OrElse keyCount > 1 Then
                If MessageBox.Show("Trimming spaces on fields with primary or foreign keys (physical or virtual) can cause problems.  Are you sure you want to turn on Trim spaces?", "Trim Spaces Not Recommended", MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk) = System.Windows.Forms.DialogResult.Cancel Then
                    myFieldProperties.TrimSpaces = "No"
                End If
            End If
        End If

        _previousTrimSpacesSet = ConvertYesNoToBoolean(myFieldProperties.TrimSpaces)

    End Sub

    ''' <summary>
    ''' A failure to load the table definition is swallowed and the column is built with a Nothing
    ''' table definition.
    ''' </summary>
    Friend Shared Function GetDataColumn(ByVal tableName As String, ByRef tbfColumn As ColumnDefinition) As BaseColumn

        Dim tableDef As BaseClasses.Data.TableDefinition = Nothing
        Try
            Dim loader As New Designer.TableDefinitionLoader()
            tableDef = loader.GetTableDefinition(tableName)
        Catch ex As Exception
        End Try
        Return GetDataColumn(tableDef, tbfColumn)

    End Function

    ''' <summary>
    ''' Builds a runtime column object from a designer column: a string column by default, replaced
    ''' by the type-specific column for most validation types, while ID types and strings keep the
    ''' string column. InternalName must parse as an integer within Short range, since it becomes
    ''' the column index.
    ''' </summary>
    Friend Shared Function GetDataColumn(ByVal tableDefinition As BaseClasses.Data.TableDefinition, ByRef tbfColumn As ColumnDefinition) As BaseColumn

        Dim resultColumn As BaseColumn
        Dim displayName As String
        Dim columnIndex As Short = CShort(Integer.Parse(tbfColumn.InternalName))
        Dim defaultValue As String
        Dim defaultFormat As String
        Dim internalName As String = tbfColumn.InternalName
        displayName = tbfColumn.DisplayName
        defaultFormat = ""
        Dim uiName As String
        Dim lengthText As String
        Dim lengthSet As String
        Dim maxLength As Long = 10
        defaultValue = ""
        Dim stringOperators As String = CStr(0)
        lengthSet = ""

        ' Only the integer part of the length set sizes the column, and a comma counts as the
        ' decimal point, so "12,3" gives 12.
        lengthText = tbfColumn.LengthSet.Replace(",", ".").Trim()
        uiName = tbfColumn.DefaultUiName
        If lengthText.IndexOf(".") >= 0 Then
            lengthText = lengthText.Substring(0, lengthText.IndexOf("."))
        End If

        Dim dbType As System.Data.OleDb.OleDbType
        ' Without a length set the size stays 10 unless the database type is a variant, which uses
        ' the maximum string size; unparseable text also keeps 10, and every size is capped at the
        ' maximum.
        If lengthText = "" Then
            dbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(tbfColumn.DatabaseType, tbfColumn.TableDef.Connection.TypeOfServer)
            If dbType = System.Data.OleDb.OleDbType.Variant OrElse dbType = System.Data.OleDb.OleDbType.PropVariant Then
                maxLength = StringColumn.MAX_SIZE
            End If
        Else
            Try
                maxLength = Long.Parse(lengthText)
            Catch ex As Exception
            End Try
        End If

        If maxLength > StringColumn.MAX_SIZE Then
            maxLength = StringColumn.MAX_SIZE
        End If

        lengthSet = tbfColumn.LengthSet.Replace(",", ".")

        ' The string column built here is the result for "ID", "User ID", "Workflow ID", "String",
        ' "Very Large String" and any unlisted type.
        resultColumn = New StringColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
        defaultFormat = ""

        Select Case tbfColumn.Type
            Case "Binary"
                Dim binaryColumn As New BinaryColumn(columnIndex, internalName, displayName, tableDefinition, uiName)
                binaryColumn.DbDataType = tbfColumn.DatabaseType
                binaryColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = binaryColumn

            Case "Image"
                Dim imageColumn As New ImageColumn(columnIndex, internalName, displayName, tableDefinition, uiName)
                imageColumn.DbDataType = tbfColumn.DatabaseType
                imageColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = imageColumn

            Case "Boolean"
                Dim booleanColumn As New BooleanColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                booleanColumn.DbDataType = tbfColumn.DatabaseType
                booleanColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = booleanColumn

            Case "File"
                Dim fileColumn As New FileColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                fileColumn.DbDataType = tbfColumn.DatabaseType
                fileColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = fileColumn

            Case "ID", "User ID", "Workflow ID"

            Case "Currency"
                Dim currencyColumn As New CurrencyColumn(columnIndex, internalName, displayName, tableDefinition, lengthSet, defaultValue, uiName)
                currencyColumn.DbDataType = tbfColumn.DatabaseType
                currencyColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = currencyColumn

            Case "Number", "Latitude", "Longitude"
                Dim numberColumn As New NumberColumn(columnIndex, internalName, displayName, tableDefinition, lengthSet, defaultValue, uiName)
                numberColumn.DbDataType = tbfColumn.DatabaseType
                numberColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = NumberColumn.DEFAULT_FORMAT
                resultColumn = numberColumn

            Case "Percentage"
                Dim percentageColumn As New PercentageColumn(columnIndex, internalName, displayName, tableDefinition, lengthSet, defaultValue, uiName)
                percentageColumn.DbDataType = tbfColumn.DatabaseType
                percentageColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = "0.##########\%"
                resultColumn = percentageColumn

            Case "Credit Card Number"
                Dim creditCardColumn As New CreditCardNumberColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                creditCardColumn.DbDataType = tbfColumn.DatabaseType
                creditCardColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = "####-####-####-####"
                resultColumn = creditCardColumn

            Case "Country"
                Dim countryColumn As New CountryColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                countryColumn.DbDataType = tbfColumn.DatabaseType
                countryColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = countryColumn

            Case "Email"
                Dim emailColumn As New EmailColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                emailColumn.DbDataType = tbfColumn.DatabaseType
                emailColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = emailColumn

            Case "Password"
                Dim passwordColumn As New PasswordColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                passwordColumn.DbDataType = tbfColumn.DatabaseType
                passwordColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = passwordColumn

            Case "Web Url"
                Dim urlColumn As New UrlColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                urlColumn.DbDataType = tbfColumn.DatabaseType
                urlColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = urlColumn

            Case "String", "Very Large String"

            Case "Unique Identifier"
                Dim guidColumn As New UniqueIdentifierColumn(columnIndex, internalName, displayName, tableDefinition, uiName)
                guidColumn.DbDataType = tbfColumn.DatabaseType
                guidColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = UniqueIdentifierColumn.DEFAULT_FORMAT
                resultColumn = guidColumn

            Case "USA Phone Number"
                Dim phoneColumn As New UsaPhoneNumberColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                phoneColumn.DbDataType = tbfColumn.DatabaseType
                phoneColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = phoneColumn

            Case "USA State"
                Dim stateColumn As New UsaStateColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                stateColumn.DbDataType = tbfColumn.DatabaseType
                stateColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = stateColumn

            Case "USA Zip Code"
                Dim zipColumn As New UsaZipCodeColumn(columnIndex, internalName, displayName, tableDefinition, CInt(maxLength), defaultValue, CType(stringOperators, StringColumn.StringOperators), uiName)
                zipColumn.DbDataType = tbfColumn.DatabaseType
                zipColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = ""
                resultColumn = zipColumn

            Case "Credit Card Date"
                Dim cardDateColumn As New CreditCardDateColumn(columnIndex, internalName, displayName, tableDefinition, uiName)
                cardDateColumn.DbDataType = tbfColumn.DatabaseType
                cardDateColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = "d"
                resultColumn = cardDateColumn

            Case "Date"
                Dim dateColumn As New DateColumn(columnIndex, internalName, displayName, tableDefinition, uiName)
                dateColumn.DbDataType = tbfColumn.DatabaseType
                dateColumn.DbFormat = tbfColumn.DBFormat
                defaultFormat = "O"
                resultColumn = dateColumn
        End Select

        If Not IsNothing(resultColumn) Then
            ' When the designer column has a connection, the table definition's adapter metadata
            ' is set from that server type, replacing any metadata it held.
            If Not IsNothing(tableDefinition) AndAlso tbfColumn.TableDef IsNot Nothing AndAlso tbfColumn.TableDef.Connection IsNot Nothing Then
                Dim metaData As New AdapterMetaData()
                metaData.AdapterType = AdapterMetaData.ToAdapterType(tbfColumn.TableDef.Connection.TypeOfServer)
                tableDefinition.AdapterMetaData = metaData
            End If
            If IsNothing(resultColumn.TableDefinition) Then
                resultColumn.TableDefinition = tableDefinition
            End If
        End If

        Return resultColumn

    End Function

End Class
End Namespace
