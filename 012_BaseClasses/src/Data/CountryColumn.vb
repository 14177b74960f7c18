' Represents a string column whose values are country names, and turns user and database input
' into a canonical name before it is stored. Text entering through ParseValue or
' ParseDatabaseValue goes to the shared ParseVal. ParseVal tries a two-letter code lookup in
' GetCountry, then a single match from the shared Countries instance, then a few United States and
' United Kingdom abbreviations, and otherwise keeps the text as given. The resulting string is
' handed to the StringColumn parser. IsValidValue later accepts a non-null value only if the
' Countries instance recognizes it.
#Region "Imports statements"

Option Strict On
Option Explicit On

Imports BaseClasses.Util

Imports System.Web.UI
Imports Microsoft.VisualBasic
Imports System.Globalization
Imports System.Web
Imports System.Text.RegularExpressions

#End Region

Namespace Data

    ''' <summary>
    ''' A column holding country names
    ''' </summary>
    <Serializable()> _
     Public Class CountryColumn
        Inherits StringColumn

#Region "Member Variables"

        ''' <summary>
        ''' One Countries instance shared by every CountryColumn and used in two places: name
        ''' matching in ParseVal and the final membership check in IsValidValue. Being Shared, it is
        ''' not part of a column instance's serialized state. Being ReadOnly, it is created once
        ''' when the class is first used and never replaced.
        ''' </summary>
        Private Shared ReadOnly countriesObj As New Countries

#End Region

#Region "Properties"

        ''' <summary>
        ''' Reports Country rather than the string type of StringColumn. Code that switches on
        ''' ColumnType can then tell country columns apart, even though storage and base parsing are
        ''' those of a string column.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnType() As ColumnTypes
            Get
                Return ColumnTypes.Country
            End Get
        End Property

#End Region

#Region "Constructor(s)"

        ''' <summary>
        ''' Adds no state of its own: every argument goes unchanged to the StringColumn constructor,
        ''' and all country behaviour comes from the overrides below.
        ''' </summary>
        Public Sub New(ByVal columnNumber As Short, ByVal internalName As String, ByVal columnName As String, ByVal tableDef As TableDefinition, ByVal size As Integer, ByVal constraintString As String, ByVal operators As StringOperators, ByVal labelText As String)
            MyBase.New(columnNumber, internalName, columnName, tableDef, size, constraintString, operators, labelText)
        End Sub

        ''' <summary>
        ''' Produces a copy of this column
        ''' </summary>
        Public Overrides Function Clone() As Object
            ' The copy is built from this column's number, names, table, size, constraint string
            ' and operators, with an empty label text passed to the constructor.
            Dim result As New CountryColumn(Me.Number, Me.InternalName, Me.Name, Me.TableDefinition, Me.GetSize(), Me.GetConstraintString(), Me.GetOperators(), "")
            ' The remaining properties are initialized with this column as the source, after the
            ' constructor has already run.
            result.InitializePropertiesFromColumn(Me)
            Return result
        End Function

        ''' <summary>
        ''' Validation runs in three stages: conversion to native format, the inherited string
        ''' rules, and finally membership in the Countries list. A null value passes once the first
        ''' two stages accept it, so an empty country is allowed wherever the base rules allow it.
        ''' </summary>
        Public Overrides Function IsValidValue(ByVal value As ColumnValue) As Boolean

            ' Check if string is convertible to BaseClasses format for this column type
            Dim convertedValue As ColumnValue = ConvertToNativeFormat(value)

            ' A value that cannot be converted is rejected outright, before the base rules ever
            ' see it.
            If IsNothing(convertedValue) Then
                Return False
            End If
            ' Invoke base method
            If Not MyBase.IsValidValue(convertedValue) Then
                ' A failure in the inherited string rules short-circuits the country check
                ' entirely.
                Return False
            End If

            ' Null skips the Countries lookup because there is no name to compare.
            If convertedValue.IsNull Then
                Return True
            End If

            ' The converted value, not the caller's original, is what gets checked against the
            ' list.
            Dim val As String = convertedValue.ToString()

            'See if value is a valid country name 
            If Not (countriesObj.IsValid(val)) Then
                ' Text the Countries instance does not recognize fails here even though it passed
                ' every string rule. Free text that ParseVal kept as typed ends up at this check.
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Runs the input through ParseVal before the string parser sees it, so a code such as " de
        ''' " is stored as "Germany" rather than as the raw text. Any exception from either step,
        ''' including one already raised by ParseVal, is replaced with the invalid-value message for
        ''' this column.
        ''' </summary>
        Public Overrides Function ParseValue(ByVal s As String, ByVal format As String) As ColumnValue
            Try

                ' Nothing bypasses normalization and goes straight to the base parser, which
                ' decides how a missing value is represented.
                If IsNothing(s) Then
                    Return MyBase.ParseValue(s, format)
                End If

                ' ParseVal is called without a format string and returns an Object, which CStr
                ' turns back into a string. The format argument is used only by the base parser on
                ' the next line.
                Dim val As String = CStr(ParseVal(Me.Name, s, Me.ColumnValueType))
                Return MyBase.ParseValue(val, format)

            Catch ex As Exception
                ' Rethrow
                Throw New Exception(Resources.RU.GetErrMsg_InvalidColumnValue(Me))
            End Try
        End Function

        ''' <summary>
        ''' The base parser reads the raw database field first. Its text form is then passed back
        ''' through ParseValue rather than returned directly.
        ''' </summary>
        Public Overrides Function ParseDatabaseValue(ByVal value As Object) As ColumnValue
            ' Invoke base method
            Dim cv As ColumnValue = MyBase.ParseDatabaseValue(value)
            ' Because of this step, the database path parses the value twice: once as a raw field
            ' and once as text.
            Return Me.ParseValue(cv.ToString)
        End Function


#End Region

#Region "Other non-shared methods"

#End Region

#Region "Shared methods, variables and constructor"

        ''' <summary>
        ''' Verifies if string is convertible to a valid column value
        ''' Raises the same exceptions of <CODE>ParseValue</CODE>
        ''' </summary>
        Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode) As Object
            ' Forwards with a Nothing format, so callers of either overload end up in the
            ' four-argument version.
            Return ParseVal(columnName, value, outType, Nothing)
        End Function

        ''' <summary>
        ''' Resolves free text to a country name by trying three steps in order: a two-letter code,
        ''' a unique match from the Countries list, then a few dotted or three-letter abbreviations.
        ''' The first hit wins, and anything else is returned as given. The code and abbreviation
        ''' steps compare trimmed, upper-cased text, while the list lookup is given the trimmed text
        ''' in its original casing. For example, " us " becomes "US", GetCountry maps it to "United
        ''' States", and the abbreviation table is never reached.
        ''' </summary>
        Public Overloads Shared Function ParseVal(ByVal columnName As String, ByVal value As String, ByVal outType As TypeCode, ByVal format As String) As Object
            Dim result As Object
            Dim tmpVal As String
            Dim defaultValue As String

            ' Any exception inside the lookups is rethrown as a generic exception that carries
            ' only the invalid-value message for the named column. The original exception is not
            ' attached to it.
            Try

                ' Nothing is returned as Nothing, before the Trim call below could be reached with
                ' it.
                If value Is Nothing Then
                    Return Nothing
                End If

                ' First see if value is a defined code of a known countries.
                tmpVal = value.Trim().ToUpper(System.Globalization.CultureInfo.InvariantCulture())
                ' GetCountry matches exactly, so it depends on the trim and upper-casing above;
                ' "fr" and " FR" both become "FR" and map to "France". Using the invariant culture
                ' keeps the upper-casing independent of the current thread culture.
                defaultValue = GetCountry(tmpVal)


                ' GetCountry returns an empty string for any unknown text, including full names
                ' and longer abbreviations. That empty string is the signal to try the next step.
                If Not String.IsNullOrEmpty(defaultValue) Then
                    Return defaultValue
                End If


                ' Then, see if the value is equal to a real-world country name
                Dim items() As String = countriesObj.GetCountryList(value.Trim())

                ' Only an unambiguous result is accepted: a missing list, no match or several
                ' matches all fall through to the abbreviation check. The single entry returned
                ' replaces the input, so the stored value takes the list's spelling.
                If Not (IsNothing(items)) Then
                    If (items.Length = 1) Then
                        Return items(0)   ' we have a match
                    End If
                End If

                ' See if value is a common abbreviation for the United States or the United Kingdom
                ' but not one in common use in the Countries list
                Select Case value.Trim().ToUpper(System.Globalization.CultureInfo.InvariantCulture())
                    ' "US" and "UK" in these cases are already turned into "United States" and
                    ' "United Kingdom" by GetCountry above. In practice, this Select handles only
                    ' the dotted and three-letter forms such as "U.S.A." or "USA".
                    Case "U.S.A.", "U.S.A", "USA", "U.S.", "U.S", "US"
                        result = "United States Of America"
                        Return result
                    Case "U.K.", "U.K", "UK"
                        result = "United Kingdom"
                        Return result
                End Select

                ' Unrecognized text is kept exactly as passed in, untrimmed and in its original
                ' case. IsValidValue then rejects it later if the Countries list does not know it.
                result = value

            Catch ex As Exception
                ' Rethrow
                Throw New Exception(Resources.RU.GetErrMsg_InvalidColumnValue(columnName))
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Maps an exact two-letter uppercase code to a display name and returns an empty string
        ''' when nothing matches. Select Case compares strings under the default binary Option
        ''' Compare, so lowercase or padded input finds no case; callers must upper-case and trim
        ''' first, as ParseVal does. A Nothing argument also matches no case and yields the empty
        ''' string. "GB" and "UK" are separate entries with different display texts, "Great Britain
        ''' (UK)" and "United Kingdom".
        ''' </summary>
        Public Shared Function GetCountry(ByVal country As String) As String
            Dim result As String = ""
            Select Case country
                Case "AD"
                    result = "Andorra"
                Case "AE"
                    result = "United Arab Emirates"
                Case "AF"
                    result = "Afghanistan"
                Case "AG"
                    result = "Antigua and Barbuda"
                Case "AI"
                    result = "Anguilla"
                Case "AL"
                    result = "Albania"
                Case "AM"
                    result = "Armenia"
                Case "AN"
                    result = "Netherlands Antilles"
                Case "AO"
                    result = "Angola"
                Case "AQ"
                    result = "Antarctica"
                Case "AR"
                    result = "Argentina"
                Case "AS"
                    result = "American Samoa"
                Case "AT"
                    result = "Austria"
                Case "AU"
                    result = "Australia"
                Case "AW"
                    result = "Aruba"
                Case "AX"
                    result = "Aland Islands"
                Case "AZ"
                    result = "Azerbaijan"
                Case "BA"
                    result = "Bosnia and Herzegovina"
                Case "BB"
                    result = "Barbados"
                Case "BD"
                    result = "Bangladesh"
                Case "BE"
                    result = "Belgium"
                Case "BF"
                    result = "Burkina Faso"
                Case "BG"
                    result = "Bulgaria"
                Case "BH"
                    result = "Bahrain"
                Case "BI"
                    result = "Burundi"
                Case "BJ"
                    result = "Benin"
                Case "BM"
                    result = "Bermuda"
                Case "BN"
                    result = "Brunei Darussalam"
                Case "BO"
                    result = "Bolivia"
                Case "BR"
                    result = "Brazil"
                Case "BS"
                    result = "Bahamas"
                Case "BT"
                    result = "Bhutan"
                Case "BV"
                    result = "Bouvet Island"
                Case "BW"
                    result = "Botswana"
                Case "BY"
                    result = "Belarus"
                Case "BZ"
                    result = "Belize"
                Case "CA"
                    result = "Canada"
                Case "CC"
                    result = "Cocos (Keeling) Islands"
                Case "CD"
                    result = "Democratic Republic of the Congo"
                Case "CF"
                    result = "Central African Republic"
                Case "CG"
                    result = "Congo"
                Case "CH"
                    result = "Switzerland"
                Case "CI"
                    result = "Cote D'Ivoire (Ivory Coast)"
                Case "CK"
                    result = "Cook Islands"
                Case "CL"
                    result = "Chile"
                Case "CM"
                    result = "Cameroon"
                Case "CN"
                    result = "China"
                Case "CO"
                    result = "Colombia"
                Case "CR"
                    result = "Costa Rica"
                Case "CS"
                    result = "Serbia and Montenegro"
                Case "CU"
                    result = "Cuba"
                Case "CV"
                    result = "Cape Verde"
                Case "CX"
                    result = "Christmas Island"
                Case "CY"
                    result = "Cyprus"
                Case "CZ"
                    result = "Czech Republic"
                Case "DE"
                    result = "Germany"
                Case "DJ"
                    result = "Djibouti"
                Case "DK"
                    result = "Denmark"
                Case "DM"
                    result = "Dominica"
                Case "DO"
                    result = "Dominican Republic"
                Case "DZ"
                    result = "Algeria"
                Case "EC"
                    result = "Ecuador"
                Case "EE"
                    result = "Estonia"
                Case "EG"
                    result = "Egypt"
                Case "EH"
                    result = "Western Sahara"
                Case "ER"
                    result = "Eritrea"
                Case "ES"
                    result = "Spain"
                Case "ET"
                    result = "Ethiopia"
                Case "FI"
                    result = "Finland"
                Case "FJ"
                    result = "Fiji"
                Case "FK"
                    result = "Falkland Islands (Malvinas)"
                Case "FM"
                    result = "Federated States of Micronesia"
                Case "FO"
                    result = "Faroe Islands"
                Case "FR"
                    result = "France"
                Case "FX"
                    result = "France, Metropolitan"
                Case "GA"
                    result = "Gabon"
                Case "GB"
                    result = "Great Britain (UK)"
                Case "GD"
                    result = "Grenada"
                Case "GE"
                    result = "Georgia"
                Case "GF"
                    result = "French Guiana"
                Case "GH"
                    result = "Ghana"
                Case "GI"
                    result = "Gibraltar"
                Case "GL"
                    result = "Greenland"
                Case "GM"
                    result = "Gambia"
                Case "GN"
                    result = "Guinea"
                Case "GP"
                    result = "Guadeloupe"
                Case "GQ"
                    result = "Equatorial Guinea"
                Case "GR"
                    result = "Greece"
                Case "GS"
                    result = "S. Georgia and S. Sandwich Islands"
                Case "GT"
                    result = "Guatemala"
                Case "GU"
                    result = "Guam"
                Case "GW"
                    result = "Guinea-Bissau"
                Case "GY"
                    result = "Guyana"
                Case "HK"
                    result = "Hong Kong"
                Case "HM"
                    result = "Heard Island and McDonald Islands"
                Case "HN"
                    result = "Honduras"
                Case "HR"
                    result = "Croatia (Hrvatska)"
                Case "HT"
                    result = "Haiti"
                Case "HU"
                    result = "Hungary"
                Case "ID"
                    result = "Indonesia"
                Case "IE"
                    result = "Ireland"
                Case "IL"
                    result = "Israel"
                Case "IN"
                    result = "India"
                Case "IO"
                    result = "British Indian Ocean Territory"
                Case "IQ"
                    result = "Iraq"
                Case "IR"
                    result = "Iran"
                Case "IS"
                    result = "Iceland"
                Case "IT"
                    result = "Italy"
                Case "JM"
                    result = "Jamaica"
                Case "JO"
                    result = "Jordan"
                Case "JP"
                    result = "Japan"
                Case "KE"
                    result = "Kenya"
                Case "KG"
                    result = "Kyrgyzstan"
                Case "KH"
                    result = "Cambodia"
                Case "KI"
                    result = "Kiribati"
                Case "KM"
                    result = "Comoros"
                Case "KN"
                    result = "Saint Kitts and Nevis"
                Case "KP"
                    result = "Korea (North)"
                Case "KR"
                    result = "Korea (South)"
                Case "KW"
                    result = "Kuwait"
                Case "KY"
                    result = "Cayman Islands"
                Case "KZ"
                    result = "Kazakhstan"
                Case "LA"
                    result = "Laos"
                Case "LB"
                    result = "Lebanon"
                Case "LC"
                    result = "Saint Lucia"
                Case "LI"
                    result = "Liechtenstein"
                Case "LK"
                    result = "Sri Lanka"
                Case "LR"
                    result = "Liberia"
                Case "LS"
                    result = "Lesotho"
                Case "LT"
                    result = "Lithuania"
                Case "LU"
                    result = "Luxembourg"
                Case "LV"
                    result = "Latvia"
                Case "LY"
                    result = "Libya"
                Case "MA"
                    result = "Morocco"
                Case "MC"
                    result = "Monaco"
                Case "MD"
                    result = "Moldova"
                Case "MG"
                    result = "Madagascar"
                Case "MH"
                    result = "Marshall Islands"
                Case "MK"
                    result = "Macedonia"
                Case "ML"
                    result = "Mali"
                Case "MM"
                    result = "Myanmar"
                Case "MN"
                    result = "Mongolia"
                Case "MO"
                    result = "Macao"
                Case "MP"
                    result = "Northern Mariana Islands"
                Case "MQ"
                    result = "Martinique"
                Case "MR"
                    result = "Mauritania"
                Case "MS"
                    result = "Montserrat"
                Case "MT"
                    result = "Malta"
                Case "MU"
                    result = "Mauritius"
                Case "MV"
                    result = "Maldives"
                Case "MW"
                    result = "Malawi"
                Case "MX"
                    result = "Mexico"
                Case "MY"
                    result = "Malaysia"
                Case "MZ"
                    result = "Mozambique"
                Case "NA"
                    result = "Namibia"
                Case "NC"
                    result = "New Caledonia"
                Case "NE"
                    result = "Niger"
                Case "NF"
                    result = "Norfolk Island"
                Case "NG"
                    result = "Nigeria"
                Case "NI"
                    result = "Nicaragua"
                Case "NL"
                    result = "Netherlands"
                Case "NO"
                    result = "Norway"
                Case "NP"
                    result = "Nepal"
                Case "NR"
                    result = "Nauru"
                Case "NU"
                    result = "Niue"
                Case "NZ"
                    result = "New Zealand (Aotearoa)"
                Case "OM"
                    result = "Oman"
                Case "PA"
                    result = "Panama"
                Case "PE"
                    result = "Peru"
                Case "PF"
                    result = "French Polynesia"
                Case "PG"
                    result = "Papua New Guinea"
                Case "PH"
                    result = "Philippines"
                Case "PK"
                    result = "Pakistan"
                Case "PL"
                    result = "Poland"
                Case "PM"
                    result = "Saint Pierre and Miquelon"
                Case "PN"
                    result = "Pitcairn"
                Case "PR"
                    result = "Puerto Rico"
                Case "PS"
                    result = "Palestinian Territory"
                Case "PT"
                    result = "Portugal"
                Case "PW"
                    result = "Palau"
                Case "PY"
                    result = "Paraguay"
                Case "QA"
                    result = "Qatar"
                Case "RE"
                    result = "Reunion"
                Case "RO"
                    result = "Romania"
                Case "RU"
                    result = "Russian Federation"
                Case "RW"
                    result = "Rwanda"
                Case "SA"
                    result = "Saudi Arabia"
                Case "SB"
                    result = "Solomon Islands"
                Case "SC"
                    result = "Seychelles"
                Case "SD"
                    result = "Sudan"
                Case "SE"
                    result = "Sweden"
                Case "SG"
                    result = "Singapore"
                Case "SH"
                    result = "Saint Helena"
                Case "SI"
                    result = "Slovenia"
                Case "SJ"
                    result = "Svalbard and Jan Mayen"
                Case "SK"
                    result = "Slovakia"
                Case "SL"
                    result = "Sierra Leone"
                Case "SM"
                    result = "San Marino"
                Case "SN"
                    result = "Senegal"
                Case "SO"
                    result = "Somalia"
                Case "SR"
                    result = "Suriname"
                Case "ST"
                    result = "Sao Tome and Principe"
                Case "SU"
                    result = "USSR (former)"
                Case "SV"
                    result = "El Salvador"
                Case "SY"
                    result = "Syria"
                Case "SZ"
                    result = "Swaziland"
                Case "TC"
                    result = "Turks and Caicos Islands"
                Case "TD"
                    result = "Chad"
                Case "TF"
                    result = "French Southern Territories"
                Case "TG"
                    result = "Togo"
                Case "TH"
                    result = "Thailand"
                Case "TJ"
                    result = "Tajikistan"
                Case "TK"
                    result = "Tokelau"
                Case "TL"
                    result = "Timor-Leste"
                Case "TM"
                    result = "Turkmenistan"
                Case "TN"
                    result = "Tunisia"
                Case "TO"
                    result = "Tonga"
                Case "TP"
                    result = "East Timor"
                Case "TR"
                    result = "Turkey"
                Case "TT"
                    result = "Trinidad and Tobago"
                Case "TV"
                    result = "Tuvalu"
                Case "TW"
                    result = "Taiwan"
                Case "TZ"
                    result = "Tanzania"
                Case "UA"
                    result = "Ukraine"
                Case "UG"
                    result = "Uganda"
                Case "UK"
                    result = "United Kingdom"
                Case "UM"
                    result = "United States Minor Outlying Islands"
                Case "US"
                    result = "United States"
                Case "UY"
                    result = "Uruguay"
                Case "UZ"
                    result = "Uzbekistan"
                Case "VA"
                    result = "Vatican City State (Holy See)"
                Case "VC"
                    result = "Saint Vincent and the Grenadines"
                Case "VE"
                    result = "Venezuela"
                Case "VG"
                    result = "Virgin Islands (British)"
                Case "VI"
                    result = "Virgin Islands (U.S.)"
                Case "VN"
                    result = "Viet Nam"
                Case "VU"
                    result = "Vanuatu"
                Case "WF"
                    result = "Wallis and Futuna"
                Case "WS"
                    result = "Samoa"
                Case "YE"
                    result = "Yemen"
                Case "YT"
                    result = "Mayotte"
                Case "YU"
                    result = "Yugoslavia (former)"
                Case "ZA"
                    result = "South Africa"
                Case "ZM"
                    result = "Zambia"
                Case "ZR"
                    result = "Zaire (former)"
                Case "ZW"
                    result = "Zimbabwe"
            End Select
            ' result still holds its initial empty string when no Case matched.
            Return result
        End Function

        ''' <summary>
        ''' Convenience overload that formats with no format string.
        ''' </summary>
        Public Overloads Shared Function FormatVal(ByVal value As Object) As String
            Return FormatVal(value, Nothing)
        End Function

        ''' <summary>
        ''' Ignores the format argument and returns the value converted with CStr, so a country is
        ''' displayed exactly as parsing left it.
        ''' </summary>
        Public Overloads Shared Function FormatVal(ByVal value As Object, ByVal format As String) As String
            Return CStr(value)
        End Function

#End Region

    End Class

End Namespace
