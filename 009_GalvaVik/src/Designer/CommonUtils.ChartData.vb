' Builds the labels, values and label colors that the designer's charts show, either as generated
' sample data or by reading a data source. The data-source overloads pack their arguments into an
' object array in a fixed order and start a worker thread. The thread-entry subs unpack that array
' and call a worker that registers the connection on a transaction, fills a list shared with the
' caller and signals an AutoResetEvent; the caller waits at most five seconds for the signal.
' Period labels for clusters step forward from a start date by the cluster interval. The join
' helpers read a virtual table's query definition and add joins to a data source from its where
' clauses.
Imports System.Configuration
Imports Microsoft.VisualBasic
Imports System.Collections.Generic

Imports GalvaVik.Designer
Imports [Resources] = GalvaVik.Designer.Properties.Resources
Imports [WizardResources] = GalvaVik.Designer.PropGrid.WizardProperty.Properties.Resources


Imports CDFGenerated = GalvaVik.Designer.Cdf.Generated
Imports TBFGenerated = GalvaVik.Designer.V.Generated
Imports sqltransaction = BaseClasses.Data.SqlProvider.SqlTransaction
Namespace Designer
Partial Friend Class CommonUtils

    ''' <summary>
    ''' Picks a readable label color for a palette given by name. The name is compared with the
    ''' ChartColorPalette member names, so "Fire" gives White and "Excel" gives Black. Any unknown
    ''' or empty name falls through to Black. This mapping must stay the same as in the enum
    ''' overload below.
    ''' </summary>
    Public Shared Function GetLabelColorFromPalette(ByVal basePalette As String) As Color
        Select Case basePalette
            Case DataVisualization.Charting.ChartColorPalette.Berry.ToString
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Bright.ToString
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.BrightPastel.ToString
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Chocolate.ToString
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.EarthTones.ToString
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Excel.ToString
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.Fire.ToString
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Grayscale.ToString
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Light.ToString
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.None.ToString
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.Pastel.ToString
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.SeaGreen.ToString
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.SemiTransparent.ToString
                Return Color.Black
            Case Else
                Return Color.Black
        End Select
    End Function

    ''' <summary>
    ''' Same palette-to-color mapping as the string overload, keyed on the enum value directly. Dark
    ''' palettes get White labels, and light or unlisted ones get Black.
    ''' </summary>
    Public Shared Function GetLabelColorFromPalette(ByVal basePalette As DataVisualization.Charting.ChartColorPalette) As Color
        Select Case basePalette
            Case DataVisualization.Charting.ChartColorPalette.Berry
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Bright
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.BrightPastel
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Chocolate
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.EarthTones
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Excel
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.Fire
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Grayscale
                Return Color.White
            Case DataVisualization.Charting.ChartColorPalette.Light
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.None
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.Pastel
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.SeaGreen
                Return Color.Black
            Case DataVisualization.Charting.ChartColorPalette.SemiTransparent
                Return Color.Black
            Case Else
                Return Color.Black
        End Select
    End Function

    ''' <summary>
    ''' Builds one label per reporting period of a cluster, oldest first, and optionally adds a
    ''' trailing "Others" slot. The label count comes from PeriodsShown, capped at 1000.
    ''' </summary>
    Public Shared Function GetLabelsArray(ByVal cluster As CDFGenerated.ClusterType, ByVal addOthers As Boolean, ByVal largestFirst As Boolean) As String()
        Dim arrCount As Integer = 5
        ' A non-numeric PeriodsShown makes TryParse leave zero, so the default of 5 is restored
        ' here. A parsed zero or negative count is replaced by 5 two lines below.
        If Not Integer.TryParse(cluster.PeriodsShown, arrCount) Then
            arrCount = 5
        End If
        Dim arraySize As Integer = Math.Min(arrCount, 1000)
        Dim addOthersLocal As Boolean = addOthers
        If arraySize < 1 Then arraySize = 5
        ' arrayCount is the highest index, not the length. For PeriodsShown "12", labels has
        ' indexes 0..11 without Others, or 0..12 with Others, where index 12 becomes "Others".
        Dim arrayCount As Integer = arraySize - 1
        If addOthersLocal Then arrayCount += 1
        Dim startIndex As Integer = 0
        If addOthersLocal Then startIndex = 1
        Dim labels(arrayCount) As String
        Dim dateI As Date = Date.Today
        ' Moves the start back so the last period lands on today. For "Month" with arrayCount 11,
        ' the start is today minus 11 months. This match is case-sensitive, while the label step
        ' below lowercases the interval, so only exact capitalized names shift the start.
        Select Case cluster.Interval
            Case "Year"
                dateI = Convert.ToDateTime(dateI).AddYears(-1 * arrayCount)
            Case "Quarter"
                dateI = Convert.ToDateTime(dateI).AddMonths(-3 * arrayCount)
            Case "Month"
                dateI = Convert.ToDateTime(dateI).AddMonths(-1 * arrayCount)
            Case "Week"
                dateI = Convert.ToDateTime(dateI).AddDays(-7 * arrayCount)
            Case "Day"
                dateI = Convert.ToDateTime(dateI).AddDays(-1 * arrayCount)
        End Select
        ' A stored start, held as a Windows file time (100-ns ticks since 1601 UTC), overrides the
        ' computed start. If parsing or conversion throws, the computed start is kept.
        If Not String.IsNullOrEmpty(cluster.FirstStartDate) Then
            Try
                dateI = DateTime.FromFileTimeUtc(Long.Parse(cluster.FirstStartDate))
            Catch ex As Exception
                'can be ignored
            End Try
        End If
        Select Case cluster.Interval.ToLowerInvariant
            Case "year"
                Dim tmpCounter As Date = dateI
                For i = startIndex To arrayCount
                    labels(i) = tmpCounter.Year.ToString
                    tmpCounter = tmpCounter.AddYears(1)
                Next
            Case "month"
                Dim tmpCounter As Date = dateI
                For i = startIndex To arrayCount
                    labels(i) = tmpCounter.Month.ToString & " / " & tmpCounter.Year.ToString
                    tmpCounter = tmpCounter.AddMonths(1)
                Next
            Case "quarter"
                Dim tmpCounter As Date = dateI
                For i = startIndex To arrayCount
                    ' (Month + 2) \ 3 maps months 1-3 to Q1 and 10-12 to Q4; for example, month 12
                    ' gives 14 \ 3 = 4.
                    labels(i) = "Q" & ((tmpCounter.Month + 2) \ 3).ToString & " of " & tmpCounter.Year.ToString
                    tmpCounter = tmpCounter.AddMonths(3)
                Next
            Case "week"
                Dim tmpCounter As Date = dateI
                For i = startIndex To arrayCount
                    ' The week number is DayOfYear \ 7, so days 1-6 give w0 and day 7 gives w1. It
                    ' is not an ISO week number.
                    labels(i) = "w" & (tmpCounter.DayOfYear \ 7).ToString & " of " & tmpCounter.Year.ToString
                    tmpCounter = tmpCounter.AddDays(7)
                Next
            Case "day"
                Dim tmpCounter As Date = dateI
                ' The day labels use the current culture's short date format.
                For i = 0 To arrayCount
                    labels(i) = tmpCounter.ToShortDateString
                    tmpCounter = tmpCounter.AddDays(1)
                Next
        End Select
        ' When addOthers is set, the extra last slot always holds "Others", overwriting any period
        ' label there.
        If addOthersLocal Then
            labels(arrayCount) = "Others"
        End If
        Return labels
    End Function

    ''' <summary>
    ''' Returns the English month name for the date's month. Every other case falls back to
    ''' "January".
    ''' </summary>
    Private Shared Function GetMonthName(ByVal d As Date) As String
        Try
            Select Case d.Month
                Case 1
                    Return "January"
                Case 2
                    Return "February"
                Case 3
                    Return "March"
                Case 4
                    Return "April"
                Case 5
                    Return "May"
                Case 6
                    Return "June"
                Case 7
                    Return "July"
                Case 8
                    Return "August"
                Case 9
                    Return "September"
                Case 10
                    Return "October"
                Case 11
                    Return "November"
                Case 12
                    Return "December"
                Case Else
                    Return "January"
            End Select

        Catch ex As Exception
            Return "January"
        End Try
    End Function


    ''' <summary>
    ''' Builds placeholder labels for a chart preview: blank strings for "empty", "Sample n" for
    ''' "samples", and otherwise names from the fixed country list. An "Others" entry is appended
    ''' only when the size allows it.
    ''' </summary>
    Public Shared Function GetLabelsArray(ByVal type As String, _
                                          ByVal addOthers As Boolean, _
                                          ByVal arraySize As Integer, _
                                          ByVal largestFirst As Boolean) As String()
        Dim arraySizeX As Integer = Math.Min(arraySize, 1000)
        Dim addOthersLocal As Boolean = addOthers
        ' The "empty" type never gets an "Others" slot.
        If String.Equals(type, "empty", StringComparison.InvariantCultureIgnoreCase) Then addOthersLocal = False
        ' This comparison is case-sensitive, unlike the type checks further down. A size above 30
        ' or below 1 is forced to 30, the length of the country list.
        If type = "countries" Then
            If arraySizeX > 30 OrElse arraySizeX < 1 Then arraySizeX = 30
        End If

        If arraySizeX < 1 Then arraySizeX = 30
        ' At 30 or more entries no "Others" slot is added. Example: "countries", size 5, addOthers
        ' true gives USA, France, Germany, Italy, Russia, then "Others" at index 5.
        If arraySizeX >= 30 Then addOthersLocal = False
        Dim arrayCount As Integer = arraySizeX - 1
        If addOthersLocal Then arrayCount += 1

        Dim countrieArray As String() = {"USA", "France", "Germany", "Italy", "Russia", _
            "Spain", "UK", "Japan", "India", "China", _
            "Canada", "Mexico", "Finland", "Israel", "Sweeden", _
            "Norway", "Panama", "Estonia", "Belgium", "Monaco", _
            "Greece", "Brazil", "Argentina", "Chile", "Uruguay", _
            "Australia", "Thailand", "Netherlands", "Gana", "Iran"}
        Dim sampleNames As String() = New String(arrayCount) {}
        For i = 0 To arrayCount
            sampleNames(i) = "Sample " & i.ToString
        Next
        Dim emptyArray As String() = New String(arrayCount) {}
        For i = 0 To arrayCount
            emptyArray(i) = ""
        Next
        Dim labels(arrayCount) As String
        ' Only the first arraySizeX slots are filled here. The extra slot, if present, is set to
        ' "Others" after the loop.
        For i = 0 To arraySizeX - 1
            If largestFirst Then
                If String.Equals(type, "empty", StringComparison.InvariantCultureIgnoreCase) Then
                    labels(i) = emptyArray(i)
                ElseIf String.Equals(type, "samples", StringComparison.InvariantCultureIgnoreCase) Then
                    labels(i) = sampleNames(i)
                Else
                    labels(i) = countrieArray(i)
                End If
            Else
                If String.Equals(type, "empty", StringComparison.InvariantCultureIgnoreCase) Then
                    labels(i) = emptyArray(i)
                ElseIf String.Equals(type, "samples", StringComparison.InvariantCultureIgnoreCase) Then
                    labels(i) = sampleNames(i)
                Else
                    labels(i) = countrieArray(i)
                End If
            End If
        Next
        If addOthersLocal Then
            labels(arrayCount) = "Others"
        End If
        Return labels
    End Function

    ''' <summary>
    ''' Generates decreasing sample values for a chart preview, optionally reversed, with an
    ''' optional "Others" value and optional scaling to fractions of the total.
    ''' </summary>
    Public Shared Function GetValuesArray(ByVal addOthers As Boolean, _
                                          ByVal arraySize As Integer, _
                                          ByVal largestFirst As Boolean, _
                                          ByVal asPercentage As Boolean) As Decimal()
        Dim showAsPercent As Boolean = asPercentage
        Dim addOthersLocal As Boolean = addOthers
        Dim arraySizeX As Integer = Math.Min(arraySize, 1000)
        ' A size above 30 or below 1 is reset to 30, and that case also drops the "Others" slot.
        If arraySizeX > 30 OrElse arraySizeX < 1 Then
            arraySizeX = 30
            addOthersLocal = False
        End If
        Dim arrayCount As Integer = arraySizeX - 1
        If addOthersLocal Then arrayCount += 1
        Dim values(arrayCount) As Decimal
        Dim inputArr(arrayCount) As Decimal
        ' Each value is the previous one minus the previous value divided by the count. For 4
        ' entries this gives 1000, 750, 563 and 423, because the step is recomputed each time as
        ' 1000\4, 750\4 and 563\4.
        Dim img As Integer = 1000
        Dim imgd As Integer = img \ arraySizeX
        For i = 0 To arraySizeX - 1
            inputArr(i) = img
            img -= imgd
            imgd = img \ arraySizeX
        Next
        For i = 0 To arraySizeX - 1
            If largestFirst Then
                values(i) = inputArr(i)
            Else
                ' With largestFirst false the same series is read backwards, for example 423, 563,
                ' 750, 1000.
                values(i) = inputArr(arraySizeX - 1 - i)
            End If
        Next
        If addOthersLocal Then
            ' The "Others" entry is fixed at 1000, so it is as large as the largest generated
            ' value.
            values(arrayCount) = 1000
        End If
        ' Percentages are fractions of the sum, not multiplied by 100. For 1000, 750, 563 and 423
        ' the sum is 2736, so the first value becomes about 0.3655. The "Others" entry is included
        ' in the sum.
        If asPercentage Then
            Dim sum As Decimal = 0
            For Each v As Decimal In values
                sum += v
            Next
            For i = 0 To values.Length - 1
                values(i) = CType(values(i) / sum, Decimal)
            Next
        End If
        Return values
    End Function

    ''' <summary>
    ''' Reads a decimal column from the data source on a worker thread. It returns Nothing when
    ''' there is no data source, no connection, or no rows, and it throws if the worker does not
    ''' finish within five seconds.
    ''' </summary>
    Public Shared Function GetValuesArray(ByVal dataSource As BaseClasses.Data.DataSource, _
                                          ByVal valueColumnAlias As String, _
                                          ByVal addOthers As Boolean, _
                                          ByVal arraySize As Integer, _
                                          ByVal largestFirst As Boolean, _
                                          ByVal connection As BaseClasses.Configuration.DatabaseConnection, _
                                          ByVal asPercentage As Boolean) As Decimal()
        If dataSource Is Nothing Then Return Nothing
        ' The page size is capped at 2^30. When the size differs from the current page size, aa is
        ' set to Nothing before the new PageSize is assigned.
        If arraySize > 1024 * 1024 * 1024 Then arraySize = 1024 * 1024 * 1024
        If dataSource.PageSize <> arraySize Then
            dataSource.aa = Nothing
            dataSource.PageSize = arraySize
        End If
        Dim resultList As New List(Of Decimal)


        If Not connection Is Nothing Then
            Dim wait As New System.Threading.AutoResetEvent(False)
            ' The index order here is what GVAS unpacks: 0 source, 1 alias, 2 addOthers, 3
            ' asPercentage, 4 event, 5 result list, 6 connection. Both sides must change together.
            Dim array(6) As Object
            array(0) = dataSource
            array(1) = valueColumnAlias
            array(2) = addOthers
            array(3) = asPercentage
            array(4) = wait
            array(5) = resultList
            array(6) = connection

            Dim thread As New System.Threading.Thread(AddressOf GVAS)
            thread.Start(array)
            ' The worker adds to resultList before it signals. A signal within 5000 ms therefore
            ' means the list is complete. The worker also skips the signal when it throws, and
            ' that case ends up here as the same timeout exception.
            If Not wait.WaitOne(5000) Then ' takes more than five seconds
                Dim ex As New Exception("DataSource TimeOut Error")
                Throw ex
            End If

        End If


        ' An empty result is reported as Nothing, not as an empty array, so callers must check for
        ' Nothing.
        If resultList.Count = 0 Then Return Nothing
        Dim resultArray As Decimal() = resultList.ToArray()
        Return resultArray
    End Function

    ''' <summary>
    ''' Reads chart labels from the data source on a worker thread. Cluster data sources use their
    ''' formatted cluster labels, and all others use the named string column. Nothing is returned
    ''' for no source, no connection or no rows, and an exception is thrown after five seconds.
    ''' </summary>
    Public Shared Function GetLabelsArray(ByVal dataSource As BaseClasses.Data.DataSource, _
                                          ByVal labelColumnAlias As String, _
                                          ByVal addOthers As Boolean, _
                                          ByVal arraySize As Integer, _
                                          ByVal largestFirst As Boolean, _
                                          ByVal connection As BaseClasses.Configuration.DatabaseConnection) As String()
        If dataSource Is Nothing Then Return Nothing
        If arraySize > 1024 * 1024 * 1024 Then arraySize = 1024 * 1024 * 1024
        If dataSource.PageSize <> arraySize Then
            dataSource.aa = Nothing
            dataSource.PageSize = arraySize
        End If
        Dim othersName As String = ""
        ' When addOthers is set, the "Others" name is passed to the data source; otherwise an
        ' empty name is passed.
        If addOthers Then
            If String.IsNullOrEmpty(othersName) Then othersName = "Others"
        Else
            othersName = ""
        End If

        Dim resultList As New List(Of String)
        If Not connection Is Nothing Then
            Dim wait As New System.Threading.AutoResetEvent(False)

            ' The layout must match what GLAS and GCAS unpack: 0 source, 1 alias, 2 others name, 3
            ' event, 4 result list, 5 connection.
            Dim array(5) As Object
            array(0) = dataSource
            array(1) = labelColumnAlias
            array(2) = othersName
            array(3) = wait
            array(4) = resultList
            array(5) = connection
            Dim thread As System.Threading.Thread = Nothing
            ' Both thread entries take the same argument array, so the choice depends only on
            ' HasCluster.
            If dataSource.HasCluster Then
                thread = New System.Threading.Thread(AddressOf GCAS)
            Else
                thread = New System.Threading.Thread(AddressOf GLAS)
            End If
            thread.Start(array)
            If Not wait.WaitOne(5000) Then ' takes more than five seconds
                Dim ex As New Exception("DataSource TimeOut Error")
                Throw ex
            End If
        End If

        If resultList.Count = 0 Then Return Nothing
        Dim resultArray As String() = resultList.ToArray()
        Return resultArray
    End Function

    ''' <summary>
    ''' Thread entry for the plain label path. It unpacks the argument array built by the
    ''' data-source GetLabelsArray, by index, and forwards the items to GetLabelsArraySub.
    ''' </summary>
    Private Shared Sub GLAS(ByVal args As Object)
        Dim dS As BaseClasses.Data.DataSource = DirectCast(DirectCast(args, Object())(0), BaseClasses.Data.DataSource)
        Dim lCA As String = DirectCast(DirectCast(args, Object())(1), String)
        Dim [oN] As String = DirectCast(DirectCast(args, Object())(2), String)
        Dim wait As System.Threading.AutoResetEvent = DirectCast(DirectCast(args, Object())(3), System.Threading.AutoResetEvent)
        Dim rL As List(Of String) = DirectCast(DirectCast(args, Object())(4), List(Of String))
        GetLabelsArraySub(dS, lCA, [oN], wait, rL, _
                          DirectCast(DirectCast(args, Object())(5), BaseClasses.Configuration.DatabaseConnection))
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It makes a transaction available, registers the connection under
    ''' its name, fetches the string column and appends each value to the caller's list before
    ''' signalling the caller.
    ''' </summary>
    Private Shared Sub GetLabelsArraySub(ByVal dataSource As BaseClasses.Data.DataSource, _
                                         ByVal labelColumnAlias As String, _
                                         ByVal othersName As String, _
                                         ByRef wait As System.Threading.AutoResetEvent, _
                                         ByRef resultList As List(Of String), _
                                         ByVal connection As BaseClasses.Configuration.DatabaseConnection)
        Try
        ' An existing transaction is reused; only when there is none is one obtained from
        ' GetOrCreateTransaction.
        Dim transaction As sqltransaction = sqltransaction.GetExistingTransaction
        If transaction Is Nothing Then
            transaction = sqltransaction.GetOrCreateTransaction
        End If
        ' The name is checked first so that repeated calls on the same transaction register each
        ' connection name only once.
        If transaction IsNot Nothing AndAlso Not transaction.NameStringTable.ContainsKey(connection.ConnectionName) Then
            transaction.NameStringTable.Add(connection.ConnectionName, connection)
        End If
        ' The data source is passed the others name, so the returned column can include the
        ' "Others" label.
        Dim resArray As String() = dataSource.GetStringColumn(labelColumnAlias, 0, othersName)
        If resArray IsNot Nothing AndAlso resArray.Length > 0 Then
            For Each s As String In resArray
                resultList.Add(s)
            Next
        End If
        ' Set is reached only when no call above throws. An exception on this worker is caught
        ' below, which leaves the caller waiting the full five seconds and then raising the
        ' timeout error.
        wait.Set()
        Catch ex As Exception
            ' The caller reports this case as a timeout.
        End Try
    End Sub


    ''' <summary>
    ''' Thread entry for the cluster label path. It uses the same argument layout as GLAS and
    ''' forwards to GetClustersArraySub.
    ''' </summary>
    Private Shared Sub GCAS(ByVal args As Object)
        Dim dS As BaseClasses.Data.DataSource = DirectCast(DirectCast(args, Object())(0), BaseClasses.Data.DataSource)
        Dim lCA As String = DirectCast(DirectCast(args, Object())(1), String)
        Dim [oN] As String = DirectCast(DirectCast(args, Object())(2), String)
        Dim wait As System.Threading.AutoResetEvent = DirectCast(DirectCast(args, Object())(3), System.Threading.AutoResetEvent)
        Dim rL As List(Of String) = DirectCast(DirectCast(args, Object())(4), List(Of String))
        GetClustersArraySub(dS, lCA, [oN], wait, rL, _
                            DirectCast(DirectCast(args, Object())(5), BaseClasses.Configuration.DatabaseConnection))
    End Sub

    ''' <summary>
    ''' Worker for cluster labels. It registers the connection the same way as the plain label
    ''' worker, then copies the labels from GetFormatedCluster, which takes no arguments, so the
    ''' alias and others name are not used to build them.
    ''' </summary>
    Private Shared Sub GetClustersArraySub(ByVal dataSource As BaseClasses.Data.DataSource, _
                                       ByVal labelColumnAlias As String, _
                                       ByVal othersName As String, _
                                       ByRef wait As System.Threading.AutoResetEvent, _
                                       ByRef resultList As List(Of String), _
                                       ByVal connection As BaseClasses.Configuration.DatabaseConnection)
        Try
        Dim transaction As sqltransaction = sqltransaction.GetExistingTransaction
        If transaction Is Nothing Then
            transaction = sqltransaction.GetOrCreateTransaction
        End If
        If transaction IsNot Nothing AndAlso Not transaction.NameStringTable.ContainsKey(connection.ConnectionName) Then
            transaction.NameStringTable.Add(connection.ConnectionName, connection)
        End If
        Dim resArray As String() = dataSource.GetFormatedCluster
        If resArray IsNot Nothing AndAlso resArray.Length > 0 Then
            For Each s As String In resArray
                resultList.Add(s)
            Next
        End If
        wait.Set()
        Catch ex As Exception
            ' The caller reports this case as a timeout.
        End Try
    End Sub

    ''' <summary>
    ''' Thread entry for values. It unpacks the seven-slot array built by the data-source
    ''' GetValuesArray and forwards its items in that order to GetValuesArraySub.
    ''' </summary>
    Private Shared Sub GVAS(ByVal args As Object)
        Dim dS As BaseClasses.Data.DataSource = DirectCast(DirectCast(args, Object())(0), BaseClasses.Data.DataSource)
        Dim vCA As String = DirectCast(DirectCast(args, Object())(1), String)
        Dim addO As Boolean = DirectCast(DirectCast(args, Object())(2), Boolean)
        Dim aP As Boolean = DirectCast(DirectCast(args, Object())(3), Boolean)
        Dim wait As System.Threading.AutoResetEvent = DirectCast(DirectCast(args, Object())(4), System.Threading.AutoResetEvent)
        Dim rL As List(Of Decimal) = DirectCast(DirectCast(args, Object())(5), List(Of Decimal))
        GetValuesArraySub(dS, vCA, addO, aP, wait, rL, DirectCast(DirectCast(args, Object())(6), BaseClasses.Configuration.DatabaseConnection))
    End Sub


    ''' <summary>
    ''' Worker for chart values. After registering the connection, it fetches either the percentage
    ''' column or the plain decimal column, copies it into the caller's list and then signals.
    ''' </summary>
    Private Shared Sub GetValuesArraySub(ByVal dataSource As BaseClasses.Data.DataSource, _
                                         ByVal valueColumnAlias As String, _
                                         ByVal addOthers As Boolean, _
                                         ByVal asPercentage As Boolean, _
                                         ByRef wait As System.Threading.AutoResetEvent, _
                                         ByRef resultList As List(Of Decimal), _
                                         ByVal connection As BaseClasses.Configuration.DatabaseConnection)
        Try
        Dim transaction As sqltransaction = sqltransaction.GetExistingTransaction
        If transaction Is Nothing Then
            transaction = sqltransaction.GetOrCreateTransaction
        End If
        If transaction IsNot Nothing AndAlso Not transaction.NameStringTable.ContainsKey(connection.ConnectionName) Then
            transaction.NameStringTable.Add(connection.ConnectionName, connection)
        End If
        ' The percentage form comes from the data source's own GetPercentageColumn, not from the
        ' fraction scaling used by the sample-value overload.
        If asPercentage Then
            Dim resArray As Decimal() = dataSource.GetPercentageColumn(valueColumnAlias, addOthers)
            If resArray IsNot Nothing AndAlso resArray.Length > 0 Then
                For Each s As Decimal In resArray
                    resultList.Add(s)
                Next
            End If
        Else
            Dim resArray As Decimal() = dataSource.GetDecimalColumn(valueColumnAlias, addOthers, 0)
            If resArray IsNot Nothing AndAlso resArray.Length > 0 Then
                For Each s As Decimal In resArray
                    resultList.Add(s)
                Next
            End If
        End If
        wait.Set()
        Catch ex As Exception
            ' The caller reports this case as a timeout.
        End Try

    End Sub

    ''' <summary>
    ''' Loads the table definition for the query table's name, attaches the adapter's metadata, and
    ''' hands it to the overload below.
    ''' </summary>
    Public Shared Sub AddJoinFromCustomQueryToDataSource(ByVal qTableXML As SchemaManagement.XmlTableDefinition, _
                                                         ByVal adapter As BaseClasses.IRelationalDataAdapter, _
                                                         ByVal indexColumn As BaseClasses.Data.BaseColumn, _
                                                         ByVal joinedTablesList As List(Of String), _
                                                         ByRef ds As BaseClasses.Data.DataSource)
        Dim queryTableBT As New BaseClasses.Data.TableDefinition
        Dim BaseClassesTDL As New TableDefinitionLoaderForBaseClasses
        ' The table definition created above is replaced here by the loaded one.
        queryTableBT = BaseClassesTDL.GetTableDefinition(qTableXML.TableName)
        queryTableBT.AdapterMetaData = adapter.AdapterMetaData
        AddJoinFromCustomQueryToDataSource(qTableXML, queryTableBT, indexColumn, joinedTablesList, ds)
    End Sub

    ''' <summary>
    ''' Adds joins to ds for a virtual table by turning each where clause of its stored query into a
    ''' column-to-column join. Other table types are left untouched.
    ''' </summary>
    Public Shared Sub AddJoinFromCustomQueryToDataSource(ByVal qTableXML As SchemaManagement.XmlTableDefinition, _
                                                         ByVal qTableBT As BaseClasses.Data.TableDefinition, _
                                                         ByVal indexColumn As BaseClasses.Data.BaseColumn, _
                                                         ByVal joinedTablesList As List(Of String), _
                                                         ByRef ds As BaseClasses.Data.DataSource)
        If qTableXML.Type = Definition.TABLETYPES.VIRTUAL Then
            ' The query definition XML comes from qTableXML.aw and is parsed into the generated
            ' query type.
            Dim query As TBFGenerated.QueryDefinitionType = TBFGenerated.QueryDefinitionType.GetFromXMLString(qTableXML.aw.GetQueryDefinition())
            Dim tableAliasMap As New List(Of String)
            For Each table As TBFGenerated.AliasType In query.TableAliases
                tableAliasMap.Add(table.TableName.ToLower(System.Globalization.CultureInfo.InvariantCulture))
            Next
            If query.WhereClause IsNot Nothing Then
                For Each w As TBFGenerated.WhereClauseType In query.WhereClause
                    ' Both sides of the clause are reduced to column names with the query table's
                    ' own name removed; see GetColumnNameFromOperand.
                    Dim tName1 As String = GetColumnNameFromOperand(w.Field, qTableBT.Name)
                    Dim tName2 As String = GetColumnNameFromOperand(w.Operand.Value, qTableBT.Name)
                    ' An empty field name stops the loop but still ends the method normally. An
                    ' empty operand name returns at once. Either way, later clauses are skipped.
                    If String.IsNullOrEmpty(tName1) Then
                        Exit For
                    Else
                        If String.IsNullOrEmpty(tName2) Then Return
                    End If
                    Dim tColumn As BaseClasses.Data.BaseColumn = GetColumnFromName(tName1, qTableBT)
                    Dim lColumn As BaseClasses.Data.BaseColumn = GetColumnFromName(tName2, qTableBT)
                    ' The same rule applies to column lookup: no field column ends the loop, and
                    ' no operand column returns.
                    If tColumn Is Nothing Then
                        Exit For
                    Else
                        If lColumn Is Nothing Then Return
                    End If
                    ' The join always starts from the side whose physical table is the index
                    ' column's table. It is skipped only when both the other table and the index
                    ' table are already in joinedTablesList.
                    If String.Equals(tColumn.PhysicalTableDefinition.TableCodeName, indexColumn.PhysicalTableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                        If Not joinedTablesList.Contains(lColumn.PhysicalTableDefinition.TableCodeName) OrElse Not joinedTablesList.Contains(indexColumn.PhysicalTableDefinition.TableCodeName) Then
                            ds.AddJoin(tColumn, Nothing, lColumn, Nothing)
                        End If
                    ElseIf String.Equals(lColumn.PhysicalTableDefinition.TableCodeName, indexColumn.PhysicalTableDefinition.TableCodeName, StringComparison.InvariantCultureIgnoreCase) Then
                        If Not joinedTablesList.Contains(tColumn.PhysicalTableDefinition.TableCodeName) OrElse Not joinedTablesList.Contains(indexColumn.PhysicalTableDefinition.TableCodeName) Then
                            ds.AddJoin(lColumn, Nothing, tColumn, Nothing)
                        End If
                    Else
                        ' When neither side is the index table, the join runs from the side
                        ' already joined to the side not yet joined. These two conditions exclude
                        ' each other, so at most one join is added. This method never adds to
                        ' joinedTablesList.
                        If joinedTablesList.Contains(tColumn.PhysicalTableDefinition.TableCodeName) AndAlso Not joinedTablesList.Contains(lColumn.PhysicalTableDefinition.TableCodeName) Then
                            ds.AddJoin(tColumn, Nothing, lColumn, Nothing)
                        End If
                        If joinedTablesList.Contains(lColumn.PhysicalTableDefinition.TableCodeName) AndAlso Not joinedTablesList.Contains(tColumn.PhysicalTableDefinition.TableCodeName) Then
                            ds.AddJoin(lColumn, Nothing, tColumn, Nothing)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits a bracketed, dotted reference on "[", "]" and ".", drops parts equal to the query
    ''' name (ignoring case) and rejoins the rest with dots. Example: "[Q].[T].[C]" with query name
    ''' "Q" gives "T.C".
    ''' </summary>
    Private Shared Function GetColumnNameFromOperand(ByVal operand As String, ByVal queryName As String) As String
        Dim fldSplit As String() = operand.Split(New Char() {"]"c, "."c, "["c}, StringSplitOptions.RemoveEmptyEntries)
        Dim tName As String = ""
        For Each fldS As String In fldSplit
            If Not String.Equals(queryName, fldS, StringComparison.InvariantCultureIgnoreCase) Then
                If String.IsNullOrEmpty(tName) Then
                    tName = fldS
                Else
                    tName = tName & "." & fldS
                End If
            End If
        Next
        Return tName
    End Function

    ''' <summary>
    ''' Looks for a match on UniqueName across all columns first, then on InternalName. Both
    ''' comparisons are case-sensitive and exact. It returns the matched column's InnerColumn rather
    ''' than the column itself, or Nothing when no column matches.
    ''' </summary>
    Private Shared Function GetColumnFromName(ByVal columnName As String, ByVal table As BaseClasses.Data.TableDefinition) As BaseClasses.Data.BaseColumn
        For Each c As BaseClasses.Data.BaseColumn In table.ColumnList
            If c.UniqueName = columnName Then
                Return c.InnerColumn
            End If
        Next
        For Each c As BaseClasses.Data.BaseColumn In table.ColumnList
            If c.InternalName = columnName Then
                Return c.InnerColumn
            End If
        Next
        Return Nothing
    End Function

End Class
End Namespace
