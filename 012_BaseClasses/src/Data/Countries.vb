' Builds an in-memory DataTable of 219 country names for each new instance and answers three
' questions against it: whether some text exactly names a country, which countries contain a
' fragment, and what the whole list is. Each row holds a display name next to a hand-typed
' upper-case copy. Both lookups upper-case the caller's text with the invariant culture, pass it
' through RDbAdapterUtils.Encode, and filter the upper-case column with DataTable.Select, then
' read back display names. The constructor fills the table once, and no method changes the rows
' afterwards.
#Region "Imports statements"

Imports System.Globalization

Imports BaseClasses.Data.SqlProvider
#End Region


Namespace Data


	''' <summary>
	''' Holds a fixed list of country names and provides
	''' methods to validate and search them.
	''' </summary>

	Public Class Countries

#Region "Private Variables"

        Private ReadOnly DATA_TABLE As Integer = 0
        ''' <summary>
        ''' Column positions used when filling and reading rows. They are correct only because
        ''' Initialize adds the display column first and the upper-case column second. Swapping
        ''' those two Columns.Add calls would put each name into the wrong column.
        ''' </summary>
        Private ReadOnly COUNTRY_IDX As Integer = 0
        Private ReadOnly COUNTRY_UPPER_IDX As Integer = 1
        ''' <summary>
        ''' Column names that are placed raw inside the filter strings built by IsValid and
        ''' GetCountryList. The upper-case name must stay a plain identifier, because a name with
        ''' spaces would need brackets in a DataTable expression.
        ''' </summary>
        Private ReadOnly COUNTRY_COL_NAME As String = "COUNTRY_NAME"
        Private ReadOnly COUNTRY_COL_NAME_UPPER As String = "COUNTRY_NAME_UPPER"
        ''' <summary>
        ''' The single store behind every query. It is Nothing only until the constructor's call to
        ''' Initialize replaces it. Each instance builds its own copy, so two Countries objects
        ''' never share rows.
        ''' </summary>
        Private countriesDataTable As DataTable = Nothing

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Fills the table immediately, so a new instance is ready for IsValid and both
        ''' GetCountryList overloads with no further setup call. The cost of adding every row is
        ''' paid again on each construction.
        ''' </summary>
        Public Sub New()
            Initialize()
        End Sub

#End Region

