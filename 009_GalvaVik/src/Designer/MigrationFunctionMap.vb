' Turns the name of an old overridden function into guidance lines that suggest which newer method
' to override instead. GetFunctionMap fills a Hashtable whose keys are name fragments and whose
' values are lists of text lines. GetFunctionComments rebuilds that table on every call and
' matches each key against the given name. It then joins the lines of every matching entry into
' one block, prefixing each line with the caller's comment marker.
Imports System.Text
Namespace Designer
    ''' <summary>
    ''' This class holds the map between the custom codes in V4 app and possible event handlers
    ''' created during conversion if other function was overridden in V4.
    ''' </summary>
    Friend Class MigrationFunctionMap

        ''' <summary>
        ''' Replaced with a new table on every GetFunctionMap call, so it only holds whatever the
        ''' most recent call built.
        ''' </summary>
        Private Shared FunctionMap As Hashtable

        ''' <summary>
        ''' Builds the whole table from scratch each time. Hashtable.Add throws ArgumentException on
        ''' a repeated key, so any new entry needs a key not already present.
        ''' </summary>
        Friend Shared Function GetFunctionMap() As Hashtable
            FunctionMap = New Hashtable()
            Dim key As String = "DataBind"
            ' Each value must stay an ArrayList of String, one element per output line, because
            ' GetFunctionComments casts the value to ArrayList and each element to String.
            Dim functionComments As ArrayList = New ArrayList()
            functionComments.Add("If you are trying to override the DataBind() functionality before the data bind")
            functionComments.Add(" try to override the LaodData() instead")
            FunctionMap.Add(key, functionComments)

            key = "OnApplicationEvent"
            functionComments = New ArrayList()
            functionComments.Add("If you are overriding OnApplicationEvent in order to customize ")
            functionComments.Add("SaveData or AddData for a  Add Or Save button, then add a button click event handler.")
            functionComments.Add("If you are overriding OnApplicationEvent in order to handle a ")
            functionComments.Add("custom event for a custom button, then add a button click event handler for the custom button.")
            FunctionMap.Add(key, functionComments)

            key = "PostCommitTransaction"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to do some custom action")
            functionComments.Add(" after the database save and commit occurs, ")
            functionComments.Add(" then override the CommitTransaction() function and ")
            functionComments.Add(" call the base CommitTransaction() and then do your custom actions.")
            FunctionMap.Add(key, functionComments)

            ' Keys overlap as fragments: a name such as "ServerValidateData" contains both
            ' "ServerValidate" and "ValidateData", so it collects both entries' lines.
            key = "ServerValidate"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to do some custom validation then override the ")
            functionComments.Add(" Validate() function.")
            FunctionMap.Add(key, functionComments)

            key = "Export"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to customize the Export function then")
            functionComments.Add(" override the export button click event handler method.")
            FunctionMap.Add(key, functionComments)

            key = "PreRunQuery"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to add an additional wherecaluse to the query")
            functionComments.Add(" or an extra filter object to customize the query then")
            functionComments.Add(" override the CreateWhereClause() method.")
            FunctionMap.Add(key, functionComments)

            key = "OnDataBound"
            functionComments = New ArrayList()
            functionComments.Add("If you are handling OnDataBound event to filter it or preselect a value then ")
            functionComments.Add("override the CreateWhereClause() method.")
            FunctionMap.Add(key, functionComments)

            key = "EncodeStringForHtmlDisplay"
            functionComments = New ArrayList()
            functionComments.Add("Override the DataBind() and call the ")
            functionComments.Add(" baseClaases EncodeStringForHtmlDisplay() method in it.")
            FunctionMap.Add(key, functionComments)

            key = "OnDataChanged"
            functionComments = New ArrayList()
            functionComments.Add("If you want to to some custom action when DataChanged ")
            functionComments.Add("event occurs then override the LoadData() method.")
            FunctionMap.Add(key, functionComments)

            key = "PostSetUIData"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to do some custom action ")
            functionComments.Add(" after the UI data is set then ")
            functionComments.Add("override the DataBind() method or the ")
            functionComments.Add("LoadData() method.")
            FunctionMap.Add(key, functionComments)

            key = "PreSelectDropdownFilter"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to customize drop down filter items")
            functionComments.Add(" then CreateWhereClause() and the populate filter methods.")
            FunctionMap.Add(key, functionComments)

            key = "DataReaderCreated"
            functionComments = New ArrayList()
            functionComments.Add("If you are handling the DataReaderCreated event to add custom")
            functionComments.Add("sorting then override the CreateOrderBy() method.")
            FunctionMap.Add(key, functionComments)

            key = "PreGetUIData"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to do some custom action after getting the ")
            functionComments.Add("data from UI then override the SaveData() method.")
            FunctionMap.Add(key, functionComments)

            key = "ValidateCheckSum"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to do suppress the concurrency validation then")
            functionComments.Add(" override the SaveData() method.")
            FunctionMap.Add(key, functionComments)

            key = "ValidateData"
            functionComments = New ArrayList()
            functionComments.Add("If you are trying to customize Validation")
            functionComments.Add(" override the Validate() method.")
            FunctionMap.Add(key, functionComments)

            key = "PostRunQuery"
            functionComments = New ArrayList()
            functionComments.Add("If you want to do some custom actions after the ")
            functionComments.Add("query has been executed then override the LoadData() method.")
            FunctionMap.Add(key, functionComments)

            key = "PreSetUIData"
            functionComments = New ArrayList()
            functionComments.Add("If you want to customiza the data after the query has run")
            functionComments.Add(" and before the UI is set then override the DataBind() method.")
            FunctionMap.Add(key, functionComments)

            key = "PostGetUIData"
            functionComments = New ArrayList()
            functionComments.Add("If you want to do any custom actions after reading the data from UI")
            functionComments.Add(" and before saving to the database then override the SaveData() method.")
            FunctionMap.Add(key, functionComments)
            ' The same object is also left in the shared field.
            Return FunctionMap
        End Function

        ''' <summary>
        ''' The result is built only from key matches, not from exact names. It holds every line of
        ''' every entry whose key appears anywhere in functionName, ignoring case.
        ''' </summary>
        Friend Shared Function GetFunctionComments(ByVal functionName As String, ByVal commentChar As String) As String
            ' Rebuilding on every call means the lookup never depends on earlier calls.
            Dim map As Hashtable = GetFunctionMap()
            Dim functionComments As StringBuilder = New StringBuilder()
            Dim key As String
            Dim value As String
            ' Hashtable enumeration does not follow insertion order, so when several keys match,
            ' the order of their groups in the output is not fixed.
            For Each key In map.Keys
                ' functionName must not be Nothing, since IndexOf is called on it. An empty name
                ' contains none of the non-empty keys, so it matches nothing.
                If functionName.IndexOf(key, StringComparison.InvariantCultureIgnoreCase) > -1 Then
                    Dim valueComment As ArrayList = CType(map.Item(key), ArrayList)
                    For Each value In valueComment
                        ' Every line, including the first, is preceded by a CRLF. For example,
                        ' with commentChar "'" and a name containing "Export", the result is CRLF
                        ' + "' If you are trying to customize the Export function then" + CRLF +
                        ' "'  override the export…". The second line has two spaces because that
                        ' stored text already begins with one.
                        functionComments.Append((vbCrLf + (commentChar + (" " + value))))
                    Next value
                End If
            Next key
            ' Returns an empty string when no key matches.
            Return functionComments.ToString()
        End Function
    End Class

End Namespace
