' Decides, for each column of a table being designed, which validation types a user may pick and
' which per-column settings make sense, and builds the trim and case dropdowns for the column
' grid. Column checks convert the column's database type to an OleDbType for its server through
' BaseClasses.Data.DataTypes and then branch on that value or on the column's validation type
' string. Three shared Hashtables give each validation type a default length, a default format and
' a display name. The first instance built fills them, so any instance method can read them. The
' dropdown builders read a column's stored function and type from a Definition, reduce the
' function text to one known key, and render the choices through createDropDown with tab indexes
' from getTabIndex.
Imports GalvaVik.Designer.HTMLBuilder
Imports GalvaVik.GENERATOR.VBGenerator
Imports System.Web.UI

Imports GalvaVik.Designer.BaseRenderUtils
Imports GalvaVik.Designer.CaseTaskActionRenderer
Imports Action = GalvaVik.Common.Action
Imports GalvaVik.Designer.TaskTree
Imports GalvaVik.Designer.ActionDialogEditControl
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Common
Imports BaseClasses.Data
Imports System.Globalization
Imports BaseClasses.Utils
Imports OleDbType = System.Data.OleDb.OleDbType

Namespace Designer
    ''' <summary>
    ''' Static checks such as DoesForeignKeyApply need no instance. GetAllowedTypes and the dropdown
    ''' builders are instance methods because they rely on the shared tables the constructor fills.
    ''' </summary>
    Friend Class Designer
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)>
        Friend Enum rowType
            NEW_ROW = 1
            ROW_IN_NEW_TABLE = 2
            ROW_EXISTING_TABLE = 3
        End Enum

        ''' <summary>
        ''' These values are column ordinals in the grid. getTabIndex multiplies them by
        ''' MAX_COL_TABS, so their numeric order is the left-to-right tab order. Renumbering a
        ''' member moves every control in that column to a different place in the tab sequence.
        ''' </summary>
        Private Enum columnType
            COL_CHECKBOX = 1
            COL_DISPLAY_NAME = 2
            COL_DEFAULT_UI_NAME = 3
            COL_TYPES = 4
            COL_FORMAT = 5
            COL_FUNCTION = 6
            COL_LENGTH = 7
            COL_DEFAULT = 8
            COL_CONSTRAINT = 9
            COL_COMPUTED = 10
            COL_PK = 11
            COL_FK = 12
            COL_INDEX = 13
            COL_UNIQUE = 14
            COL_NOT_NULL = 15
            COL_FK_DISPLAY = 16
        End Enum


        ''' <summary>
        ''' Puts each grid column in its own block of MAX_COL_TABS tab stops, so Tab moves down
        ''' every row of one column before it reaches the next column. For example, row 3 in
        ''' COL_FUNCTION (6) gets 6 * 400 + 3 = 2403. Rows must stay below MAX_COL_TABS, or they run
        ''' into the next column's block.
        ''' </summary>
        Private Function getTabIndex(ByVal row As Integer, ByVal column As columnType)
            Return column * MAX_COL_TABS + row
        End Function

        ''' <summary>
        ''' Width of each column's tab-index block. getSelectCaseFunction adds 200 inside the
        ''' COL_FUNCTION block, so function-column rows stay apart only while the row number is
        ''' under 200.
        ''' </summary>
        Private Const MAX_COL_TABS As Integer = 400

        ''' <summary>
        ''' Validation type keys. They are compared directly with ColumnDefinition.Type and with
        ''' values read from the Definition, and they key all three shared dictionaries. Changing
        ''' one string breaks matching for column types that already hold the old text.
        ''' </summary>
        Friend Const _CBINARY As String = "Binary"
        Friend Const _CBINARYIMAGE As String = "Image"
        Friend Const _CBOOLEAN As String = "Boolean"
        Friend Const _CCREDITCARDDATE As String = "Credit Card Date"
        Friend Const _CCREDITCARDNUMBER As String = "Credit Card Number"
        Friend Const _CCOUNTRY As String = "Country"
        Friend Const _CCURRENCY As String = "Currency"
        Friend Const _CDATE As String = "Date"
        Friend Const _CEMAIL As String = "Email"
        Friend Const _CEMAILADR As String = "EmailAddress"
        Friend Const _CFILE As String = "File"
        Friend Const _CID As String = "ID"
        Friend Const _CNUMBER As String = "Number"
        Friend Const _CLATITUDE As String = "Latitude"
        Friend Const _CLONGITUDE As String = "Longitude"
        Friend Const _CPASSWORD As String = "Password"
        Friend Const _CPERCENTAGE As String = "Percentage"
        Friend Const _CSTRING As String = "String"
        Friend Const _CUNIQUEIDENTIFIER As String = "Unique Identifier"
        Friend Const _CUSAPHONENUMBER As String = "USA Phone Number"
        Friend Const _CUSASTATE As String = "USA State"
        Friend Const _CUSAZIPCODE As String = "USA Zip Code"
        Friend Const _CUSERID As String = "User ID"
        Friend Const _CVERYLARGESTRING As String = "Very Large String"
        Friend Const _CWEBURL As String = "Web Url"
        Friend Const _CWORKFLOWID As String = "Workflow ID"


        'used by entire application as default type if unknown
        Private Const DEFAULT_TYPE As String = _CSTRING

        Friend Const _CTRIMFUNC As String = ""

        ''' <summary>
        ''' Any stored function text that contains NOTRIM in any letter case is read as this no-trim
        ''' choice. Every other text counts as trimmed.
        ''' </summary>
        Friend Const _CNOTRIMFUNC As String = "notrim"
        Friend Const _CNONEFUNC As String = ""
        ''' <summary>
        ''' Case-conversion keys. They share the function column with the trim setting, and
        ''' getSelectCaseFunction(col, ...) identifies them by substring search. "title" is matched
        ''' through its uppercase form as well as through CAPITALIZE_ALL.
        ''' </summary>
        Friend Const _CLOWERFUNC As String = "lower"
        Friend Const _CUPPERFUNC As String = "upper"
        Friend Const _CCAPITALIZEALLFUNC As String = "title"
        Friend Const _CCAPITALIZESENTENCEFUNC As String = "capitalize_sentence"

        Friend Const _CCREATEDATEFUNC As String = "createdate"
        Friend Const _CUPDATEDATEFUNC As String = "updatedate"

        Friend Const UpgradeTypeSuffix As String = "*"

        Friend Const _MAXLENGTHOFURL = 100

        'table for default field lengths
        Friend Shared lengthDictionary As System.Collections.Hashtable
        ''' <summary>
        ''' Default format per validation type, shared by every instance and filled once by the
        ''' constructor.
        ''' </summary>
        Friend Shared formatDictionary As System.Collections.Hashtable
        ''' <summary>
        ''' Maps a validation type key to the label shown in type dropdowns. AddValidationType reads
        ''' it for every option it adds.
        ''' </summary>
        Friend Shared typeDictionary As Hashtable
        Private boldOn As Integer = 1

        Friend Const _CNONEFK As String = "" ' later to persist, DO NOT ADD UNTRANSLATED STRING TO CONSTANT

        ''' <summary>
        ''' Fills the three shared tables, each only when it is still Nothing, so later instances
        ''' reuse the same data. Hashtable.Add throws on a duplicate key, so each validation type
        ''' may appear only once per table.
        ''' </summary>
        Friend Sub New()
            If Microsoft.VisualBasic.IsNothing(lengthDictionary) Then
                ' Ugly hack create the deault length by type
                lengthDictionary = New System.Collections.Hashtable

                ' Values are strings; a blank entry gives the type no default length. Latitude,
                ' Longitude and EmailAddress have no entry, so a Hashtable lookup for them returns
                ' Nothing rather than a string.
                lengthDictionary.Add(_CNUMBER, "")
                ' The literal "String" is the same text as _CSTRING, so this entry is what
                ' String-typed columns find.
                lengthDictionary.Add("String", "40")
                lengthDictionary.Add(_CDATE, "")
                lengthDictionary.Add(_CUSERID, "")
                lengthDictionary.Add(_CID, "")
                ' Currency and Percentage hold a two-part dotted value rather than a single
                ' length, so code reading this table cannot assume every entry is a whole number.
                lengthDictionary.Add(_CCURRENCY, "28.10")
                lengthDictionary.Add(_CEMAIL, "40")
                lengthDictionary.Add(_CCREDITCARDNUMBER, "40")
                lengthDictionary.Add(_CCREDITCARDDATE, "")
                lengthDictionary.Add(_CWEBURL, "500")
                lengthDictionary.Add(_CPERCENTAGE, "28.10")
                lengthDictionary.Add(_CPASSWORD, "25")
                lengthDictionary.Add(_CBOOLEAN, "1")
                lengthDictionary.Add(_CFILE, "500")
                lengthDictionary.Add(_CWORKFLOWID, "")
                lengthDictionary.Add(_CCOUNTRY, "50")
                lengthDictionary.Add(_CUSASTATE, "50")
                lengthDictionary.Add(_CUSAPHONENUMBER, "25")
                lengthDictionary.Add(_CVERYLARGESTRING, "")
                lengthDictionary.Add(_CUSAZIPCODE, "15")
                lengthDictionary.Add(_CBINARY, "")
                lengthDictionary.Add(_CBINARYIMAGE, "")
                lengthDictionary.Add(_CUNIQUEIDENTIFIER, "")


            End If

            ' Number, ID and User ID take the numeric default from BaseClasses.Data.NumberColumn.
            ' Latitude, Longitude and Workflow ID have no entry here.
            If Microsoft.VisualBasic.IsNothing(formatDictionary) Then
                formatDictionary = New System.Collections.Hashtable

                formatDictionary.Add(_CNUMBER, BaseClasses.Data.NumberColumn.DEFAULT_FORMAT)
                ' "O" is the .NET round-trip date/time format specifier, so dates format with full
                ' precision in an invariant, sortable form.
                formatDictionary.Add(_CDATE, "O")
                formatDictionary.Add(_CSTRING, "")
                formatDictionary.Add(_CID, BaseClasses.Data.NumberColumn.DEFAULT_FORMAT)
                formatDictionary.Add(_CUSERID, BaseClasses.Data.NumberColumn.DEFAULT_FORMAT)
                formatDictionary.Add(_CCURRENCY, "")
                formatDictionary.Add(_CEMAIL, "")
                formatDictionary.Add(_CCREDITCARDNUMBER, "")
                ' "d" is the .NET short date pattern, so a credit card date shows only its date
                ' part in the current culture's short form.
                formatDictionary.Add(_CCREDITCARDDATE, "d")
                formatDictionary.Add(_CWEBURL, "")
                ' The backslash escapes %, so the sign is printed as a literal and the value is
                ' not multiplied by 100. For example, 12.5 formats as "12.5%", and up to ten
                ' decimal places are shown without trailing zeros.
                formatDictionary.Add(_CPERCENTAGE, "0.##########\%")
                formatDictionary.Add(_CPASSWORD, "")
                formatDictionary.Add(_CBOOLEAN, "")
                formatDictionary.Add(_CFILE, "")
                formatDictionary.Add(_CCOUNTRY, "")
                formatDictionary.Add(_CUSASTATE, "")
                formatDictionary.Add(_CUSAPHONENUMBER, "")
                formatDictionary.Add(_CUSAZIPCODE, "")
                formatDictionary.Add(_CVERYLARGESTRING, "")
                formatDictionary.Add(_CBINARY, "")
                formatDictionary.Add(_CBINARYIMAGE, "")
                formatDictionary.Add(_CUNIQUEIDENTIFIER, "")


            End If

            ' Most labels equal their key. This is also the only table of the three with Latitude
            ' and Longitude, so those types can be offered in dropdowns even without a default
            ' length or format.
            If Microsoft.VisualBasic.IsNothing(typeDictionary) Then
                typeDictionary = New Hashtable
                typeDictionary.Add(_CBINARY, _CBINARY)
                typeDictionary.Add(_CBINARYIMAGE, _CBINARYIMAGE)
                typeDictionary.Add(_CBOOLEAN, _CBOOLEAN)
                ' Here the label differs from the key. Lookups and stored values still use the
                ' key, while users see the longer label.
                typeDictionary.Add(_CCREDITCARDDATE, "Credit Card Expiration Date")
                typeDictionary.Add(_CCREDITCARDNUMBER, _CCREDITCARDNUMBER)
                typeDictionary.Add(_CCOUNTRY, _CCOUNTRY)
                typeDictionary.Add(_CCURRENCY, _CCURRENCY)
                typeDictionary.Add(_CDATE, _CDATE)
                typeDictionary.Add(_CEMAIL, "Email Address")
                typeDictionary.Add(_CFILE, _CFILE)
                typeDictionary.Add(_CID, _CID)
                typeDictionary.Add(_CNUMBER, _CNUMBER)
                typeDictionary.Add(_CPASSWORD, _CPASSWORD)
                typeDictionary.Add(_CPERCENTAGE, _CPERCENTAGE)
                typeDictionary.Add(_CSTRING, _CSTRING)
                typeDictionary.Add(_CUNIQUEIDENTIFIER, "Unique Identifier (GUID)")
                typeDictionary.Add(_CUSAPHONENUMBER, "U.S. Phone Number")
                typeDictionary.Add(_CUSASTATE, "U.S. State")
                typeDictionary.Add(_CUSAZIPCODE, "U.S. ZIP Code")
                typeDictionary.Add(_CUSERID, _CUSERID)
                typeDictionary.Add(_CVERYLARGESTRING, _CVERYLARGESTRING)
                typeDictionary.Add(_CLATITUDE, _CLATITUDE)
                typeDictionary.Add(_CLONGITUDE, _CLONGITUDE)
                typeDictionary.Add(_CWEBURL, "URL")
                typeDictionary.Add(_CWORKFLOWID, _CWORKFLOWID)


            End If
        End Sub

        Private fkOptions As String = _CNONEFK

        ''' <summary>
        ''' These hold HTML italics markup, so they are meant to be written into HTML output as they
        ''' are.
        ''' </summary>
        Private Const none As String = "<i>None</i>"
        Private Const notApplicable As String = "<i>N/A</i>"

        ''' <summary>
        ''' A virtual primary key is refused for Image columns and for database columns that map to
        ''' Boolean or long text (LongVarChar, LongVarWChar). Every other combination is accepted.
        ''' The first test uses the validation type, and the others use the mapped database type.
        ''' </summary>
        Friend Shared Function DoesVirtualPrimaryKeyApply(ByVal col As ColumnDefinition) As Boolean
            ' Every column check here does the same conversion, so col.TableDef.Connection must be
            ' set before it is called, because the server type decides the mapping.
            Dim oleType As OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)
            If col.Type = _CBINARYIMAGE OrElse
                oleType = OleDbType.Boolean OrElse
                        oleType = OleDbType.LongVarChar OrElse
                        oleType = OleDbType.LongVarWChar Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Storage format matters when a value's text form in the database must be parsed. Date and
        ''' Credit Card Date qualify unless the column is a Variant or PropVariant. The numeric-like
        ''' types qualify only when stored in a character column. Any other validation type never
        ''' qualifies.
        ''' </summary>
        Friend Shared Function DoesStorageFormatApply(ByVal col As ColumnDefinition) As Boolean
            Dim oleType As OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)
            If col.Type = _CCREDITCARDDATE OrElse col.Type = _CDATE Then
                If oleType = OleDbType.Variant OrElse oleType = OleDbType.PropVariant Then
                    Return False
                End If
                Return True
            ElseIf col.Type = _CBOOLEAN OrElse col.Type = _CCREDITCARDNUMBER OrElse col.Type = _CCURRENCY OrElse col.Type = _CNUMBER OrElse col.Type = _CLATITUDE OrElse col.Type = _CLONGITUDE OrElse col.Type = _CPERCENTAGE OrElse _
                   col.Type = _CUSASTATE Then
                ' For example, a Number column stored as VarChar returns True because the stored
                ' text needs a format. The same Number column stored as Integer returns False.
                Select Case oleType
                    Case OleDbType.Char, OleDbType.VarChar, OleDbType.WChar, OleDbType.VarWChar
                        Return True
                    Case Else
                        ' Boolean is the one numeric-like type that still qualifies in a Variant
                        ' or PropVariant column.
                        If col.Type = _CBOOLEAN Then
                            If oleType = OleDbType.Variant OrElse oleType = OleDbType.PropVariant Then
                                Return True
                            End If
                        End If
                        Return False
                End Select
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Depends only on the validation type, not on the database type: the eleven listed types
        ''' return True and all others False.
        ''' </summary>
        Friend Shared Function DoesDisplayFormatApply(ByVal col As ColumnDefinition) As Boolean
            If col.Type = _CBOOLEAN OrElse col.Type = _CCREDITCARDDATE OrElse col.Type = _CCREDITCARDNUMBER OrElse col.Type = _CCURRENCY OrElse col.Type = _CDATE OrElse _
                col.Type = _CNUMBER OrElse col.Type = _CLATITUDE OrElse col.Type = _CLONGITUDE OrElse col.Type = _CPERCENTAGE OrElse col.Type = _CUNIQUEIDENTIFIER OrElse col.Type = _CUSASTATE Then

                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Takes a validation type string rather than a column, so callers can ask about a type
        ''' before assigning it. Boolean, Date, Credit Card Date, the binary types and Very Large
        ''' String are not in the list and return False.
        ''' </summary>
        Friend Shared Function DoesDisplayApplicationConstraintApply(ByVal validationType As String) As Boolean

            If validationType = _CCREDITCARDNUMBER OrElse validationType = _CCOUNTRY OrElse validationType = _CCURRENCY OrElse validationType = _CEMAIL OrElse validationType = _CFILE OrElse _
                validationType = _CNUMBER OrElse validationType = _CLATITUDE OrElse validationType = _CLONGITUDE OrElse validationType = _CPASSWORD OrElse validationType = _CPERCENTAGE OrElse _
                validationType = _CSTRING OrElse validationType = _CUSAPHONENUMBER OrElse validationType = _CUSASTATE OrElse validationType = _CUSAZIPCODE OrElse validationType = _CWEBURL Then
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Rejects binary, long text, Variant and PropVariant storage. Every other listed type is
        ''' accepted.
        ''' </summary>
        Friend Shared Function DoesForeignKeyApply(ByVal col As ColumnDefinition) As Boolean
            Dim oleType As OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)
            Select Case oleType
                Case OleDbType.BigInt
                    Return True
                Case OleDbType.Binary
                    Return False
                Case OleDbType.Boolean
                    Return True
                Case OleDbType.BSTR, OleDbType.Char
                    Return True
                Case OleDbType.Currency
                    Return True
                Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTime, OleDbType.DBTimeStamp
                    Return True
                Case OleDbType.Decimal, OleDbType.Double
                    Return True
                Case OleDbType.Guid
                    Return True
                Case OleDbType.Integer
                    Return True
                Case OleDbType.LongVarBinary
                    Return False
                Case OleDbType.LongVarChar, OleDbType.LongVarWChar
                    Return False
                Case OleDbType.Numeric
                    Return True
                Case OleDbType.PropVariant
                    Return False
                Case OleDbType.Single
                    Return True
                Case OleDbType.SmallInt, OleDbType.TinyInt
                    Return True
                Case OleDbType.VarBinary
                    Return False
                Case OleDbType.VarChar
                    Return True
                Case OleDbType.Variant
                    Return False
                Case OleDbType.VarNumeric
                    Return True
                Case OleDbType.VarWChar
                    Return True
                Case OleDbType.WChar
                    Return True
            End Select
            ' OLE types missing from the Select, such as UnsignedInt or UnsignedBigInt, end up
            ' here and are accepted as well.
            Return True

        End Function

        ''' <summary>
        ''' Display-as options for a foreign key are allowed exactly when the foreign key itself is,
        ''' so changes to DoesForeignKeyApply affect both settings.
        ''' </summary>
        Friend Shared Function DoesDisplayForeignKeyAsApply(ByVal col As ColumnDefinition) As Boolean
            Return DoesForeignKeyApply(col)
        End Function

        ''' <summary>
        ''' Same list as IsVisibleWidthRequired plus Unique Identifier, so a GUID column may be
        ''' given a width but never has to have one.
        ''' </summary>
        Friend Shared Function DoesVisibleWidthApply(ByVal validationType As String) As Boolean
            If validationType = _CCREDITCARDDATE OrElse validationType = _CCREDITCARDNUMBER OrElse validationType = _CCOUNTRY OrElse _
                validationType = _CCURRENCY OrElse validationType = _CDATE OrElse validationType = _CEMAIL OrElse validationType = _CFILE OrElse validationType = _CNUMBER OrElse validationType = _CLATITUDE OrElse validationType = _CLONGITUDE OrElse validationType = _CPASSWORD OrElse validationType = _CPERCENTAGE OrElse _
                validationType = _CSTRING OrElse validationType = _CUNIQUEIDENTIFIER OrElse validationType = _CUSAPHONENUMBER OrElse validationType = _CUSASTATE OrElse validationType = _CUSAZIPCODE OrElse validationType = _CVERYLARGESTRING OrElse validationType = _CWEBURL Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Returns False for any column whose database type maps to a date or time kind, whatever
        ''' its validation type. Otherwise it returns True only for the listed text-like and numeric
        ''' types.
        ''' </summary>
        Friend Shared Function IsVisibleWidthRequired(ByVal col As ColumnDefinition, ByVal validationType As String) As Boolean
            Dim oleType As OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)
            Select Case oleType
                Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTime, OleDbType.DBTimeStamp
                    Return False

                Case Else
                    If validationType = _CCREDITCARDDATE OrElse validationType = _CCREDITCARDNUMBER OrElse validationType = _CCOUNTRY OrElse _
                        validationType = _CCURRENCY OrElse validationType = _CDATE OrElse validationType = _CEMAIL OrElse validationType = _CFILE OrElse validationType = _CNUMBER OrElse validationType = _CLATITUDE OrElse validationType = _CLONGITUDE OrElse validationType = _CPASSWORD OrElse validationType = _CPERCENTAGE OrElse _
                        validationType = _CSTRING OrElse validationType = _CUSAPHONENUMBER OrElse validationType = _CUSASTATE OrElse validationType = _CUSAZIPCODE OrElse validationType = _CVERYLARGESTRING OrElse validationType = _CWEBURL Then
                        Return True
                    End If
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Picks the starting validation type from the mapped database type alone, ignoring
        ''' col.Type. Integer kinds, Decimal, Double and Single become Number; character kinds
        ''' become String; long text becomes Very Large String; LongVarBinary becomes Image; Variant
        ''' and PropVariant become Binary.
        ''' </summary>
        Friend Shared Function GetDefaultValidationType(ByVal col As ColumnDefinition) As String
            Dim oleType As OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)
            Select Case oleType
                Case OleDbType.BigInt
                    Return _CNUMBER
                Case OleDbType.Binary
                    Return _CBINARY
                Case OleDbType.Boolean
                    Return _CBOOLEAN
                Case OleDbType.BSTR, OleDbType.Char

                    Return "String"
                Case OleDbType.Currency
                    Return _CCURRENCY
                Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTime, OleDbType.DBTimeStamp


                    If col.DatabaseType.ToLower = "time" Then
                        Return _CDATE
                    End If
                    Return _CDATE
                Case OleDbType.Decimal, OleDbType.Double
                    Return _CNUMBER
                Case OleDbType.Guid
                    Return _CUNIQUEIDENTIFIER
                Case OleDbType.Integer
                    Return _CNUMBER
                Case OleDbType.LongVarBinary
                    Return _CBINARYIMAGE
                Case OleDbType.LongVarChar, OleDbType.LongVarWChar
                    Return _CVERYLARGESTRING
                Case OleDbType.Numeric
                    Return _CNUMBER
                Case OleDbType.PropVariant
                    Return _CBINARY
                Case OleDbType.Single
                    Return _CNUMBER
                Case OleDbType.SmallInt, OleDbType.TinyInt
                    Return _CNUMBER
                Case OleDbType.VarBinary
                    Return _CBINARY
                Case OleDbType.VarChar
                    Return "String"
                Case OleDbType.Variant
                    Return _CBINARY
                Case OleDbType.VarNumeric
                    Return _CNUMBER
                Case OleDbType.VarWChar
                    Return "String"
                Case OleDbType.WChar
                    Return "String"
            End Select
            Return "" ' shouldn't occur
        End Function

        ''' <summary>
        ''' Appends one option whose value is the validation type key and whose text is its label
        ''' from typeDictionary. Concatenating with a string literal turns a missing label (Nothing)
        ''' into a String, so a key absent from the table does not throw.
        ''' </summary>
        Private Function AddValidationType(ByVal list, ByVal validationType, ByVal currentValidationType) As Boolean
            list.Add(New OptionValuePair(validationType, _
                    typeDictionary.Item(validationType) & ""))

            Return True
        End Function

        ''' <summary>
        ''' Builds the dropdown choices for a column's validation type from its database type.
        ''' Options appear in the order the calls are made. For example, a VarChar column gets 18
        ''' options, while a LongVarChar column gets only Very Large String.
        ''' </summary>
        Friend Function GetAllowedTypes(ByVal col As ColumnDefinition) As System.Collections.ArrayList

            Dim result As New ArrayList(10)

            ' The OLE mapping decides the Select below. The lowercased raw type name is kept for
            ' the two names that need special handling.
            Dim oleType As OleDbType = BaseClasses.Data.DataTypes.DbTypeToOleDbType(col.DatabaseType, col.TableDef.Connection.TypeOfServer)
            Dim lcaseDBType As String = BaseClasses.Utils.StringUtils.InvariantLCase(col.DatabaseType)
            Dim currentValidationType As String = col.Type
            ' hierarchyid is checked before the OLE mapping is used, so it is offered only Binary,
            ' whatever OleDbType it maps to.
            If lcaseDBType = "hierarchyid" Then
                AddValidationType(result, _CBINARY, currentValidationType)
                Return result
            End If

            ' An OleDbType with no Case here, such as Empty or Filetime, leaves the list empty.
            Select Case oleType
                ' Unsigned BigInt is grouped with BigInt here, although GetDefaultValidationType
                ' and DoesForeignKeyApply have no case for it.
                Case OleDbType.BigInt, OleDbType.UnsignedBigInt
                    AddValidationType(result, _CBOOLEAN, col.Type)
                    AddValidationType(result, _CCREDITCARDDATE, currentValidationType)
                    AddValidationType(result, _CCREDITCARDNUMBER, currentValidationType)

                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CDATE, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)


                Case OleDbType.Binary
                    AddValidationType(result, _CBINARY, currentValidationType)
                    ' A Binary column whose raw type is timestamp is not offered Image. Other
                    ' Binary columns are.
                    If lcaseDBType <> "timestamp" Then
                        AddValidationType(result, _CBINARYIMAGE, currentValidationType)
                    End If

                    AddValidationType(result, _CSTRING, currentValidationType)

                Case OleDbType.Boolean
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)

                ' BSTR and Char get the same 18 options as VarChar, VarWChar and WChar, including
                ' every text-only type such as Email, File, Password and Web Url.
                Case OleDbType.BSTR, OleDbType.Char
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCREDITCARDDATE, currentValidationType)
                    AddValidationType(result, _CCREDITCARDNUMBER, currentValidationType)
                    AddValidationType(result, _CCOUNTRY, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)

                    AddValidationType(result, _CDATE, currentValidationType)
                    AddValidationType(result, _CEMAIL, currentValidationType)
                    AddValidationType(result, _CFILE, currentValidationType)

                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPASSWORD, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)

                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSASTATE, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)
                    AddValidationType(result, _CWEBURL, currentValidationType)

                Case OleDbType.Currency
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)


                Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTime
                    AddValidationType(result, _CCREDITCARDDATE, currentValidationType)
                    AddValidationType(result, _CDATE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                ' DBTimeStamp is offered Binary, Date and String. This differs from the other
                ' date kinds in the case above.
                Case OleDbType.DBTimeStamp
                    AddValidationType(result, _CBINARY, currentValidationType)
                    AddValidationType(result, _CDATE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                Case OleDbType.Decimal
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCREDITCARDNUMBER, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)

                Case OleDbType.Double
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)
                Case OleDbType.Guid
                    AddValidationType(result, _CBINARY, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUNIQUEIDENTIFIER, currentValidationType)
                Case OleDbType.Integer, OleDbType.UnsignedInt
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCREDITCARDDATE, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CDATE, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)
                Case OleDbType.LongVarBinary
                    AddValidationType(result, _CBINARY, currentValidationType)
                    AddValidationType(result, _CBINARYIMAGE, currentValidationType)
                ' Long text columns have exactly one choice, matching the default
                ' GetDefaultValidationType gives them.
                Case OleDbType.LongVarChar, OleDbType.LongVarWChar
                    AddValidationType(result, _CVERYLARGESTRING, currentValidationType)
                Case OleDbType.Numeric
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCREDITCARDNUMBER, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)
                ' PropVariant and Variant both get five choices: the two binary types, Boolean,
                ' String and Unique Identifier.
                Case OleDbType.PropVariant
                    AddValidationType(result, _CBINARY, currentValidationType)
                    AddValidationType(result, _CBINARYIMAGE, currentValidationType)
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUNIQUEIDENTIFIER, currentValidationType)
                Case OleDbType.Single
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)
                Case OleDbType.SmallInt, OleDbType.TinyInt, OleDbType.UnsignedTinyInt, OleDbType.UnsignedSmallInt
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                Case OleDbType.VarBinary
                    AddValidationType(result, _CBINARY, currentValidationType)
                    AddValidationType(result, _CBINARYIMAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                Case OleDbType.VarChar
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCREDITCARDDATE, currentValidationType)
                    AddValidationType(result, _CCREDITCARDNUMBER, currentValidationType)
                    AddValidationType(result, _CCOUNTRY, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CDATE, currentValidationType)
                    AddValidationType(result, _CEMAIL, currentValidationType)
                    AddValidationType(result, _CFILE, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPASSWORD, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSASTATE, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)
                    AddValidationType(result, _CWEBURL, currentValidationType)
                Case OleDbType.Variant
                    AddValidationType(result, _CBINARY, currentValidationType)
                    AddValidationType(result, _CBINARYIMAGE, currentValidationType)
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUNIQUEIDENTIFIER, currentValidationType)
                Case OleDbType.VarNumeric
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCREDITCARDNUMBER, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)
                Case OleDbType.VarWChar, OleDbType.WChar
                    AddValidationType(result, _CBOOLEAN, currentValidationType)
                    AddValidationType(result, _CCREDITCARDDATE, currentValidationType)
                    AddValidationType(result, _CCREDITCARDNUMBER, currentValidationType)
                    AddValidationType(result, _CCOUNTRY, currentValidationType)
                    AddValidationType(result, _CCURRENCY, currentValidationType)
                    AddValidationType(result, _CDATE, currentValidationType)
                    AddValidationType(result, _CEMAIL, currentValidationType)
                    AddValidationType(result, _CFILE, currentValidationType)
                    AddValidationType(result, _CNUMBER, currentValidationType)
                    AddValidationType(result, _CLATITUDE, currentValidationType)
                    AddValidationType(result, _CLONGITUDE, currentValidationType)
                    AddValidationType(result, _CPASSWORD, currentValidationType)
                    AddValidationType(result, _CPERCENTAGE, currentValidationType)
                    AddValidationType(result, _CSTRING, currentValidationType)
                    AddValidationType(result, _CUSAPHONENUMBER, currentValidationType)
                    AddValidationType(result, _CUSASTATE, currentValidationType)
                    AddValidationType(result, _CUSAZIPCODE, currentValidationType)
                    AddValidationType(result, _CWEBURL, currentValidationType)
            End Select
            ' The returned ArrayList holds only OptionValuePair items, so callers can convert it
            ' with ToArray(GetType(OptionValuePair)) as the dropdown builders do.
            Return result
        End Function

        ''' <summary>
        ''' Returns the Yes/No trim choices for validation types that hold user-entered text (and
        ''' Boolean), or an empty list for any other type, including unknown strings. An empty
        ''' result tells the caller not to draw a trim dropdown at all.
        ''' </summary>
        Friend Shared Function getSelectTrimFunction(ByVal type As String) As System.Collections.ArrayList
            Dim result As New ArrayList(2)
            Dim applies As Boolean

            applies = False
            Select Case type
                Case _CBINARY
                    applies = False
                Case _CBINARYIMAGE
                    applies = False
                Case _CBOOLEAN
                    applies = True
                Case _CCREDITCARDDATE
                    applies = False
                Case _CCREDITCARDNUMBER
                    applies = False
                Case _CCOUNTRY
                    applies = True
                Case _CCURRENCY
                    applies = False
                Case _CDATE
                    applies = False
                Case _CEMAIL
                    applies = True
                Case _CFILE
                    applies = True
                Case _CID
                    applies = False
                Case _CNUMBER
                    applies = False
                Case _CLATITUDE
                    applies = False
                Case _CLONGITUDE
                    applies = False
                Case _CPASSWORD
                    applies = True
                Case _CPERCENTAGE
                    applies = False
                Case _CSTRING
                    applies = True
                Case _CUNIQUEIDENTIFIER
                    applies = False
                Case _CUSAPHONENUMBER
                    applies = True
                Case _CUSASTATE
                    applies = True
                Case _CUSAZIPCODE
                    applies = True
                Case _CUSERID
                    applies = False
                Case _CVERYLARGESTRING
                    applies = False
                Case _CWEBURL
                    applies = True
                Case _CWORKFLOWID
                    applies = False
            End Select

            ' Option values are the literal "trim" and _CNOTRIMFUNC; the labels are what the user
            ' sees.
            If applies Then
                result.Add(New OptionValuePair("trim", "Yes"))
                result.Add(New OptionValuePair(_CNOTRIMFUNC, "No"))
            End If

            Return result
        End Function

        ''' <summary>
        ''' Renders the trim dropdown for grid row col. The current setting and type come from the
        ''' Definition, and the choices come from the shared overload above.
        ''' </summary>
        Private Function getSelectTrimFunction(ByVal col As Integer, ByVal XMLDefinition As Definition, ByVal state As controlState)

            Dim result As Object
            ' Appending the row index to the column tag gives each row's control its own name.
            Dim tag As String = Definition.GetTag(Definition.columnTags.FUNCTION_) & col
            Dim funcText As String
            Dim type As String
            Dim tabIndex As Integer
            funcText = XMLDefinition.GetValue(col, Definition.columnTags.FUNCTION_)
            type = XMLDefinition.GetValue(col, Definition.columnTags.TYPE)
            ' Uses the COL_FUNCTION block directly, while the case dropdown in the same column
            ' adds 200. Every trim dropdown therefore comes before every case dropdown in tab
            ' order.
            tabIndex = getTabIndex(col, columnType.COL_FUNCTION)

            ' The function column can hold several settings, so only the presence of NOTRIM is
            ' tested. For example, "upper,notrim" becomes _CNOTRIMFUNC, and text without it
            ' becomes _CTRIMFUNC.
            If funcText.ToUpper(CultureInfo.InvariantCulture).IndexOf("NOTRIM", StringComparison.InvariantCulture) >= 0 Then
                funcText = _CNOTRIMFUNC
            Else
                funcText = _CTRIMFUNC
            End If

            ' A dropdown is drawn when the column is set to no-trim, or when the control state is
            ' ENABLED or DISABLED.
            If funcText <> _CTRIMFUNC OrElse _
                state = controlState.ENABLED OrElse state = controlState.DISABLED Then
                Dim validFunctions As ArrayList = getSelectTrimFunction(type)
                ' A type with no trim choices produces an empty string rather than an empty
                ' dropdown.
                If validFunctions.Count > 0 Then
                    Return createDropDown(funcText, tag, 1, False, CType(validFunctions.ToArray(GetType(OptionValuePair)), OptionValuePair()),
                      "TABINDEX=" & tabIndex, state)


                End If
                Return ""
            Else
                Return result
            End If

        End Function

        ''' <summary>
        ''' Uses the same type table as the trim overload, so a type either offers both the trim and
        ''' case choices or neither. Unknown types return an empty list.
        ''' </summary>
        Friend Shared Function getSelectCaseFunction(ByVal type As String) As System.Collections.ArrayList
            Dim result As New ArrayList(5)
            Dim applies As Boolean
            Dim listOfFunctions() As String
            Dim funcText As String
            Dim displayText As String
            Dim disallowed As Boolean

            applies = False
            Select Case type
                Case _CBINARY
                    applies = False
                Case _CBINARYIMAGE
                    applies = False
                Case _CBOOLEAN
                    applies = True
                Case _CCREDITCARDDATE
                    applies = False
                Case _CCREDITCARDNUMBER
                    applies = False
                Case _CCOUNTRY
                    applies = True
                Case _CCURRENCY
                    applies = False
                Case _CDATE
                    applies = False
                Case _CEMAIL
                    applies = True
                Case _CFILE
                    applies = True
                Case _CID
                    applies = False
                Case _CNUMBER
                    applies = False
                Case _CLATITUDE
                    applies = False
                Case _CLONGITUDE
                    applies = False
                Case _CPASSWORD
                    applies = True
                Case _CPERCENTAGE
                    applies = False
                Case _CSTRING
                    applies = True
                Case _CUNIQUEIDENTIFIER
                    applies = False
                Case _CUSAPHONENUMBER
                    applies = True
                Case _CUSASTATE
                    applies = True
                Case _CUSAZIPCODE
                    applies = True
                Case _CUSERID
                    applies = False
                Case _CVERYLARGESTRING
                    applies = False
                Case _CWEBURL
                    applies = True
                Case _CWORKFLOWID
                    applies = False
            End Select

            ' The option values are the four case keys, in the order None, lowercase, uppercase,
            ' capitalize all.
            If applies Then
                listOfFunctions = New String(3) {_CNONEFUNC, _CLOWERFUNC, _CUPPERFUNC, _CCAPITALIZEALLFUNC}

                ' This loop runs only when applies is True, so each of the four functions in
                ' listOfFunctions is added.
                For Each funcText In listOfFunctions
                    disallowed = False
                    Select Case funcText
                        Case _CNONEFUNC
                            disallowed = Not applies 'never disallow???
                            displayText = "None"
                        Case _CLOWERFUNC
                            disallowed = Not applies 'never disallow???
                            displayText = "all lowercase"
                        Case _CUPPERFUNC
                            disallowed = Not applies 'never disallow???
                            displayText = "ALL UPPERCASE"
                        Case _CCAPITALIZEALLFUNC
                            disallowed = Not applies 'never disallow???
                            displayText = "Capitalize All Words"
                        Case Else
                            displayText = "ERROR!!!!!!!!"
                    End Select

                    If Not disallowed Then
                        result.Add(New OptionValuePair(funcText, displayText))
                    End If
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' Renders the case-conversion dropdown for grid row col from the same function text the
        ''' trim dropdown reads, so both controls describe parts of one stored value.
        ''' </summary>
        Private Function getSelectCaseFunction(ByVal col As Integer, ByVal XMLDefinition As Definition, ByVal state As controlState)

            Dim result As Object
            Dim tag As String = Definition.GetTag(Definition.columnTags.FUNCTION_) & col
            Dim funcText As String
            Dim type As String
            Dim tabIndex As Integer
            funcText = XMLDefinition.GetValue(col, Definition.columnTags.FUNCTION_)
            type = XMLDefinition.GetValue(col, Definition.columnTags.TYPE)
            ' The 200 offset puts case dropdowns after all trim dropdowns in the COL_FUNCTION
            ' block. For row 3 that is 6 * 400 + 3 + 200 = 2603.
            tabIndex = getTabIndex(col, columnType.COL_FUNCTION) + 200

            ' Tests run in this order and the first match wins. Text containing both LOWER and
            ' UPPER resolves to lowercase, and CAPITALIZE_SENTENCE is reached only when none of
            ' the earlier keys is present.
            If funcText.ToUpper(CultureInfo.InvariantCulture).IndexOf("LOWER", StringComparison.InvariantCulture) >= 0 Then
                funcText = _CLOWERFUNC
            ElseIf funcText.ToUpper(CultureInfo.InvariantCulture).IndexOf("UPPER", StringComparison.InvariantCulture) >= 0 Then
                funcText = _CUPPERFUNC
            ElseIf funcText.ToUpper(CultureInfo.InvariantCulture).IndexOf("CAPITALIZE_ALL", StringComparison.InvariantCulture) >= 0 OrElse _
                    funcText.ToUpper(CultureInfo.InvariantCulture).IndexOf(_CCAPITALIZEALLFUNC.ToUpper(CultureInfo.InvariantCulture), StringComparison.InvariantCulture) >= 0 Then
                ' Both the spelled-out CAPITALIZE_ALL and the stored key "title" map to
                ' _CCAPITALIZEALLFUNC, so either form in the definition selects Capitalize All
                ' Words.
                funcText = _CCAPITALIZEALLFUNC
            ElseIf funcText.ToUpper(CultureInfo.InvariantCulture).IndexOf("CAPITALIZE_SENTENCE", StringComparison.InvariantCulture) >= 0 Then
                funcText = _CCAPITALIZESENTENCEFUNC
            ElseIf funcText.ToUpper(CultureInfo.InvariantCulture).IndexOf("NONE", StringComparison.InvariantCulture) >= 0 Then
                funcText = ""
            Else
                funcText = ""
            End If

            ' A dropdown is drawn when a case function is set, or when the control state is
            ' ENABLED or DISABLED.
            If funcText <> _CNONEFUNC OrElse _
                    state = controlState.ENABLED OrElse state = controlState.DISABLED Then
                Dim validFunctions As ArrayList = getSelectCaseFunction(type)
                ' A type with no case choices produces an empty string instead of a dropdown.
                If validFunctions.Count = 0 Then Return ""
                Return createDropDown(funcText, tag, 1, False, CType(validFunctions.ToArray(GetType(OptionValuePair)), OptionValuePair()),
                  "TABINDEX=" & tabIndex, state)

            Else
                Return result
            End If

        End Function

    End Class
End Namespace
