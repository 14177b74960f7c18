' Reorders designer field collections in place before they are laid out on a page.
' SortFieldLabelList moves hyperlink or order-sort labels behind the other labels, drops duplicate
' labels from that group, and can interleave them for a two-column layout. SortFieldList sorts one
' column of a list that is read as a row-major grid of ColumnDefinition entries, placing
' foreign-key fields first. SortAddressList groups address fields into a fixed sequence and calls
' SortFieldList to order its plain group and its latitude/longitude group. AppendList moves every
' item from one list to another and leaves the source empty.
Option Explicit On

Imports GalvaVik.Designer
Imports GalvaVik.Designer.UIHelper
Imports System.Collections.Generic
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.PageProperties


Namespace DesignerUI
Partial Class PageDefinitionPopulator

    ''' <summary>
    ''' Rebuilds the list with the remaining labels first, in their original order and not
    ''' deduplicated. The hyperlink or order-sort labels follow them, sorted by FieldName.
    ''' </summary>
    Public Shared Sub SortFieldLabelList(ByVal list As ArrayList, ByVal columns As Integer)
        Dim i As Integer, j As Integer
        Dim fieldlabel As FieldLabelControl, tempLabel As FieldLabelControl
        Dim temp As Object
        Dim regularList As New ArrayList()
        Dim specialList As New ArrayList()
        Dim moveToFirstColumn As New ArrayList()
        For Each fieldlabel In list
            ' A special label is skipped when another label with the same TableName and FieldName
            ' is already kept, so the first one found wins.
            If fieldlabel.Hyperlink = True Or fieldlabel.OrderSort = True Then
                Dim foundIt As Boolean = False
                For Each tempLabel In specialList
                    If tempLabel.TableName = fieldlabel.TableName Then
                        If tempLabel.FieldName = fieldlabel.FieldName Then
                            foundIt = True
                        End If
                    End If
                Next
                If foundIt = False Then
                    specialList.Add(fieldlabel)
                End If
            Else
                regularList.Add(fieldlabel)
            End If
        Next
        ' This exchange sort leaves the smallest remaining FieldName at position i after each pass
        ' of the inner loop.
        For i = 0 To specialList.Count - 2 Step 1
            For j = i + 1 To specialList.Count - 1 Step 1
                Dim one, two As FieldLabelControl
                one = CType(specialList(i), FieldLabelControl)
                two = CType(specialList(j), FieldLabelControl)
                If one.FieldName > two.FieldName Then
                    specialList(i) = two
                    specialList(j) = one
                End If
            Next
        Next

        list.Clear()
        For Each fieldlabel In regularList
            list.Add(fieldlabel)
        Next
        ' A value of 1 appends the sorted labels in order. Any other value splits them into two
        ' halves and takes one from each half in turn.
        If columns = 1 Then
            For Each fieldlabel In specialList
                list.Add(fieldlabel)
            Next
        Else
            ' Example: with five labels A to E, temp is 3, so the list gets A, D, B, E, C. Read
            ' row by row in two columns, the first column holds A, B, C and the second holds D, E.
            ' When there are no labels, temp is 0 and the loop does not run.
            temp = Math.Ceiling(specialList.Count / 2)
            For i = 0 To CInt(temp - 1)
                list.Add(specialList(i))
                If i + temp < specialList.Count Then
                    list.Add(specialList(CInt(i + temp)))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the list as rows of numberOfColumns entries and sorts only the entries in column
    ''' columnNumber, from row entriesToLeaveAlone onward. Foreign-key entries come first, ordered
    ''' by table and display column, then entries without a foreign key, ordered by DisplayName. All
    ''' comparisons ignore case.
    ''' </summary>
    Private Shared Sub SortFieldList(ByVal list As ArrayList, ByVal numberOfColumns As Integer, ByVal columnNumber As Integer, ByVal entriesToLeaveAlone As Integer)
        Dim i, j As Integer
        Dim def, def2 As ColumnDefinition
        Dim temp1, temp2 As String
        Dim temp3, temp4 As String
        If numberOfColumns <= 0 Then
            Return
        End If
        ' Example: 7 entries in 2 columns gives 3.5, so there are 4 rows. Column 1 then maps to
        ' indexes 1, 3, 5 and 7.
        Dim tempInt As Double = list.Count / numberOfColumns
        Dim rows As Integer = CInt(Math.Ceiling(tempInt))
        temp1 = ""
        temp2 = ""
        temp3 = ""
        temp4 = ""

        For i = entriesToLeaveAlone To rows - 1 Step 1
            For j = i + 1 To rows - 1 Step 1
                ' The last row can be short, so an index past the end, such as 7 in the example
                ' above, is skipped.
                If (i * numberOfColumns + columnNumber < list.Count) Then
                    If (j * numberOfColumns + columnNumber < list.Count) Then
                        def = CType(list(i * numberOfColumns + columnNumber), ColumnDefinition)
                        def2 = CType(list(j * numberOfColumns + columnNumber), ColumnDefinition)
                        If (IsNothing(def.ForeignKey)) And (IsNothing(def2.ForeignKey)) Then
                            If def.DisplayName.ToUpperInvariant > def2.DisplayName.ToUpperInvariant Then
                                list(i * numberOfColumns + columnNumber) = def2
                                list(j * numberOfColumns + columnNumber) = def
                            End If
                        ElseIf (IsNothing(def.ForeignKey)) And (Not IsNothing(def2.ForeignKey)) Then
                            list(i * numberOfColumns + columnNumber) = def2
                            list(j * numberOfColumns + columnNumber) = def
                        ElseIf Not IsNothing(def.ForeignKey) And Not IsNothing(def2.ForeignKey) Then
                            temp3 = def.ForeignKeyColumn
                            If IsNothing(def.ForeignKeyColumnDisplay) = False Then
                                If def.ForeignKeyColumnDisplay <> "" Then
                                    temp3 = def.ForeignKeyColumnDisplay
                                End If
                            End If
                            temp4 = def2.ForeignKeyColumn
                            If IsNothing(def2.ForeignKeyColumnDisplay) = False Then
                                If def2.ForeignKeyColumnDisplay <> "" Then
                                    temp4 = def2.ForeignKeyColumnDisplay
                                End If
                            End If
                            ' The key is the table plus "+" plus the display column, or the key
                            ' column when no display column is set. Removing "=" and turning the
                            ' quoted-comma joiner into "+" lets compound expressions compare as
                            ' plain text.
                            temp1 = def.ForeignKeyTable + "+" + temp3.Replace("=", "").Replace(" + " & Chr(34) & ", " & Chr(34) & " + ", "+")
                            temp2 = def2.ForeignKeyTable + "+" + temp4.Replace("=", "").Replace(" + " & Chr(34) & ", " & Chr(34) & " + ", "+")
                            If temp1.ToUpperInvariant > temp2.ToUpperInvariant Then
                                list(i * numberOfColumns + columnNumber) = def2
                                list(j * numberOfColumns + columnNumber) = def
                            ElseIf temp1 = temp2 Then
                                If def.DisplayName.ToUpperInvariant > def2.DisplayName.ToUpperInvariant Then
                                    list(i * numberOfColumns + columnNumber) = def2
                                    list(j * numberOfColumns + columnNumber) = def
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Passing the same list as both arguments would modify it while it is being enumerated.
    ''' </summary>
    Private Shared Sub AppendList(ByVal destinationList As ArrayList, ByVal sourceList As ArrayList)
        Dim item As Object
        For Each item In sourceList
            destinationList.Add(item)
        Next
        sourceList.Clear()
    End Sub

    ''' <summary>
    ''' Orders address fields as plain fields (sorted), then city, state, zip, county and country
    ''' groups, then the latitude/longitude fields (sorted). Because the list is ByRef, the caller's
    ''' variable points to the new list afterwards and its old list is left empty. An empty list is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Sub SortAddressList(ByRef addressList As ArrayList)
        If addressList.Count <= 0 Then
            Return
        End If
        Dim i As Integer
        Dim def As ColumnDefinition
        Dim temp As String
        Dim tempList As New ArrayList()
        Dim otherSpecialCount As Integer
        ' Each extraction loop runs backwards so that RemoveAt does not shift entries that have
        ' not been visited yet. Within each group, entries are appended in reverse of their
        ' current order.
        For i = addressList.Count - 1 To 0 Step -1
            def = CType(addressList(i), ColumnDefinition)
            temp = def.DisplayName.ToUpperInvariant()
            If (def.Type <> "USA State" And def.Type <> "USA Zip Code" And def.Type <> "Country" And _
                Not temp.Contains("CITY") And Not temp.Contains("TOWN") And Not temp.Contains("STATE") And _
                Not temp.Contains("PROVINCE") And Not temp.Contains("REGION") And Not temp.Contains("ZIP") And _
                Not temp.Contains("POSTAL") And Not temp.Contains("CNTRY") And Not temp.Contains("COUNTY") And _
                Not temp.Contains("COUNTRY") And Not temp.Contains("LATITUDE") And Not temp.Contains("LONGITUDE")) Then
                tempList.Add(addressList(i))
                addressList.RemoveAt(i)
            End If
        Next
        'send the regular fields in the address list to the front of list.
        SortFieldList(tempList, 1, 0, 0)
        'extract the other easy fields - city
        For i = addressList.Count - 1 To 0 Step -1
            ' The city group is pulled out before the state group, so a name containing both CITY
            ' and STATE goes into the city group.
            def = CType(addressList(i), ColumnDefinition)
            temp = def.DisplayName.ToUpperInvariant()
            If temp.Contains("CITY") Or _
                temp.Contains("TOWN") Then
                tempList.Add(addressList(i))
                addressList.RemoveAt(i)
            End If
        Next
        'extract the other easy fields - state
        For i = addressList.Count - 1 To 0 Step -1
            def = CType(addressList(i), ColumnDefinition)
            temp = def.DisplayName.ToUpperInvariant()
            If (def.Type <> "USA State") And _
                (Not temp.Contains("STATE")) And _
                (Not temp.Contains("PROVINCE")) And _
                (Not temp.Contains("REGION")) Then
                Continue For
            End If
            tempList.Add(addressList(i))
            addressList.RemoveAt(i)
        Next
        'extract the other easy fields - zip
        For i = addressList.Count - 1 To 0 Step -1
            def = CType(addressList(i), ColumnDefinition)
            temp = def.DisplayName.ToUpperInvariant()
            If (def.Type <> "USA Zip Code") And _
                (Not temp.Contains("ZIP")) And _
                (Not temp.Contains("POSTAL")) Then
                Continue For
            End If
            tempList.Add(addressList(i))
            addressList.RemoveAt(i)
        Next
        'extract the other easy fields - county
        For i = addressList.Count - 1 To 0 Step -1
            def = CType(addressList(i), ColumnDefinition)
            temp = def.DisplayName.ToUpperInvariant()
            If (temp.Contains("COUNTY")) Then
                tempList.Add(addressList(i))
                addressList.RemoveAt(i)
            End If
        Next
        'extract the other easy fields - country
        For i = addressList.Count - 1 To 0 Step -1
            def = CType(addressList(i), ColumnDefinition)
            temp = def.DisplayName.ToUpperInvariant()
            If (def.Type <> "Country") And _
                (Not temp.Contains("CNTRY")) And _
                (Not temp.Contains("COUNTRY")) Then
                Continue For
            End If
            tempList.Add(addressList(i))
            addressList.RemoveAt(i)
        Next
        ' Every entry still left was held back by the first filter only because its name contains
        ' LATITUDE or LONGITUDE. Every other keyword and type is taken by one of the later passes.
        otherSpecialCount = tempList.Count
        'now any remaining fields have non-standard names and we sort them on their foreign keys or the name of the field if 
        ' they have no foreign keys.
        For i = addressList.Count - 1 To 0 Step -1
            def = CType(addressList(i), ColumnDefinition)
            temp = def.DisplayName.ToUpperInvariant()
            ' Inserting each entry at the same index while walking backwards puts these entries
            ' into their original relative order.
            tempList.Insert(otherSpecialCount, addressList(i))
            addressList.RemoveAt(i)
        Next
        ' With one column, a row is simply an index, so passing otherSpecialCount sorts only the
        ' latitude/longitude tail and keeps the groups before it as they are.
        SortFieldList(tempList, 1, 0, otherSpecialCount)
        addressList = tempList
    End Sub
End Class
End Namespace
