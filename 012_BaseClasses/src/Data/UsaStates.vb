' Holds an in-memory lookup table of US state, District of Columbia and outlying-area names and
' answers prefix searches and full listings against it. The constructor calls Initialize, which
' builds one DataTable with three string columns (abbreviation, mixed-case name, uppercase name)
' and fills it. Both GetStateList overloads then read that same table. The filtered overload turns
' the caller's text into a DataTable.Select LIKE expression. The unfiltered overload copies one
' column of every row into a string array. The ordinal fields and column-name fields must describe
' the same column order that Initialize creates, because reads use ordinals and filters use names.
Imports BaseClasses.Utils
Imports BaseClasses.Data.SqlProvider

Namespace Data

    ''' <summary>
    ''' Lookup table of current states as well as territories and protectorates in USA
    ''' </summary>
    Public Class UsaStates

        ''' <summary>
        ''' Picks which column GetStateList copies into its result: the abbreviation column or the
        ''' mixed-case name column. The uppercase name column is never returned.
        ''' </summary>
        Public Enum usstate_return_type
            abbreviation
            full_name
        End Enum

        ''' <summary>
        ''' Picks which column the prefix match is run against. With both, the two conditions are
        ''' ORed inside one filter, so a row matching on both columns still appears only once.
        ''' </summary>
        Public Enum usstate_search_type
            abbreviation
            full_name
            both
        End Enum

        ''' <summary>
        ''' Return state abbreviation given state name.  Whether
        ''' state name should be matched for abbreviation 
        ''' first, full name or both.  What should be returned
        ''' the abbreviation or full name.
        ''' </summary>
        Public Function GetStateList(ByVal stateStr As String,
               ByVal searchType As usstate_search_type,
               ByVal returnType As usstate_return_type) As String()
            ' Null input gives Nothing rather than an empty array, so callers must test for
            ' Nothing before using the result.
            If stateStr Is Nothing Then
                Return Nothing
            End If

            ' Whitespace-only input is also rejected. Otherwise the query would be empty and the
            ' filter would become LIKE '%', which matches every row.
            If (stateStr.Trim = "") Then
                Return Nothing
            End If

            ' Upper-casing with the invariant culture lines the query up with the abbreviation
            ' values and the STATE_NAME_UPPER column, which both hold only uppercase text. Only
            ' the ends are trimmed, so "new y" stays "NEW Y" and still prefixes "NEW YORK".
            Dim query As String = stateStr.ToUpper(System.Globalization.CultureInfo.InvariantCulture).Trim

            query = RDbAdapterUtils.Encode(query, False,
                Data.SqlProvider.AdapterMetaData.SQLAdapterType.SQLServer)
            ' Every leading and trailing single quote is stripped from the encoded text, so the
            ' value can be placed between the quotes the filter strings add below.
            query = query.Trim("'"c)

            ' Each filter is a prefix match: the query is followed by % inside LIKE. For example,
            ' searchType abbreviation with "M" matches MA, MD, ME, MI, MN, MO, MS, MT, MH and MP.
            ' full_name with "north" matches North Carolina, North Dakota and Northern Mariana
            ' Islands.
            Dim filter As String
            If (searchType = usstate_search_type.abbreviation) Then
                filter = STATE_ABBREVIATION_COL_NAME & " like '" & query & "%'"
            ElseIf (searchType = usstate_search_type.full_name) Then
                filter = STATE_COL_NAME_UPPER & " like '" & query & "%'"
            ElseIf (searchType = usstate_search_type.both) Then
                ' Example for both: "vi" matches the VI abbreviation and the names VIRGINIA and
                ' VIRGIN ISLANDS. The result has two rows, Virginia and Virgin Islands, because
                ' the Virgin Islands row is selected once even though both conditions hold for it.
                filter = STATE_ABBREVIATION_COL_NAME & " like '" & query & "%' or " &
                    STATE_COL_NAME_UPPER & " like '" & query & "%'"
            Else
                ' A searchType outside the three enum members ends the search with Nothing, before
                ' any filtering is done.
                Return Nothing
            End If

            Dim matchingRows() As DataRow = Nothing

            ' DataTable.Select parses the filter expression at this point. A malformed expression
            ' raises an exception here instead of returning no rows.
            matchingRows = usaStatesDataTable.Select(filter)

            ' No match is reported as Nothing, the same as invalid input, so callers cannot tell
            ' the two cases apart from the return value.
            If (matchingRows Is Nothing OrElse matchingRows.Length = 0) Then
                Return Nothing
            End If

            ' The array is sized to the exact match count. GetLength(0) equals Length for this
            ' one-dimensional array.
            Dim retList As String() = New String(matchingRows.GetLength(0) - 1) {}

            Dim index As Integer
            ' If returnType is neither member, neither loop runs. The array keeps its match-count
            ' length, but every element stays Nothing.
            If (returnType = usstate_return_type.abbreviation) Then
                For index = 0 To matchingRows.GetLength(0) - 1
                    ' Ordinal 0 is the abbreviation column because Initialize adds that column
                    ' first.
                    retList(index) = CType(matchingRows(index).Item(
                    STATE_ABBREVIATION_IDX), String)
                Next
            ElseIf (returnType = usstate_return_type.full_name) Then
                For index = 0 To matchingRows.GetLength(0) - 1
                    ' STATE_IDX reads the mixed-case name, for example "New York", not the
                    ' uppercase copy that the filter matched against.
                    retList(index) = CType(matchingRows(index).Item(STATE_IDX), String)
                Next
            End If
            Return retList

        End Function ' GetStateList

        ''' <summary>
        ''' Return all states as abbreviations or full names.
        ''' </summary>
        Public Function GetStateList(
               ByVal returnType As usstate_return_type) As String()

            Dim returnValueIdx As Integer
            Dim allData() As DataRow

            ' Select with no filter returns every row in the table, so this overload ignores any
            ' search text.
            allData = usaStatesDataTable.Select()

            ' An empty table yields Nothing rather than an empty array. This mirrors the no-match
            ' result of the filtered overload.
            If (IsNothing(allData) OrElse allData.Length < 1) Then
                Return Nothing
            End If

            ' IIff is given STATE_IDX and STATE_ABBREVIATION_IDX as its only two choices, so the
            ' uppercase column can never be selected here.
            returnValueIdx = MiscUtils.IIff(returnType = usstate_return_type.full_name,
                            STATE_IDX, STATE_ABBREVIATION_IDX)

            ' The ArrayList is pre-sized to the row count because exactly one value is added per
            ' row.
            Dim valuesArray As New System.Collections.ArrayList(allData.Length)

            Dim currRow As DataRow
            For Each currRow In allData
                ' Cells come back as Object. They become strings only in the typed ToArray call
                ' below.
                valuesArray.Add(currRow(returnValueIdx))
            Next
            ' ToArray(GetType(String)) builds a real String() array, and the double CType only
            ' restates its type. A non-string cell value in the chosen column would make ToArray
            ' throw instead of returning.
            Return CType(CType(valuesArray.ToArray(GetType(String)), Object), String())

        End Function

        Private ReadOnly DATA_TABLE As Integer = 0
        ''' <summary>
        ''' These ordinals must match the order in which Initialize adds the columns: abbreviation,
        ''' name, uppercase name. Reordering either side makes the ordinal-based reads return the
        ''' wrong column.
        ''' </summary>
        Private ReadOnly STATE_ABBREVIATION_IDX As Integer = 0
        Private ReadOnly STATE_IDX As Integer = 1
        Private ReadOnly STATE_UPPER_IDX As Integer = 2

        ''' <summary>
        ''' These names are used when the columns are created and again inside the filter strings. A
        ''' rename must keep both uses identical, or Select will fail to find the column.
        ''' </summary>
        Private ReadOnly STATE_ABBREVIATION_COL_NAME As String = "STATE_ABBREVIATION"
        Private ReadOnly STATE_COL_NAME As String = "STATE_NAME"
        Private ReadOnly STATE_COL_NAME_UPPER As String = "STATE_NAME_UPPER"
        ''' <summary>
        ''' Each instance builds and owns its own table in the constructor. Both overloads read it,
        ''' and nothing in the class changes it after Initialize.
        ''' </summary>
        Private usaStatesDataTable As DataTable = Nothing

        Public Sub New()
            MyBase.New()

            ' GetStateList dereferences usaStatesDataTable without a null check, so the table must
            ' be built here before any lookup.
            Initialize()
        End Sub ' New

        ''' <summary>
        ''' Fills a new table on every call. Calling it again replaces the reference with a freshly
        ''' built table instead of adding duplicate rows to the old one.
        ''' </summary>
        Private Sub Initialize()
            Dim row As DataRow
            Me.usaStatesDataTable = New DataTable
            ' Adding the columns in this order fixes their ordinals at 0, 1 and 2.
            ' STATE_ABBREVIATION_IDX, STATE_IDX and STATE_UPPER_IDX depend on that order.
            Me.usaStatesDataTable.Columns.Add(STATE_ABBREVIATION_COL_NAME,
                                            GetType(System.String))
            Me.usaStatesDataTable.Columns.Add(STATE_COL_NAME,
                                            GetType(System.String))
            Me.usaStatesDataTable.Columns.Add(STATE_COL_NAME_UPPER,
                                              GetType(System.String))

            ' Every row sets all three columns. The uppercase value must equal the name in
            ' capitals, because full-name searches look only at that column and results come only
            ' from the other two.
            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "AK"
            row(STATE_IDX) = "Alaska"
            row(STATE_UPPER_IDX) = "ALASKA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "AL"
            row(STATE_IDX) = "Alabama"
            row(STATE_UPPER_IDX) = "ALABAMA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "AR"
            row(STATE_IDX) = "Arkansas"
            row(STATE_UPPER_IDX) = "ARKANSAS"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "AZ"
            row(STATE_IDX) = "Arizona"
            row(STATE_UPPER_IDX) = "ARIZONA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "CA"
            row(STATE_IDX) = "California"
            row(STATE_UPPER_IDX) = "CALIFORNIA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "CO"
            row(STATE_IDX) = "Colorado"
            row(STATE_UPPER_IDX) = "COLORADO"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "CT"
            row(STATE_IDX) = "Connecticut"
            row(STATE_UPPER_IDX) = "CONNECTICUT"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            ' DC is kept in abbreviation order among the states, so it sorts between CT and DE.
            row(STATE_ABBREVIATION_IDX) = "DC"
            row(STATE_IDX) = "District of Columbia"
            row(STATE_UPPER_IDX) = "DISTRICT OF COLUMBIA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "DE"
            row(STATE_IDX) = "Delaware"
            row(STATE_UPPER_IDX) = "DELAWARE"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "FL"
            row(STATE_IDX) = "Florida"
            row(STATE_UPPER_IDX) = "FLORIDA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "GA"
            row(STATE_IDX) = "Georgia"
            row(STATE_UPPER_IDX) = "GEORGIA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "HI"
            row(STATE_IDX) = "Hawaii"
            row(STATE_UPPER_IDX) = "HAWAII"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "IA"
            row(STATE_IDX) = "Iowa"
            row(STATE_UPPER_IDX) = "IOWA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "ID"
            row(STATE_IDX) = "Idaho"
            row(STATE_UPPER_IDX) = "IDAHO"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "IL"
            row(STATE_IDX) = "Illinois"
            row(STATE_UPPER_IDX) = "ILLINOIS"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "IN"
            row(STATE_IDX) = "Indiana"
            row(STATE_UPPER_IDX) = "INDIANA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "KS"
            row(STATE_IDX) = "Kansas"
            row(STATE_UPPER_IDX) = "KANSAS"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "KY"
            row(STATE_IDX) = "Kentucky"
            row(STATE_UPPER_IDX) = "KENTUCKY"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "LA"
            row(STATE_IDX) = "Louisiana"
            row(STATE_UPPER_IDX) = "LOUISIANA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MA"
            row(STATE_IDX) = "Massachusetts"
            row(STATE_UPPER_IDX) = "MASSACHUSETTS"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MD"
            row(STATE_IDX) = "Maryland"
            row(STATE_UPPER_IDX) = "MARYLAND"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "ME"
            row(STATE_IDX) = "Maine"
            row(STATE_UPPER_IDX) = "MAINE"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MI"
            row(STATE_IDX) = "Michigan"
            row(STATE_UPPER_IDX) = "MICHIGAN"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MN"
            row(STATE_IDX) = "Minnesota"
            row(STATE_UPPER_IDX) = "MINNESOTA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MO"
            row(STATE_IDX) = "Missouri"
            row(STATE_UPPER_IDX) = "MISSOURI"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MS"
            row(STATE_IDX) = "Mississippi"
            row(STATE_UPPER_IDX) = "MISSISSIPPI"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MT"
            row(STATE_IDX) = "Montana"
            row(STATE_UPPER_IDX) = "MONTANA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "NC"
            row(STATE_IDX) = "North Carolina"
            row(STATE_UPPER_IDX) = "NORTH CAROLINA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "ND"
            row(STATE_IDX) = "North Dakota"
            row(STATE_UPPER_IDX) = "NORTH DAKOTA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "NE"
            row(STATE_IDX) = "Nebraska"
            row(STATE_UPPER_IDX) = "NEBRASKA"
            Me.usaStatesDataTable.Rows.Add(row)

            ' New Hampshire, New Jersey, New Mexico and New York all start with NEW. A full-name
            ' search for "new" returns these four rows.
            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "NH"
            row(STATE_IDX) = "New Hampshire"
            row(STATE_UPPER_IDX) = "NEW HAMPSHIRE"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "NJ"
            row(STATE_IDX) = "New Jersey"
            row(STATE_UPPER_IDX) = "NEW JERSEY"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "NM"
            row(STATE_IDX) = "New Mexico"
            row(STATE_UPPER_IDX) = "NEW MEXICO"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "NV"
            row(STATE_IDX) = "Nevada"
            row(STATE_UPPER_IDX) = "NEVADA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "NY"
            row(STATE_IDX) = "New York"
            row(STATE_UPPER_IDX) = "NEW YORK"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "OH"
            row(STATE_IDX) = "Ohio"
            row(STATE_UPPER_IDX) = "OHIO"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "OK"
            row(STATE_IDX) = "Oklahoma"
            row(STATE_UPPER_IDX) = "OKLAHOMA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "OR"
            row(STATE_IDX) = "Oregon"
            row(STATE_UPPER_IDX) = "OREGON"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "PA"
            row(STATE_IDX) = "Pennsylvania"
            row(STATE_UPPER_IDX) = "PENNSYLVANIA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "RI"
            row(STATE_IDX) = "Rhode Island"
            row(STATE_UPPER_IDX) = "RHODE ISLAND"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "SC"
            row(STATE_IDX) = "South Carolina"
            row(STATE_UPPER_IDX) = "SOUTH CAROLINA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "SD"
            row(STATE_IDX) = "South Dakota"
            row(STATE_UPPER_IDX) = "SOUTH DAKOTA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "TN"
            row(STATE_IDX) = "Tennessee"
            row(STATE_UPPER_IDX) = "TENNESSEE"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "TX"
            row(STATE_IDX) = "Texas"
            row(STATE_UPPER_IDX) = "TEXAS"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "UT"
            row(STATE_IDX) = "Utah"
            row(STATE_UPPER_IDX) = "UTAH"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "VA"
            row(STATE_IDX) = "Virginia"
            row(STATE_UPPER_IDX) = "VIRGINIA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "VT"
            row(STATE_IDX) = "Vermont"
            row(STATE_UPPER_IDX) = "VERMONT"
            Me.usaStatesDataTable.Rows.Add(row)

            ' Washington and West Virginia (WA and WV) both match an abbreviation search for "W",
            ' together with WI and WY.
            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "WA"
            row(STATE_IDX) = "Washington"
            row(STATE_UPPER_IDX) = "WASHINGTON"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "WI"
            row(STATE_IDX) = "Wisconsin"
            row(STATE_UPPER_IDX) = "WISCONSIN"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "WV"
            row(STATE_IDX) = "West Virginia"
            row(STATE_UPPER_IDX) = "WEST VIRGINIA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "WY"
            row(STATE_IDX) = "Wyoming"
            row(STATE_UPPER_IDX) = "WYOMING"
            Me.usaStatesDataTable.Rows.Add(row)

            ' The rows up to WY are in abbreviation order. The rows from here on are added in
            ' their own sequence (PW comes before PR), and the unfiltered overload returns them
            ' after WY.
            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "AS"
            row(STATE_IDX) = "American Samoa"
            row(STATE_UPPER_IDX) = "AMERICAN SAMOA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "FM"
            row(STATE_IDX) = "Federated States of Micronesia"
            row(STATE_UPPER_IDX) = "FEDERATED STATES OF MICRONESIA"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "GU"
            row(STATE_IDX) = "Guam"
            row(STATE_UPPER_IDX) = "GUAM"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MH"
            row(STATE_IDX) = "Marshall Islands"
            row(STATE_UPPER_IDX) = "MARSHALL ISLANDS"
            Me.usaStatesDataTable.Rows.Add(row)

            ' NORTHERN MARIANA ISLANDS begins with NORTH, so a full-name search for "north"
            ' returns this row along with the two Dakota/Carolina rows.
            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "MP"
            row(STATE_IDX) = "Northern Mariana Islands"
            row(STATE_UPPER_IDX) = "NORTHERN MARIANA ISLANDS"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "PW"
            row(STATE_IDX) = "Palau"
            row(STATE_UPPER_IDX) = "PALAU"
            Me.usaStatesDataTable.Rows.Add(row)

            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "PR"
            row(STATE_IDX) = "Puerto Rico"
            row(STATE_UPPER_IDX) = "PUERTO RICO"
            Me.usaStatesDataTable.Rows.Add(row)

            ' VI also prefixes VIRGINIA. This makes a both-search for "vi" return Virginia
            ' together with this row.
            row = Me.usaStatesDataTable.NewRow
            row(STATE_ABBREVIATION_IDX) = "VI"
            row(STATE_IDX) = "Virgin Islands"
            row(STATE_UPPER_IDX) = "VIRGIN ISLANDS"
            Me.usaStatesDataTable.Rows.Add(row)

        End Sub

    End Class

End Namespace