#Region "Properties for Country"

        ''' <summary>
        ''' Creates a fresh two-column table and appends the countries one row at a time, in the
        ''' order written here. No primary key or sort is set, so this order is the order
        ''' GetCountryList returns results in. An entry placed out of alphabetical position will
        ''' also appear out of position in every returned list.
        ''' </summary>
        Private Sub Initialize()
            ' Assigning a new table instead of adding to the old one means this method always
            ' starts from zero rows, so the count depends only on the entries below.
            countriesDataTable = New DataTable

            ' Type.GetType with the full type name resolves to String, so both columns hold
            ' strings. The add order makes this column index 0 and the next one index 1, matching
            ' COUNTRY_IDX and COUNTRY_UPPER_IDX.
            countriesDataTable.Columns.Add(COUNTRY_COL_NAME, System.Type.GetType("System.String"))
            countriesDataTable.Columns.Add(COUNTRY_COL_NAME_UPPER, System.Type.GetType("System.String"))

            ' Every entry follows the same pattern: get a new row shaped to the table, set the
            ' display name and its upper-case twin, then add the row. Lookups compare only against
            ' the hand-typed upper value, so it must equal the invariant upper-casing of the
            ' display name. For example, 'Afghanistan'.ToUpper(InvariantCulture) gives
            ' AFGHANISTAN, which matches the stored value.
            Dim row As DataRow = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Afghanistan"
            row(COUNTRY_UPPER_IDX) = "AFGHANISTAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Albania"
            row(COUNTRY_UPPER_IDX) = "ALBANIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Algeria"
            row(COUNTRY_UPPER_IDX) = "ALGERIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Andorra"
            row(COUNTRY_UPPER_IDX) = "ANDORRA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Angola"
            row(COUNTRY_UPPER_IDX) = "ANGOLA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Anguilla"
            row(COUNTRY_UPPER_IDX) = "ANGUILLA"
            countriesDataTable.Rows.Add(row)

            ' Exact matching in IsValid needs the whole text, including the ampersand and the
            ' parenthesised note, so 'Antigua and Barbuda' is rejected. GetCountryList('antigua')
            ' still finds this row through its substring pattern.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Antigua & Barbuda (Inc. Redonda)"
            row(COUNTRY_UPPER_IDX) = "ANTIGUA & BARBUDA (INC. REDONDA)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Argentina"
            row(COUNTRY_UPPER_IDX) = "ARGENTINA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Armenia"
            row(COUNTRY_UPPER_IDX) = "ARMENIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Aruba"
            row(COUNTRY_UPPER_IDX) = "ARUBA"
            countriesDataTable.Rows.Add(row)

            ' A search for 'helena' returns this row and Saint Helena further down, in table
            ' order, because ASCENSION (ST. HELENA) contains HELENA just as SAINT HELENA does.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Ascension (St. Helena)"
            row(COUNTRY_UPPER_IDX) = "ASCENSION (ST. HELENA)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Australia"
            row(COUNTRY_UPPER_IDX) = "AUSTRALIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Austria"
            row(COUNTRY_UPPER_IDX) = "AUSTRIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Azerbaijan"
            row(COUNTRY_UPPER_IDX) = "AZERBAIJAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Azores"
            row(COUNTRY_UPPER_IDX) = "AZORES"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Bahamas"
            row(COUNTRY_UPPER_IDX) = "BAHAMAS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Bahrain"
            row(COUNTRY_UPPER_IDX) = "BAHRAIN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Bangladesh"
            row(COUNTRY_UPPER_IDX) = "BANGLADESH"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Barbados"
            row(COUNTRY_UPPER_IDX) = "BARBADOS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Belarus"
            row(COUNTRY_UPPER_IDX) = "BELARUS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Belgium"
            row(COUNTRY_UPPER_IDX) = "BELGIUM"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Belize"
            row(COUNTRY_UPPER_IDX) = "BELIZE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Benin"
            row(COUNTRY_UPPER_IDX) = "BENIN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Bermuda"
            row(COUNTRY_UPPER_IDX) = "BERMUDA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Bhutan"
            row(COUNTRY_UPPER_IDX) = "BHUTAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Bolivia"
            row(COUNTRY_UPPER_IDX) = "BOLIVIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Bosnia-Herzegovina"
            row(COUNTRY_UPPER_IDX) = "BOSNIA-HERZEGOVINA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Botswana"
            row(COUNTRY_UPPER_IDX) = "BOTSWANA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Brazil"
            row(COUNTRY_UPPER_IDX) = "BRAZIL"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "British Virgin Islands"
            row(COUNTRY_UPPER_IDX) = "BRITISH VIRGIN ISLANDS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Brunei Darussalem"
            row(COUNTRY_UPPER_IDX) = "BRUNEI DARUSSALEM"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Bulgaria"
            row(COUNTRY_UPPER_IDX) = "BULGARIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Burkina Faso"
            row(COUNTRY_UPPER_IDX) = "BURKINA FASO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Burma (Myanmar)"
            row(COUNTRY_UPPER_IDX) = "BURMA (MYANMAR)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Burundi"
            row(COUNTRY_UPPER_IDX) = "BURUNDI"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Cambodia"
            row(COUNTRY_UPPER_IDX) = "CAMBODIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Cameroon"
            row(COUNTRY_UPPER_IDX) = "CAMEROON"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Canada"
            row(COUNTRY_UPPER_IDX) = "CANADA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Cape Verde"
            row(COUNTRY_UPPER_IDX) = "CAPE VERDE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Cayman Islands"
            row(COUNTRY_UPPER_IDX) = "CAYMAN ISLANDS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Central African Republic"
            row(COUNTRY_UPPER_IDX) = "CENTRAL AFRICAN REPUBLIC"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Chad"
            row(COUNTRY_UPPER_IDX) = "CHAD"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Chile"
            row(COUNTRY_UPPER_IDX) = "CHILE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "China"
            row(COUNTRY_UPPER_IDX) = "CHINA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Colombia"
            row(COUNTRY_UPPER_IDX) = "COLOMBIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Comoros"
            row(COUNTRY_UPPER_IDX) = "COMOROS"
            countriesDataTable.Rows.Add(row)

            ' The two Congo rows keep this written order, not sorted order. So
            ' GetCountryList('congo') returns the Democratic Republic first and Brazzaville
            ' second.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Congo, Democratic Republic of the"
            row(COUNTRY_UPPER_IDX) = "CONGO, DEMOCRATIC REPUBLIC OF THE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Congo (Brazzaville), Republic of the"
            row(COUNTRY_UPPER_IDX) = "CONGO (BRAZZAVILLE), REPUBLIC OF THE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Corsica"
            row(COUNTRY_UPPER_IDX) = "CORSICA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Costa Rica"
            row(COUNTRY_UPPER_IDX) = "COSTA RICA"
            countriesDataTable.Rows.Add(row)

            ' This name contains an apostrophe, which DataTable filter expressions use to delimit
            ' string literals. Whether a lookup for it succeeds therefore depends on how
            ' RDbAdapterUtils.Encode renders the quote. GetCountryList strips apostrophes only
            ' from the two ends of the encoded text.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Cote d'Ivoire"
            row(COUNTRY_UPPER_IDX) = "COTE D'IVOIRE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Croatia"
            row(COUNTRY_UPPER_IDX) = "CROATIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Cuba"
            row(COUNTRY_UPPER_IDX) = "CUBA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Cyprus"
            row(COUNTRY_UPPER_IDX) = "CYPRUS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Czech Republic"
            row(COUNTRY_UPPER_IDX) = "CZECH REPUBLIC"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Denmark"
            row(COUNTRY_UPPER_IDX) = "DENMARK"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Djibouti"
            row(COUNTRY_UPPER_IDX) = "DJIBOUTI"
            countriesDataTable.Rows.Add(row)

            ' IsValid('Dominica') matches only this row, because it compares the whole column with
            ' '='. GetCountryList('dominica') returns both Dominica and Dominican Republic, since
            ' DOMINICAN REPUBLIC contains DOMINICA.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Dominica"
            row(COUNTRY_UPPER_IDX) = "DOMINICA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Dominican Republic"
            row(COUNTRY_UPPER_IDX) = "DOMINICAN REPUBLIC"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "East Timor (Indonesia)"
            row(COUNTRY_UPPER_IDX) = "EAST TIMOR (INDONESIA)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Ecuador"
            row(COUNTRY_UPPER_IDX) = "ECUADOR"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Egypt"
            row(COUNTRY_UPPER_IDX) = "EGYPT"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "El Salvador"
            row(COUNTRY_UPPER_IDX) = "EL SALVADOR"
            countriesDataTable.Rows.Add(row)

            ' A fragment search for 'guinea' returns four rows in table order: Equatorial Guinea,
            ' Guinea, Guinea Bissau and Papua New Guinea. Each of their upper-case values contains
            ' GUINEA somewhere.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Equatorial Guinea"
            row(COUNTRY_UPPER_IDX) = "EQUATORIAL GUINEA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Eritrea"
            row(COUNTRY_UPPER_IDX) = "ERITREA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Estonia"
            row(COUNTRY_UPPER_IDX) = "ESTONIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Ethiopia"
            row(COUNTRY_UPPER_IDX) = "ETHIOPIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Falkland Islands"
            row(COUNTRY_UPPER_IDX) = "FALKLAND ISLANDS"
            countriesDataTable.Rows.Add(row)

            ' The parenthesised qualifier is part of the stored value, so IsValid('Faroe Islands')
            ' is rejected. Only 'Faroe Islands (Denmark)', in any letter case, is accepted.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Faroe Islands (Denmark)"
            row(COUNTRY_UPPER_IDX) = "FAROE ISLANDS (DENMARK)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Fiji"
            row(COUNTRY_UPPER_IDX) = "FIJI"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Finland"
            row(COUNTRY_UPPER_IDX) = "FINLAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "France"
            row(COUNTRY_UPPER_IDX) = "FRANCE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "French Guiana"
            row(COUNTRY_UPPER_IDX) = "FRENCH GUIANA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "French Polynesia"
            row(COUNTRY_UPPER_IDX) = "FRENCH POLYNESIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Gabon"
            row(COUNTRY_UPPER_IDX) = "GABON"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Gambia"
            row(COUNTRY_UPPER_IDX) = "GAMBIA"
            countriesDataTable.Rows.Add(row)

            ' Names with a comma and a qualifier must be given in full to pass IsValid, so
            ' 'Georgia' alone is rejected. The fragment search still returns this row.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Georgia, Republic of"
            row(COUNTRY_UPPER_IDX) = "GEORGIA, REPUBLIC OF"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Germany"
            row(COUNTRY_UPPER_IDX) = "GERMANY"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Ghana"
            row(COUNTRY_UPPER_IDX) = "GHANA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Gibraltar"
            row(COUNTRY_UPPER_IDX) = "GIBRALTAR"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Greece"
            row(COUNTRY_UPPER_IDX) = "GREECE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Greenland"
            row(COUNTRY_UPPER_IDX) = "GREENLAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Grenada"
            row(COUNTRY_UPPER_IDX) = "GRENADA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Guadeloupe"
            row(COUNTRY_UPPER_IDX) = "GUADELOUPE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Guatemala"
            row(COUNTRY_UPPER_IDX) = "GUATEMALA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Guinea"
            row(COUNTRY_UPPER_IDX) = "GUINEA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Guinea Bissau"
            row(COUNTRY_UPPER_IDX) = "GUINEA BISSAU"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Guyana"
            row(COUNTRY_UPPER_IDX) = "GUYANA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Haiti"
            row(COUNTRY_UPPER_IDX) = "HAITI"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Honduras"
            row(COUNTRY_UPPER_IDX) = "HONDURAS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Hong Kong"
            row(COUNTRY_UPPER_IDX) = "HONG KONG"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Hungary"
            row(COUNTRY_UPPER_IDX) = "HUNGARY"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Iceland"
            row(COUNTRY_UPPER_IDX) = "ICELAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "India"
            row(COUNTRY_UPPER_IDX) = "INDIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Indonesia"
            row(COUNTRY_UPPER_IDX) = "INDONESIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Iran"
            row(COUNTRY_UPPER_IDX) = "IRAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Iraq"
            row(COUNTRY_UPPER_IDX) = "IRAQ"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Ireland"
            row(COUNTRY_UPPER_IDX) = "IRELAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Israel"
            row(COUNTRY_UPPER_IDX) = "ISRAEL"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Italy"
            row(COUNTRY_UPPER_IDX) = "ITALY"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Jamaica"
            row(COUNTRY_UPPER_IDX) = "JAMAICA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Japan"
            row(COUNTRY_UPPER_IDX) = "JAPAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Jordan"
            row(COUNTRY_UPPER_IDX) = "JORDAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Kazakhstan"
            row(COUNTRY_UPPER_IDX) = "KAZAKHSTAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Kenya"
            row(COUNTRY_UPPER_IDX) = "KENYA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Kiribati"
            row(COUNTRY_UPPER_IDX) = "KIRIBATI"
            countriesDataTable.Rows.Add(row)

            ' Both Korea rows contain KOREA, so GetCountryList('korea') returns North and then
            ' South. IsValid needs the whole text with its punctuation, such as 'Korea, Republic
            ' of (South)'.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Korea, Dem. Peoples Rep. (North)"
            row(COUNTRY_UPPER_IDX) = "KOREA, DEM. PEOPLES REP. (NORTH)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Korea, Republic of (South)"
            row(COUNTRY_UPPER_IDX) = "KOREA, REPUBLIC OF (SOUTH)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Kuwait"
            row(COUNTRY_UPPER_IDX) = "KUWAIT"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Kyrgyzstan"
            row(COUNTRY_UPPER_IDX) = "KYRGYZSTAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Laos"
            row(COUNTRY_UPPER_IDX) = "LAOS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Latvia"
            row(COUNTRY_UPPER_IDX) = "LATVIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Lebanon"
            row(COUNTRY_UPPER_IDX) = "LEBANON"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Lesotho"
            row(COUNTRY_UPPER_IDX) = "LESOTHO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Liberia"
            row(COUNTRY_UPPER_IDX) = "LIBERIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Libya"
            row(COUNTRY_UPPER_IDX) = "LIBYA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Liechtenstein"
            row(COUNTRY_UPPER_IDX) = "LIECHTENSTEIN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Lithuania"
            row(COUNTRY_UPPER_IDX) = "LITHUANIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Luxembourg"
            row(COUNTRY_UPPER_IDX) = "LUXEMBOURG"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Macao"
            row(COUNTRY_UPPER_IDX) = "MACAO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Macedonia, Republic of"
            row(COUNTRY_UPPER_IDX) = "MACEDONIA, REPUBLIC OF"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Madagascar"
            row(COUNTRY_UPPER_IDX) = "MADAGASCAR"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Madeira Islands (Portugal)"
            row(COUNTRY_UPPER_IDX) = "MADEIRA ISLANDS (PORTUGAL)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Malawi"
            row(COUNTRY_UPPER_IDX) = "MALAWI"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Malaysia"
            row(COUNTRY_UPPER_IDX) = "MALAYSIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Maldives"
            row(COUNTRY_UPPER_IDX) = "MALDIVES"
            countriesDataTable.Rows.Add(row)

            ' Fragment matching is plain substring matching. So GetCountryList('mali') returns
            ' Mali and also Somalia, because SOMALIA contains MALI, with Mali first in table
            ' order.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Mali"
            row(COUNTRY_UPPER_IDX) = "MALI"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Malta"
            row(COUNTRY_UPPER_IDX) = "MALTA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Martinique"
            row(COUNTRY_UPPER_IDX) = "MARTINIQUE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Mauritania"
            row(COUNTRY_UPPER_IDX) = "MAURITANIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Mauritius"
            row(COUNTRY_UPPER_IDX) = "MAURITIUS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Mexico"
            row(COUNTRY_UPPER_IDX) = "MEXICO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Moldova"
            row(COUNTRY_UPPER_IDX) = "MOLDOVA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Monaco"
            row(COUNTRY_UPPER_IDX) = "MONACO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Mongolia"
            row(COUNTRY_UPPER_IDX) = "MONGOLIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Monserrat"
            row(COUNTRY_UPPER_IDX) = "MONSERRAT"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Morocco"
            row(COUNTRY_UPPER_IDX) = "MOROCCO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Mozambique"
            row(COUNTRY_UPPER_IDX) = "MOZAMBIQUE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Namibia"
            row(COUNTRY_UPPER_IDX) = "NAMIBIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Nauru"
            row(COUNTRY_UPPER_IDX) = "NAURU"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Nepal"
            row(COUNTRY_UPPER_IDX) = "NEPAL"
            countriesDataTable.Rows.Add(row)

            ' GetCountryList('netherlands') returns this row and Netherlands Antilles. IsValid
            ' accepts each of them only by its full name.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Netherlands"
            row(COUNTRY_UPPER_IDX) = "NETHERLANDS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Netherlands Antilles"
            row(COUNTRY_UPPER_IDX) = "NETHERLANDS ANTILLES"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "New Caledonia"
            row(COUNTRY_UPPER_IDX) = "NEW CALEDONIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "New Zealand"
            row(COUNTRY_UPPER_IDX) = "NEW ZEALAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Nicaragua"
            row(COUNTRY_UPPER_IDX) = "NICARAGUA"
            countriesDataTable.Rows.Add(row)

            ' IsValid('niger') accepts only this row. GetCountryList('niger') returns Niger and
            ' Nigeria, since NIGERIA begins with NIGER.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Niger"
            row(COUNTRY_UPPER_IDX) = "NIGER"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Nigeria"
            row(COUNTRY_UPPER_IDX) = "NIGERIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Norway"
            row(COUNTRY_UPPER_IDX) = "NORWAY"
            countriesDataTable.Rows.Add(row)

            ' GetCountryList('oman') returns Oman followed by Romania, because ROMANIA contains
            ' OMAN as a substring.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Oman"
            row(COUNTRY_UPPER_IDX) = "OMAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Pakistan"
            row(COUNTRY_UPPER_IDX) = "PAKISTAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Panama"
            row(COUNTRY_UPPER_IDX) = "PANAMA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Papua New Guinea"
            row(COUNTRY_UPPER_IDX) = "PAPUA NEW GUINEA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Paraguay"
            row(COUNTRY_UPPER_IDX) = "PARAGUAY"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Peru"
            row(COUNTRY_UPPER_IDX) = "PERU"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Philippines"
            row(COUNTRY_UPPER_IDX) = "PHILIPPINES"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Pitcairn Islands"
            row(COUNTRY_UPPER_IDX) = "PITCAIRN ISLANDS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Poland"
            row(COUNTRY_UPPER_IDX) = "POLAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Portugal"
            row(COUNTRY_UPPER_IDX) = "PORTUGAL"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Qatar"
            row(COUNTRY_UPPER_IDX) = "QATAR"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Reunion"
            row(COUNTRY_UPPER_IDX) = "REUNION"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Romania"
            row(COUNTRY_UPPER_IDX) = "ROMANIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Russia"
            row(COUNTRY_UPPER_IDX) = "RUSSIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Rwanda"
            row(COUNTRY_UPPER_IDX) = "RWANDA"
            countriesDataTable.Rows.Add(row)

            ' The five rows beginning with SAINT are next to each other here, so a search for
            ' 'saint' returns them together in this order. Ascension (St. Helena) is not among
            ' them, because it writes the word as ST.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Saint Christopher (St.Kitts) & Nevis"
            row(COUNTRY_UPPER_IDX) = "SAINT CHRISTOPHER (ST.KITTS) & NEVIS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Saint Helena"
            row(COUNTRY_UPPER_IDX) = "SAINT HELENA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Saint Lucia"
            row(COUNTRY_UPPER_IDX) = "SAINT LUCIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Saint Pierre & Miquelon"
            row(COUNTRY_UPPER_IDX) = "SAINT PIERRE & MIQUELON"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Saint Vincent & the Grenadines"
            row(COUNTRY_UPPER_IDX) = "SAINT VINCENT & THE GRENADINES"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "San Marino"
            row(COUNTRY_UPPER_IDX) = "SAN MARINO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Sao Tome & Principe"
            row(COUNTRY_UPPER_IDX) = "SAO TOME & PRINCIPE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Saudi Arabia"
            row(COUNTRY_UPPER_IDX) = "SAUDI ARABIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Senegal"
            row(COUNTRY_UPPER_IDX) = "SENEGAL"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Serbia-Montenegro (Yugoslavia)"
            row(COUNTRY_UPPER_IDX) = "SERBIA-MONTENEGRO (YUGOSLAVIA)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Seychelles"
            row(COUNTRY_UPPER_IDX) = "SEYCHELLES"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Sierra Leone"
            row(COUNTRY_UPPER_IDX) = "SIERRA LEONE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Singapore"
            row(COUNTRY_UPPER_IDX) = "SINGAPORE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Slovak Republic (Slovakia)"
            row(COUNTRY_UPPER_IDX) = "SLOVAK REPUBLIC (SLOVAKIA)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Slovenia"
            row(COUNTRY_UPPER_IDX) = "SLOVENIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Solomon Islands (Inc. Santa Cruz Is.)"
            row(COUNTRY_UPPER_IDX) = "SOLOMON ISLANDS (INC. SANTA CRUZ IS.)"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Somalia"
            row(COUNTRY_UPPER_IDX) = "SOMALIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "South Africa"
            row(COUNTRY_UPPER_IDX) = "SOUTH AFRICA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Spain"
            row(COUNTRY_UPPER_IDX) = "SPAIN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Sri Lanka"
            row(COUNTRY_UPPER_IDX) = "SRI LANKA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Sudan"
            row(COUNTRY_UPPER_IDX) = "SUDAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Suriname"
            row(COUNTRY_UPPER_IDX) = "SURINAME"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Swaziland"
            row(COUNTRY_UPPER_IDX) = "SWAZILAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Sweden"
            row(COUNTRY_UPPER_IDX) = "SWEDEN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Switzerland"
            row(COUNTRY_UPPER_IDX) = "SWITZERLAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Syria"
            row(COUNTRY_UPPER_IDX) = "SYRIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Taiwan"
            row(COUNTRY_UPPER_IDX) = "TAIWAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Tajikistan"
            row(COUNTRY_UPPER_IDX) = "TAJIKISTAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Tanzania"
            row(COUNTRY_UPPER_IDX) = "TANZANIA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Thailand"
            row(COUNTRY_UPPER_IDX) = "THAILAND"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Togo"
            row(COUNTRY_UPPER_IDX) = "TOGO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Tonga"
            row(COUNTRY_UPPER_IDX) = "TONGA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Trinidad & Tobago"
            row(COUNTRY_UPPER_IDX) = "TRINIDAD & TOBAGO"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Tristan da Cunha"
            row(COUNTRY_UPPER_IDX) = "TRISTAN DA CUNHA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Tunisia"
            row(COUNTRY_UPPER_IDX) = "TUNISIA"
            countriesDataTable.Rows.Add(row)

            ' A search for 'turk' returns Turkey, Turkmenistan and Turks & Caicos Islands, since
            ' each contains TURK.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Turkey"
            row(COUNTRY_UPPER_IDX) = "TURKEY"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Turkmenistan"
            row(COUNTRY_UPPER_IDX) = "TURKMENISTAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Turks & Caicos Islands"
            row(COUNTRY_UPPER_IDX) = "TURKS & CAICOS ISLANDS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Tuvalu"
            row(COUNTRY_UPPER_IDX) = "TUVALU"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Uganda"
            row(COUNTRY_UPPER_IDX) = "UGANDA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Ukraine"
            row(COUNTRY_UPPER_IDX) = "UKRAINE"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "United Arab Emirates"
            row(COUNTRY_UPPER_IDX) = "UNITED ARAB EMIRATES"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "United Kingdom"
            row(COUNTRY_UPPER_IDX) = "UNITED KINGDOM"
            countriesDataTable.Rows.Add(row)

            ' Only the full written form passes IsValid, in any letter case, thanks to the
            ' upper-casing. An abbreviation such as 'USA' matches no row by equality.
            ' GetCountryList('usa') finds none either, because no upper-case value contains USA.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "United States Of America"
            row(COUNTRY_UPPER_IDX) = "UNITED STATES OF AMERICA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Uruguay"
            row(COUNTRY_UPPER_IDX) = "URUGUAY"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Uzbekistan"
            row(COUNTRY_UPPER_IDX) = "UZBEKISTAN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Vanuatu"
            row(COUNTRY_UPPER_IDX) = "VANUATU"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Vatican City"
            row(COUNTRY_UPPER_IDX) = "VATICAN CITY"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Venezuela"
            row(COUNTRY_UPPER_IDX) = "VENEZUELA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Vietnam"
            row(COUNTRY_UPPER_IDX) = "VIETNAM"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Wallis & Futuna Islands"
            row(COUNTRY_UPPER_IDX) = "WALLIS & FUTUNA ISLANDS"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Western Samoa"
            row(COUNTRY_UPPER_IDX) = "WESTERN SAMOA"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Yemen"
            row(COUNTRY_UPPER_IDX) = "YEMEN"
            countriesDataTable.Rows.Add(row)

            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Zambia"
            row(COUNTRY_UPPER_IDX) = "ZAMBIA"
            countriesDataTable.Rows.Add(row)

            ' This is the last of the 219 rows. Nothing else in the class inserts or removes rows,
            ' so every query sees the same fixed set for the life of the instance.
            row = countriesDataTable.NewRow()
            row(COUNTRY_IDX) = "Zimbabwe"
            row(COUNTRY_UPPER_IDX) = "ZIMBABWE"
            countriesDataTable.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' Returns True only when the text, ignoring letter case, equals one full upper-case
        ''' country value. It upper-cases the input, encodes it for the SQL Server adapter type, and
        ''' builds an equality filter on the upper-case column. So 'france' and 'FRANCE' both pass,
        ''' while 'Fran' fails. The encoded text is appended after ' = ' with no quotes added, so
        ''' the comparison works as a string literal only if Encode supplies its own delimiters.
        ''' </summary>
        Public Function IsValid(ByVal country As String) As Boolean

            Dim whereClause As String
            Dim whereParams As String

            ' Trim and Len from the Visual Basic runtime treat Nothing as an empty string. So both
            ' Nothing and all-space input return False here without touching the table. The
            ' trimmed copy is used only for this test; the untrimmed input is what gets
            ' upper-cased below.
            If Len(Trim(country)) < 1 Then
                Return False
            End If

            Dim foundRows() As DataRow = Nothing
            ' Invariant upper-casing keeps the result independent of the current thread culture,
            ' matching how the stored upper values were written. For example, 'chad' becomes CHAD
            ' under every culture.
            whereParams = country.ToUpper(CultureInfo.InvariantCulture)
            ' Encoding runs on the whole upper-cased text before it goes into the filter. Any
            ' characters the expression language treats specially reach Select in whatever form
            ' Encode produces.
            whereParams = RDbAdapterUtils.Encode(whereParams, False, AdapterMetaData.SQLAdapterType.SQLServer)
            whereClause = COUNTRY_COL_NAME_UPPER & " = " & whereParams
            ' Select parses the filter text on each call and scans the rows. An equality test on
            ' the upper-case column can match at most one row, because no two upper values in the
            ' table are equal.
            foundRows = countriesDataTable.Select(whereClause)

            ' Any non-empty result counts as a match; only whether a row exists matters, not its
            ' contents.
            If foundRows Is Nothing OrElse foundRows.Length = 0 Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns the display names of every country whose upper-case value contains the fragment,
        ''' in table order. It returns Nothing when the input is empty or nothing matches, so
        ''' callers must check for Nothing rather than for an empty array.
        ''' </summary>
        Public Function GetCountryList(ByVal countryStr As String) As String()
            Dim whereClause As String
            Dim whereParams As String

            ' This check uses String.Trim, which cannot be called on Nothing. OrElse evaluates the
            ' Nothing test first and stops there, so the order of the two tests matters.
            If countryStr Is Nothing OrElse countryStr.Trim() = "" Then
                Return Nothing
            End If

            whereParams = countryStr.ToUpper(CultureInfo.InvariantCulture)
            whereParams = RDbAdapterUtils.Encode(whereParams, False, AdapterMetaData.SQLAdapterType.SQLServer)
            ' Stripping apostrophes from both ends lets the encoded text sit inside the '%...%'
            ' literal built next. Apostrophes in the middle, such as the one in d'Ivoire, stay as
            ' Encode produced them.
            whereParams = whereParams.Trim(CType("'", Char))

            ' Percent signs on both sides make LIKE a contains test. For input 'bia', if the
            ' encoded text stays BIA, the filter matches Colombia, Gambia, Namibia, Saudi Arabia,
            ' Serbia-Montenegro (Yugoslavia) and Zambia, returned in that table order.
            whereClause = COUNTRY_COL_NAME_UPPER & " like '%" & whereParams & "%'"
            Dim foundRows() As DataRow = Nothing
            foundRows = countriesDataTable.Select(whereClause)

            ' No matches returns Nothing rather than a zero-length array, so loops over the result
            ' need a Nothing check first.
            If foundRows Is Nothing OrElse foundRows.Length = 0 Then
                Return Nothing
            End If

            ' The array is sized from the match count, so its upper bound is the count minus one;
            ' for the six 'bia' matches that is retArr(0 To 5).
            Dim retArr(foundRows.GetLength(0) - 1) As String
            Dim i As Integer
            For i = 0 To foundRows.GetLength(0) - 1
                ' Values come from the display column, so callers get mixed-case names rather than
                ' the upper-case search values. Initialize sets every display cell, so none holds
                ' DBNull and the String conversion always has text to convert.
                retArr(i) = CType(foundRows(i)(COUNTRY_COL_NAME), String)
            Next

            Return retArr
        End Function

        ''' <summary>
        ''' Returns every display name in insertion order as a new String array, so callers can
        ''' change or sort their copy without affecting the table. After construction the table
        ''' holds 219 rows, so the result runs from Afghanistan to Zimbabwe.
        ''' </summary>
        Public Function GetCountryList() As String()
            Dim foundRows() As DataRow = Nothing

            ' Select with no filter returns all rows. With no primary key or sort expression, they
            ' come back in the order Initialize added them.
            foundRows = countriesDataTable.Select()

            ' An empty table gives Nothing here, keeping the same convention as the fragment
            ' overload: Nothing means no names.
            If IsNothing(foundRows) OrElse foundRows.Length < 1 Then
                Return Nothing
            Else
                ' Reading by position rather than by name relies on the display column being added
                ' first in Initialize.
                Dim nameIdx As Integer = COUNTRY_IDX

                ' The ArrayList holds the cell values as Object. ToArray with the String type is
                ' needed to produce a typed array that CType can convert to String(). A plain
                ' ToArray would return Object(), and that cast would fail at run time.
                Dim retArr As New ArrayList(foundRows.Length)
                Dim row As DataRow
                For Each row In foundRows
                    retArr.Add(row(nameIdx))
                Next
                Return CType(retArr.ToArray(GetType([String])), [String]())
            End If
        End Function

#End Region

    End Class

End Namespace
